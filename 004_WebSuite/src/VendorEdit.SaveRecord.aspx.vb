' Validates the vendor edit form and inserts the vendor as a new row in the Employee table. It
' then adds that row to the "All Vendors" group, saves security settings and, if requested,
' registers a web user. Each failed check (blank or duplicate ID, unknown manager, reserved login
' or ID, custom-field validation) leaves the function without assigning a result, so it returns
' the Boolean default False. The Employee row is built against an empty schema query, and an
' OleDbCommandBuilder generates the INSERT. Later inserts key on Session("txtEmpID") rather than
' the text box, and success returns True and sets Session("EmpMode") to "Edit".
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports ELNERO.BRINOMEX.Integration

Partial Public Class Vendor_VendorEdit
    Inherits BasePage

#Region " fp_SaveRecord "
    'Save the Record in Grid
    Function fp_SaveRecord() As Boolean

        '*** Validate Vendor name is not the same as an existing one with a different ID
        If Trim(txtEmpID.Text) = "" Then
            ' A startup script runs once the page has loaded, so the modal alert appears over the
            ' rendered form; the dialog title and message prefix both come from the session label.
            Page.ClientScript.RegisterStartupScript(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','" & Session("VNDRCustonLabel") & " ID is a required field and cannot be left blank.'); </script>")

            ' fp_SaveRecord has not been assigned yet, so this exit returns False.
            Exit Function
        ElseIf ff_IsDuplicateVendorID(Session("txtEmpID")) Then
            fp_ClickNew()
            Exit Function
        End If

        If txtMangr.Text.Trim() <> String.Empty Then
            ' The manager is optional; only a non-blank entry must match an existing employee.
            If Not mdlGProc.gf_IsEmployeeExists(txtMangr.Text.Trim()) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','The manager you have entered does not exist in the database.' ); </script>")

                Exit Function
            End If
        End If

        Dim SQLString As String
        Dim ld_HiredDate As Date
        Dim ld_remindDate As Date
        Dim FieldValue As String

        Try
            ' Trimming and upper-casing make the check case-insensitive, so " supervisor " is
            ' rejected too.
            If txtLogin.Text.Trim().ToUpper = "SUPERVISOR" Then
                Alert.Show("This is a reserved Login Name. Please enter a different login name.", "", False, "", Me.Page.Title)
                txtLogin.Focus()
                Exit Function
            Else
                ' Counts other employees that already hold this login, excluding the current ID so
                ' its own login is not a clash; single quotes are doubled for the SQL literal.
                Dim lds_SqlString As String = "SELECT COUNT(EmployeeID) FROM Employee WHERE LoginID='" & txtLogin.Text.Trim().Replace("'", "''") & "' AND EmployeeID <> '" & txtEmpID.Text.Trim().Replace("'", "''") & "';"
                Dim ldbl_count As Double = gf_ExecuteQueryScalar(lds_SqlString, Session("cnGlobal"), "Integer")
                If ldbl_count > 0 Then
                    ' A clashing login is replaced with a value from gf_ValidateID based on the
                    ' employee ID instead of rejecting the save; any exception in this block is
                    ' swallowed and the save carries on.
                    txtLogin.Text = gf_ValidateID("Employee", "LoginID", 50, txtEmpID.Text.Trim() & "", Session("cnGlobal"), True, txtEmpID.Text)
                End If
            End If
        Catch ex As Exception

        End Try


        'Check if Employee ID is 'Current User' or 'Supervisor' which are reserved names for ease of use.

        If txtEmpID.Text.Replace(" ", "").ToUpper = "CURRENTUSER" Then
            ' Spaces are stripped before comparing, so "Current User" matches; the Supervisor
            ' branch below only trims, so "Super visor" passes it.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','" & Session("VNDRCustonLabel") & " ID cannot be Current User, It is reserved .'); </script>")
            fp_ClickNew()
            Exit Function
        ElseIf txtEmpID.Text.Trim().ToUpper = "SUPERVISOR" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','" & Session("VNDRCustonLabel") & " ID cannot be Supervisor, It is reserved .'); </script>")
            fp_ClickNew()
            Exit Function
        End If

        ' Rate normalisation: "abc" and "" both fail IsNumeric and become 1, "0" becomes 1, but
        ' "0.00" is numeric and not "0", so it is kept.
        If IsNumeric(txtEmpBR.Text.Trim) Then
            If txtEmpBR.Text = "0" Or txtEmpBR.Text.Trim = "" Then
                txtEmpBR.Text = 1
            End If
        Else
            txtEmpBR.Text = 1
        End If

        ' Same rule as the bill rate, applied to the cost rate.
        If IsNumeric(txtEmpCR.Text.Trim) Then
            If txtEmpCR.Text = "0" Or txtEmpCR.Text.Trim = "" Then
                txtEmpCR.Text = 1
            End If
        Else
            txtEmpCR.Text = 1
        End If
        ' Same rule for the overtime bill rate.
        If IsNumeric(txtEmpBROT.Text.Trim) Then
            If txtEmpBROT.Text = "0" Or txtEmpBROT.Text.Trim = "" Then
                txtEmpBROT.Text = 1
            End If
        Else
            txtEmpBROT.Text = 1
        End If
        ' Same rule for the overtime cost rate.
        If IsNumeric(txtEmpCROT.Text.Trim) Then
            If txtEmpCROT.Text = "0" Or txtEmpCROT.Text.Trim = "" Then
                txtEmpCROT.Text = 1
            End If
        Else
            txtEmpCROT.Text = 1
        End If

        ' Custom type-specific fields must pass first; a failure exits with False before any
        ' database work.
        If Not objCustomUIVendor.ValidateOtherFieldsForTypes(Me.Page) Then
            Exit Function
        Else

            Try
                ' The condition 1 = 2 returns no rows, only the Employee columns, so the empty
                ' table has the schema the command builder needs to derive an INSERT.
                SQLString = "SELECT Employee.* FROM Employee WHERE 1 = 2 ;"

                Dim MyAdp As OleDbDataAdapter = New OleDbDataAdapter(SQLString, CType(Session("CnGlobal"), OleDbConnection))
                Dim MyTab As DataTable = New DataTable()
                ' The builder attaches itself to the adapter and must exist when Update runs.
                Dim MyCmd As OleDbCommandBuilder = New OleDbCommandBuilder(MyAdp)

                MyAdp.Fill(MyTab)

                Dim MyRow As DataRow = MyTab.NewRow

                MyRow("EmployeeID") = txtEmpID.Text.Trim
                ' Every vendor saved here gets IsSub -1, the VB value of True.
                MyRow("IsSub") = -1
                MyRow("EmpSSN") = gf_ValidateConstraints(txtEmpSS.Text.Trim, "String")

                MyRow("EmpSalt") = gf_ValidateConstraints(ddEmpName.SelectedValue, "String")
                MyRow("EmpFName") = gf_ValidateConstraints(txtEmpFName.Text.Trim, "String")
                MyRow("EmpMI") = gf_ValidateConstraints(txtEmpMI.Text.Trim, "String")
                MyRow("EmpLName") = gf_ValidateConstraints(txtEmpLName.Text.Trim, "String")
                MyRow("EmpCompany") = gf_ValidateConstraints(txtCompany.Text.Trim, "String")
                MyRow("EmpTitle") = gf_ValidateConstraints(txtEmpTitle.Text.Trim, "String")

                MyRow("EmpStreet") = gf_ValidateConstraints(txtEmpStreet.Text.Trim, "String")

                MyRow("EmpManager") = gf_ValidateConstraints(txtMangr.Text.Trim, "String")

                MyRow("EmpStreet2") = gf_ValidateConstraints(txtEmpstreet2.Text.Trim, "String")
                MyRow("EmpCity") = gf_ValidateConstraints(txtEmpCity.Text.Trim, "String")
                MyRow("EmpState") = gf_ValidateConstraints(txtEmpState.Text.Trim, "String")
                MyRow("EmpMemo") = gf_ValidateConstraints(gf_CleanString(txtEmpMemo.Text), "String")
                MyRow("EmpZip") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtEmpZip.Text), "String")
                MyRow("EmpCountry") = gf_ValidateConstraints(txtEmpCountry.Text.Trim, "String")
                MyRow("EmpHPhone") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtEmpPhone.Text), "String")
                MyRow("EmpExtension") = gf_ValidateConstraints(txtEmpExt.Text.Trim, "String")
                MyRow("EmpHFax") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtEmpFax.Text), "String")
                MyRow("MobileNumber") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtMobNo.Text), "String")
                MyRow("EmpEmail") = gf_ValidateConstraints(txtEmpEmail.Text.Trim, "String")
                MyRow("EmpOther1") = gf_ValidateConstraints(txtEmpOther1.Text.Trim, "String")
                MyRow("EmpOther2") = gf_ValidateConstraints(txtEmpOther2.Text.Trim, "String")
                MyRow("Status") = gf_ValidateConstraints(ddEmpStatus.SelectedValue, "String")
                MyRow("EmpNSS") = gf_ValidateConstraints(ddEmpSecurity.SelectedValue, "String")
                ' The chosen security value is also kept in session alongside the row.
                Session("ddEmpSecurity") = MyRow("EmpNSS")
                ' CInt of a Boolean in VB gives -1 for checked and 0 for unchecked, matching the
                ' -1 used for IsSub.
                MyRow("BQUser") = CInt(chkEmpBQUser.Checked)
                ' Role and submit-to store the list position, not the item value, so reordering
                ' these drop-down items changes what is saved.
                MyRow("EmpRole") = ddEmpRole.SelectedIndex
                MyRow("SubmitTo") = ddSubmitTo.SelectedIndex
                ' Math.Abs stores a negative rate such as -25 as 25; the same applies to the other
                ' rates and the overhead factor.
                MyRow("EmpBillRate") = Math.Abs(CDbl(txtEmpBR.Text))
                If Trim(txtEmpBROT.Text) = "" Then
                    txtEmpBROT.Text = "0"
                End If
                MyRow("EmpOTBillRate") = Math.Abs(CDbl(txtEmpBROT.Text))
                MyRow("EmpCostRate") = Math.Abs(CDbl(txtEmpCR.Text))
                If Trim(txtEmpCROT.Text) = "" Then
                    txtEmpCROT.Text = "0"
                End If
                MyRow("EmpOTCostRate") = Math.Abs(CDbl(txtEmpCROT.Text))

                If Trim(txtOverHeadMult.Text) = "" Then
                    txtOverHeadMult.Text = "1"
                End If
                ' A blank multiplier defaults to 1; it is not checked with IsNumeric, so
                ' non-numeric text makes CDbl throw into the outer Catch and nothing is inserted.
                MyRow("OverheadFactor") = Math.Abs(CDbl(txtOverHeadMult.Text))
                ' The Guid.Empty item acts as the "none" choice and is stored as a database null.
                If ddVendorCurrency.SelectedItem.Value = Guid.Empty.ToString Then
                    MyRow("CurrencyID") = DBNull.Value
                Else
                    MyRow("CurrencyID") = ddVendorCurrency.SelectedItem.Value
                End If
                If ddVendorTerm.SelectedItem.Value = Guid.Empty.ToString Then
                    MyRow("TermID") = DBNull.Value
                Else
                    MyRow("TermID") = ddVendorTerm.SelectedItem.Value
                End If

                MyRow("VendorType") = ddVendorType.SelectedItem.Value
                MyRow("APAccountID") = gf_ValidateConstraints(ddAccountsPayable.SelectedValue, "String")
                MyRow("AutoApproveTime") = CInt(chkAutoApproveTE.Checked)
                MyRow("AutoApproveExpense") = CInt(chkAutoApproveEL.Checked)
                If Trim(txtEmpPerDay.Text) = "" Then
                    txtEmpPerDay.Text = "0"
                End If
                ' The hours text is assigned as a string, and the DataRow converts it to the
                ' column type; blank becomes "0".
                MyRow("StandardDayHours") = txtEmpPerDay.Text
                If Trim(txtEmpPerWeek.Text) = "" Then
                    txtEmpPerWeek.Text = "0"
                End If
                MyRow("StandardHours") = txtEmpPerWeek.Text

                MyRow("AutoOTCheck") = CInt(chkEmpAutoOvertime.Checked)

                ' An empty reminder date stores null; text that CDate cannot parse throws into the
                ' outer Catch.
                If txtReminderDate.Text.Trim = "" Then
                    MyRow("EmpReminderDate") = DBNull.Value
                Else
                    ls_remindDate = gf_ConvertDateToString(CDate(txtReminderDate.Text).Day, CDate(txtReminderDate.Text).Month, CDate(txtReminderDate.Text).Year)
                    MyRow("EmpReminderDate") = ls_remindDate
                End If

                ' A blank hire date defaults to today's date.
                If txtHiredDate.Text.Trim = "" Then
                    ld_HiredDate = gf_ConvertDateToString(Date.Today.Day, Date.Today.Month, Date.Today.Year)
                Else
                    ld_HiredDate = gf_ConvertDateToString(CDate(txtHiredDate.Text).Day, CDate(txtHiredDate.Text).Month, CDate(txtHiredDate.Text).Year)
                End If
                MyRow("EmpDateHired") = ld_HiredDate

                If txtReleaseDate.Text.Trim = "" Then
                    MyRow("EmpDateReleased") = DBNull.Value
                Else
                    ls_empReleaseDate = gf_ConvertDateToString(CDate(txtReleaseDate.Text).Day, CDate(txtReleaseDate.Text).Month, CDate(txtReleaseDate.Text).Year)
                    MyRow("EmpDateReleased") = ls_empReleaseDate
                End If

                MyRow("EmpContact") = gf_ValidateConstraints(txtEmpDetFName.Text.Trim, "String")
                MyRow("EmpContactRelation") = gf_ValidateConstraints(txtEmpRelation.Text.Trim, "String")
                MyRow("EmpContactPhone") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtEmpPh.Text), "String")
                MyRow("EmpReminderOnOff") = CInt(chkEmpDate.Checked)
                MyRow("EmpLoadReminder") = CInt(chkEmpRemind.Checked)
                MyRow("EmpReminderMessage") = gf_ValidateConstraints(txtEmpRemindMess.Text.Trim, "String")
                MyRow("EmpOther3") = gf_ValidateConstraints(txtEmpOther3.Text.Trim, "String")
                MyRow("EmpOther4") = gf_ValidateConstraints(txtEmpOther4.Text.Trim, "String")
                MyRow("EmpOther5") = gf_ValidateConstraints(txtEmpOther5.Text.Trim, "String")
                ' Stores the server's current local time converted to UTC.
                MyRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                FieldValue = ""
                ' Each checked grid row is added to one of two lists: rows whose seventh cell is
                ' "0" go to the "þ"-separated list, and others go to the "þû"-separated
                ' FieldValue.
                For i As Integer = 0 To gridVendor.Items.Count - 1
                    ls_Checked = CType(gridVendor.Items(i).Cells(0).Controls(1), CheckBox).Checked

                    If ls_Checked = True Then

                        If gridVendor.Items(i).Cells(6).Text = "0" Then
                            ls_strRemindersFor = ls_strRemindersFor & gridVendor.Items(i).Cells(1).Text & "þ"
                        Else
                            FieldValue = FieldValue & gridVendor.Items(i).Cells(1).Text & "þû"
                        End If

                    End If
                Next

                ' Example: plain row A and other row B checked give "Aþ" and "Bþû", then "þûBþû"
                ' and "þAþþûBþû", which the Replace below stores as "þAþûBþû".
                If ls_strRemindersFor <> "" Or FieldValue <> "" Then
                    FieldValue = "þû" & FieldValue
                    ls_strRemindersFor = "þ" & ls_strRemindersFor & FieldValue
                End If
                ' When no grid row is checked, the Else branch stores the manager text as
                ' ReminderFor instead.
                If ls_strRemindersFor <> "" Then
                    ' Replace collapses the doubled separator from the joins, e.g. with no plain
                    ' entries "þ" + "þûBþû" becomes "þþûBþû" and is stored as "þûBþû".
                    MyRow("ReminderFor") = ls_strRemindersFor.Replace("þþ", "þ").ToString()
                Else : MyRow("ReminderFor") = Me.txtMangr.Text
                End If
                ' A blank login is generated from the employee ID through gf_ValidateID.
                If txtLogin.Text.Trim = "" Then
                    MyRow("LoginID") = gf_ValidateID("Employee", "LoginID", 50, txtEmpID.Text.Trim & "", Session("cnGlobal"), True, txtEmpID.Text.Trim)
                Else
                    MyRow("LoginID") = txtLogin.Text.Trim
                End If
                ' A blank default group falls back to "All Vendors", and that text is written back
                ' to the box as well.
                If txtVendorDefaultGroup.Text.Trim <> "" Then
                    MyRow("DefaultGroupID") = gf_ValidateConstraints(txtVendorDefaultGroup.Text.Trim, "String")
                Else
                    txtVendorDefaultGroup.Text = "All Vendors"
                    MyRow("DefaultGroupID") = gf_ValidateConstraints(txtVendorDefaultGroup.Text.Trim, "String")
                End If

                MyTab.Rows.Add(MyRow)
                ' Update sends the single added row as an INSERT; a key or constraint failure
                ' throws to the outer Catch, skipping every later step, and the function returns
                ' False.
                MyAdp.Update(MyTab)

                MyAdp.Dispose()
                MyAdp = Nothing
                MyTab.Dispose()
                MyTab = Nothing
                MyCmd.Dispose()
                MyCmd = Nothing
                MyRow = Nothing

                '****Insert record into EmployeeGroupDetail table
                Dim ls_SQLQuery As String = ""
                ' A fresh GUID becomes the primary key of the group-membership row.
                Dim gs_VendorGroupID As Guid = Guid.NewGuid

                ' Membership is always written to the "All Vendors" group, whatever DefaultGroupID
                ' was stored above.
                ls_SQLQuery = "INSERT INTO EmployeeGroupDetail(EGDetailID, EmployeeID, EGID) VALUES(" & gf_AppendSQLInsertString(gs_VendorGroupID.ToString(), "guid", Session("gs_DataProvider")) & " , '" & Replace(Session("txtEmpID") & "", "'", "''") & "','" & "All Vendors" & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLQuery)

                ' Runs only after the Employee row exists; its failure lands in the outer Catch,
                ' so the vendor stays saved while the function returns False.
                gp_SaveEmployeeSecurity()

                If chkWebUser.Checked = True Then
                    Dim li_count As Long = 0
                    Dim ls_WebUserSQL As String = ""

                    ' Counts existing web users for this product code; the count is compared with
                    ' the paid-user limit held in session.
                    ls_WebUserSQL = "SELECT COUNT(*) FROM WebUsers WHERE  WebUsers.ProductID = '" & Session("ProdCode") & "';"

                    li_count = gf_ExecuteQueryScalar(ls_WebUserSQL, Session("cnGlobal"), "Number")

                    ' At or over the limit, no web user is added, but the vendor record is already
                    ' saved, as the message states.
                    If li_count >= Session("gvi_NumOfPaidWebUsers") Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','Status: You Cannot Mark Vendor as BillQuick User as You have already assigned All Paid Users. Record saved successfully'); </script>")
                    Else

                        '*** Insert In WEBUSER
                        If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                            ' The two branches differ only in the date literal: quoted for SQL,
                            ' wrapped in # for the other provider.
                            ls_WebUserSQL = "INSERT INTO WebUsers (EmployeeID,Misc1,Misc2,LastUpdated,ProductID)"
                            ' The employee ID is upper-cased for the web-user row.
                            ls_WebUserSQL = ls_WebUserSQL & " VALUES('" & Replace(UCase(Session("txtEmpID")) & "", "'", "''") & "','" & Session("ProdCode") & "', '" & HttpContext.Current.Session("gs_ClientIPAddress") & "','" & MakeUSDATE(Date.UtcNow, True) & "','" & Session("ProdCode") & "');"
                        Else
                            ls_WebUserSQL = "INSERT INTO WebUsers (EmployeeID,Misc1,Misc2,LastUpdated,ProductID)"
                            ls_WebUserSQL = ls_WebUserSQL & " VALUES('" & Replace(UCase(Session("txtEmpID")) & "", "'", "''") & "','" & Session("ProdCode") & "', '" & HttpContext.Current.Session("gs_ClientIPAddress") & "',#" & MakeUSDATE(Date.UtcNow, True) & "#,'" & Session("ProdCode") & "');"
                        End If

                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_WebUserSQL)
                    End If
                End If

                ' This success message is registered even when the paid-user warning above was
                ' also shown.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data saved successfully','MID'); </script>")

                Session("EmpMode") = "Edit"
                ' The result is set before audit logging, so failures in the logging block below
                ' cannot turn a completed save into False.
                fp_SaveRecord = True
                ' The saved ID is kept in session as the clone source.
                Session("NewECloneID") = Session("txtEmpID")

                'Write Event in Audit Log
                Try
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor", "Save", txtEmpID.Text.Trim & " ")

                    If Not Session("hashtableVenID") Is Nothing Then
                        Dim ht As Hashtable = CType(Session("hashtableVenID"), Hashtable)
                        ' Keys follow the table size, e.g. with two entries the new key is
                        ' "VenID2"; if that key already exists, Add throws and the inner Catch
                        ' handles it.
                        ht.Add("VenID" & ht.Count, txtEmpID.Text.Trim)
                        Session("hashtableVenID") = ht
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                End Try
            Catch ex As Exception
                ' Any failure from schema fill through the web-user insert ends here, returning
                ' False even if the Employee row was already written.
                gp_ExceptionHandler(ex, False, "")
            Finally
                ' Clears the locals whether or not the save succeeded.
                SQLString = Nothing
                FieldValue = Nothing
                ld_HiredDate = Nothing
            End Try
        End If
    End Function
#End Region

End Class
