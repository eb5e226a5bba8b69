' Supports the vendor edit page: it saves records, converts a vendor to an employee, builds a
' filtered employee list, loads security flags, checks custom fields and moves between records.
' Most handlers first copy the current ID into Session("txtEmpID"), and the conversion and project
' checks build their SQL from that value. Problems are shown to the user by registering a
' BRINOMEXShowModalAlert script block titled with Session("VNDRCustonLabel"). Queries run on the
' connection held in Session("cnGlobal"). Record navigation walks a Hashtable in
' Session("hashtableVenID") whose keys are "VenID" plus a zero-based position kept in
' ViewState("rowIndex").
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Serialization
Imports Microsoft.Exchange.WebServices.Data
Imports System.Web.Mail
Imports System.Drawing
Imports System.Web.UI.WebControls


Partial Public Class Vendor_VendorEdit
    Inherits BasePage

#Region "GeneralCode"

    ''' <summary>
    ''' Returns False after queuing an alert when the ID or either name box is empty, and True
    ''' otherwise. Only the ID is trimmed, so a name made only of spaces counts as filled in.
    ''' </summary>
    Private Function ff_GeneralRequiredFieldsExists() As Boolean
        'Return Value-Boolean type
        'Function processes required fields for the page

        If Trim(txtEmpID.Text) = "" Or txtEmpFName.Text = "" Or txtEmpLName.Text = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript>" & _
            "BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','" & "Employee ID ,Last Name, First Name are required field and cannot be left blank." & "'" & "); </script>")
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Counts Project rows whose EmployeeID matches Session("txtEmpID"). When the count is above
    ''' zero it returns True and queues an alert, so a True result tells the caller to block making
    ''' the record inactive.
    ''' </summary>
    Private Function ff_IsVendorAssociatedWithProj() As Boolean
        'Return Value-Boolean type
        'Function checks if the vendor is associated with project and if yes, doesn't allow it to be made inactive

        Dim sSql As String
        Dim dCount As Double

        sSql = "SELECT COUNT(EmployeeID) FROM Project WHERE " & _
                " EmployeeID = '" & Replace(CStr(Session("txtEmpID")), "'", "''") & "';"
        ' The "Double" argument asks for the count back as a number, so it can be compared with
        ' zero.
        dCount = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"), "Double")
        If dCount > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> " & _
            "BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','" & Session("VNDRCustonLabel") & " cannot be set as inactive because it is associated to a Project." & "'" & "); </script>")
            Return True
        End If

        Return False
    End Function

    Protected Sub lnkSave_Click(sender As Object, e As EventArgs)

        ' The ID is stored in session before saving because Session("txtEmpID") is the key the
        ' other handlers here use to find the current record.
        Session("txtEmpID") = txtEmpID.Text
        fp_SaveRecord()

    End Sub

    ''' <summary>
    ''' Converts the vendor only when every check passes, in this order: an ID is entered, the
    ''' stored Employee row has both a first and a last name, and no VendorBill or PurchaseOrder row
    ''' refers to the vendor. The first failed check queues its alert and exits, and nothing is
    ''' changed. The name and project checks key on Session("txtEmpID"), but the bill and order
    ''' checks key on the trimmed text box, so both must name the same record.
    ''' </summary>
    Protected Sub lnkCovertToEmp_Click(sender As Object, e As EventArgs) Handles lnkCovertToEmp.Click

        Dim sSql As String = String.Empty
        Try
            If txtEmpID.Text = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> " & _
            "BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','" & "Please select a record before converting it to Employee." & "'" & "); </script>")
                Exit Sub
            End If

            sSql = "SELECT EmpFName FROM Employee WHERE EmployeeID = '" & Replace(CStr(Session("txtEmpID")), "'", "''") & "';"
            ' The names checked here are the ones already stored in the database, not the ones
            ' typed on the page. A missing row comes back as an empty value and is rejected the
            ' same way as an empty name.
            If gf_ExecuteQueryScalar(sSql, Session("cnGlobal")) = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> " & _
            "BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','" & "First Name and Last Name are required for conversion." & "'" & "); </script>")

                Exit Sub
            End If

            sSql = "SELECT EmpLName FROM Employee " & _
      " WHERE EmployeeID = '" & Replace(CStr(Session("txtEmpID")), "'", "''") & "';"
            If gf_ExecuteQueryScalar(sSql, Session("cnGlobal")) = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> " & _
            "BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','" & "First Name and Last Name are required for conversion." & "'" & "); </script>")

                Exit Sub
            End If

            sSql = "SELECT VendorID FROM VendorBill " & _
         " WHERE VendorID = '" & txtEmpID.Text.Trim.Replace("'", "''") & "';"
            If gf_ExecuteQueryScalar(sSql, Session("cnGlobal")) <> "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> " & _
            "BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','" & HttpUtility.JavaScriptStringEncode(txtEmpID.Text.Trim) & " cannot be converted to Employee because " & HttpUtility.JavaScriptStringEncode(txtEmpID.Text.Trim) & " has some vendor bills associated." & "'" & "); </script>")

                Exit Sub
            End If
            sSql = "SELECT VendorID FROM PurchaseOrder " & _
             " WHERE VendorID = '" & txtEmpID.Text.Trim.Replace("'", "''") & "';"
            If gf_ExecuteQueryScalar(sSql, Session("cnGlobal")) <> "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> " & _
            "BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','" & HttpUtility.JavaScriptStringEncode(txtEmpID.Text.Trim) & " cannot be converted to Employee because " & HttpUtility.JavaScriptStringEncode(txtEmpID.Text.Trim) & " has some purchase orders associated." & "'" & "); </script>")

                Exit Sub
            End If
            Try
                ' Moves this record's attachments from entry type 5, the type the attach-files
                ' popup below opens with, to type 6. This runs in its own Try, so a failure is
                ' only logged and the conversion carries on.
                sSql = "UPDATE LinkedFiles SET EntryType=" & 6
                sSql += " WHERE LinkedRecordID = '" & Replace(CStr(Session("txtEmpID")), "'", "''") & "' "
                sSql += "AND EntryType = " & 5 & ";"
                gf_ExecuteQuery(Session("cnGlobal"), sSql)
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            End Try

            Try
                ' Moves linked to-do items from entry type 1 to 0. Like the attachment update, a
                ' failure here is logged and does not stop the conversion.
                sSql = "UPDATE ToDoTable SET EntryType=" & 0
                sSql += " WHERE LinkedRecordID = '" & txtEmpID.Text.Trim.Replace("'", "''") & "' "
                sSql += "AND EntryType = " & 1 & ";"
                gf_ExecuteQuery(Session("cnGlobal"), sSql)
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            End Try

            ' Clears IsSub and writes the names from the text boxes, not the stored ones that were
            ' checked above. It also resets the default group to ALL.
            sSql = "Update Employee set IsSub = 0,EmpFName='" & txtEmpFName.Text.Replace("'", "''") & "',EmpLName='" & txtEmpLName.Text.Replace("'", "''") & "',DefaultGroupID='ALL' "
            sSql += " WHERE EmployeeID = '" & Replace(CStr(Session("txtEmpID")), "'", "''") & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSql)

            ' The success alert is queued before the group rows are rebuilt, so an error in the
            ' steps below is handled after the message has already been registered.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> " & _
            "BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','" & "Vendor Converted to Employee Sucessfully." & "'" & "); </script>")

            sSql = String.Empty

            ' Old group memberships are deleted first, so gp_UpdateGroupTables then rebuilds them
            ' for the record as an Employee.
            sSql = "DELETE FROM EmployeeGroupDetail WHERE EmployeeID = '" & Replace(CStr(Session("txtEmpID")), "'", "''") & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSql)

            gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), Session("txtEmpID").ToString, "Employee", Session("gs_DataProvider"), "")

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    Protected Sub lnkSave_Click1(sender As Object, e As EventArgs) Handles lnkSave.Click
        ' Stops before saving when the hidden confirmation field says "false" while the
        ' direct-multi field says "true".
        If (hdnConfirmStatus.Value = "false" And hdnFSDirectMulti.Value = "true") Then Exit Sub

        ' In Edit mode the record is updated and the ID box is locked. Save stays enabled only if
        ' Session("AllowUpdate_Vendor") allows it, because pressing Save again runs another
        ' update.
        If Session("EmpMode") = "Edit" Then
            Session("txtEmpID") = txtEmpID.Text
            fp_GeneralUpdate()
            fp_HideShowControls()

            'Disable TxtID; enable Btn Save only if security allows, since clicking save results in update
            txtEmpID.Enabled = False
            txtEmpID.BackColor = Color.LightGray
            lnkSave.Enabled = Session("AllowUpdate_Vendor")

        Else 'session variable is new
            Session("txtEmpID") = txtEmpID.Text
            fp_SaveRecord()
            fp_HideShowControls()



            ' A new record only locks its ID once an ID has actually been entered. The New link is
            ' then enabled according to Session("AllowAddNew_Vendor").
            If txtEmpID.Text <> "" Then
                txtEmpID.Enabled = False
            End If
            lnkNew.Enabled = Session("AllowAddNew_Vendor")
        End If

        ' Resets the buffer state to "0" after either path.
        txtBufferState.Value = "0"


    End Sub

#End Region

#Region "Filters"
    ''' <summary>
    ''' Builds one display string per active employee: the ID, last name, first name, middle initial
    ''' and title, joined by " |. ". It then stores the paged result in Session("VenManagerData").
    ''' </summary>
    Private Sub fp_FillList()
        Dim dtEmployees As DataTable
        Dim Filters As String
        Try
            Dim sSQL As String
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' For the SQL provider, + and coalesce turn null parts into empty text instead of
                ' making the whole string null. Other providers join the parts with the &
                ' operator.
                sSQL = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                sSQL = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If


            ' A null Status counts as Active. The trailing space lets the optional AND clause be
            ' appended directly.
            sSQL = sSQL & " FROM Employee " & _
                   "WHERE ( (Status IS NULL OR Status='Active')) "

            ' The per-user EMP_FILTERS setting is pasted into IN(...) unchanged, so it must
            ' already be a valid SQL value list. One trailing comma is removed first. For example,
            ' "'A1','B2'," becomes "'A1','B2'".
            Filters = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            If Filters.EndsWith(",") Then
                Filters = Filters.Substring(0, Filters.Length - 1)
            End If
            ' The saved filter applies only while the filters checkbox is ticked, and only when
            ' the setting is not empty.
            If chkFilters.Checked = True Then
                If Filters <> "" Then
                    sSQL = sSQL & "AND EmployeeID IN(" & Filters & ") "
                End If
            End If

            sSQL = sSQL & " ORDER BY EmployeeID;"


            dtEmployees = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 1, 10, Session("MaximumRecords"), True)
            Session("VenManagerData") = dtEmployees


        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub


    'LOGIC to fetch the Security rights for the current user
    Private Sub fp_GetEmployeeSecurity(UID As String)
        ' Starts with every employee permission set to True in session. When
        ' Session("gb_SecurityOn") is True, the stored settings for module 9 can turn individual
        ' flags off.
        Dim ModuleSecuritySetting As String
        Dim Count As Short
        Dim ActualCount As Short
        Dim Security(13) As Byte

        'Code added to set the security for the newly added Employee
        Session("AllowToUse_Emp") = True
        Session("AllowUpdate_Emp") = True
        Session("AllowDelete_Emp") = True
        Session("AllowAddNew_Emp") = True
        Session("AllowReadUpdateDeleteAll_Emp") = True

        Session("AllowGroupToUse_Emp") = True
        Session("AllowGroupUpdate_Emp") = True
        Session("AllowGroupDelete_Emp") = True

        'Reminder Security for Employee
        Session("AllowReminders_Emp") = True
        Session("AllowReadRate_Emp") = True 'Hiding Rate if user does not have permission

        Session("AllowReadUpdate_Emp_whomIManage") = True

        ' Fills all 14 slots with 1 so that any position missing from the stored string grants
        ' access.
        For Count = 0 To 13
            Security(Count) = "1"
        Next

        If Session("gb_SecurityOn") = True Then

            'Pass hardcoded EmployeeModule
            ModuleSecuritySetting = gf_GetSecuritySettings(9, UID, Session("cnGlobal"), True, False)
            'MODULEITEM EMPLOYEE SECURITY SETTING IN THIS STRING
            ModuleSecuritySetting = ModuleSecuritySetting.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' When the string starts with a pipe, both the first and last characters are removed.
            ' For example, "|1|1|0|" becomes "1|1|0".
            If Left(ModuleSecuritySetting, 1) = "|" Then ModuleSecuritySetting = Mid(ModuleSecuritySetting, 2, ModuleSecuritySetting.Length - 2)

            ' The values sit on every other character, so the step is 2. With "1|1|0", Count takes
            ' the values 0, 2 and 4, and Security(0..2) becomes 1, 1, 0. The empty Catch blocks
            ' swallow writes past Security(13) when the string holds more than 14 values.
            For Count = 0 To Len(Trim(ModuleSecuritySetting)) - 1 Step +2
                ' - If db field is empty, set it so all checks all on
                Try
                    Security(ActualCount) = "1"
                Catch
                End Try
                'the settings are delimited by char 124 or |
                Try
                    Security(ActualCount) = ModuleSecuritySetting.Substring(Count, 1)
                Catch
                End Try
                ActualCount += 1
            Next

            ' Only a value of exactly 0 removes a permission. Slots 0 to 7 map to the use, update,
            ' delete, add, all-records and group rights, and slots 10 to 12 map to reminders, rate
            ' visibility and the whom-I-manage rights.
            If Security(0) = 0 Then Session("AllowToUse_Emp") = False
            If Security(1) = 0 Then Session("AllowUpdate_Emp") = False
            If Security(2) = 0 Then Session("AllowDelete_Emp") = False
            If Security(3) = 0 Then Session("AllowAddNew_Emp") = False
            If Security(4) = 0 Then Session("AllowReadUpdateDeleteAll_Emp") = False

            If Security(5) = 0 Then Session("AllowGroupToUse_Emp") = False
            If Security(6) = 0 Then Session("AllowGroupUpdate_Emp") = False
            If Security(7) = 0 Then Session("AllowGroupDelete_Emp") = False

            'Reminder Security for Employee
            If Security(10) = 0 Then Session("AllowReminders_Emp") = False
            If Security(11) = 0 Then Session("AllowReadRate_Emp") = False 'Hiding Rate if user does not have permission
            If Security(12) = 0 Then Session("AllowReadUpdate_Emp_whomIManage") = False
        End If

        ' Grants update rights for the service fee schedule only when settings 0 and 1 of that
        ' module are both True. This step runs whether or not security is switched on.
        If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ServiceFeeSchedule, 0) = True And _
         gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ServiceFeeSchedule, 1) = True Then
            ViewState("SFSUpdateSecurity") = "True"
        Else
            ViewState("SFSUpdateSecurity") = "False"
        End If

    End Sub

    ''' <summary>
    ''' Checks each non-empty text box against the type name at the same index in othertype, so the
    ''' two arrays must line up. Types other than NUMERIC, DATE and CURRENCY are accepted without
    ''' checking. The first bad value clears its box, queues an alert and returns False.
    ''' </summary>
    Private Function fp_ValidateProjectOther(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean

        ' Here's where the values are validated according to their respective data types
        ' Descrip: validate wether value entered is of correct data type and is of database value
        Try
            Dim sDataType As String
            Dim iCounter As Short


            For iCounter = 0 To txtOther.Length - 1
                If txtOther(iCounter).Text <> "" Then
                    sDataType = othertype(iCounter)
                    sDataType = sDataType.ToUpper

                    'check to see if the entered text can be converted to proper database values (numeric,date,currency,etc)

                    Select Case sDataType

                        Case "NUMERIC"
                            If IsNumeric(txtOther(iCounter).Text.Trim) Then
                            Else
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> " & _
                                       "BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','" & "Please enter a valid Numeric Value." & "'" & "); </script>")
                                txtOther(iCounter).Text = ""
                                Return False
                            End If

                        Case "DATE"
                            If IsDate(txtOther(iCounter).Text.Trim) Then
                            Else
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> " & _
                                      "BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','" & "Please enter a valid Date." & "'" & "); </script>")

                                txtOther(iCounter).Text = ""
                                Return False
                            End If

                        Case "CURRENCY"
                            Try
                                ' Parses the text with the current culture's currency rules, so
                                ' "$1,234.50" parses to 1234.5. The box text is then rewritten in
                                ' the currency format.
                                txtOther(iCounter).Text = Convert.ToString(Double.Parse(txtOther(iCounter).Text.Trim, System.Globalization.NumberStyles.Currency))
                                txtOther(iCounter).Text = Format(txtOther(iCounter).Text.Trim, "Currency")
                            Catch ex As Exception
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> " & _
                                      "BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','" & "Please enter a valid Currency Value. " & "'" & "); </script>")

                                txtOther(iCounter).Text = ""
                                Return False
                            End Try

                    End Select

                End If

            Next iCounter
            ' When an unexpected exception reaches the outer Catch, the function ends without a
            ' Return and so yields False.
            Return True
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Function
#End Region


#Region "Attach files"
    ''' <summary>
    ''' Opens the file attachment page in a popup for the current ID, using entry type 5. The ID is
    ''' URL-escaped. The window options come from Session("FileLinkingWindowsOpenParams"), and
    ''' nothing opens while the ID box is empty.
    ''' </summary>
    Protected Sub lnkAttachFiles_Click(sender As Object, e As EventArgs) Handles lnkAttachFiles.Click
        'Attach files
        Dim sScript As String
        Dim id As String = txtEmpID.Text
        sScript = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & _
                    System.Uri.EscapeDataString(id)
        sScript += "&Type=" & 5 & "'"

        If id <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "MyWin", sScript & _
                        ",'FileAttach'," & Session("FileLinkingWindowsOpenParams") & ");Wnd.focus()</script>")
        End If
    End Sub

#End Region

#Region "Navigation Buttons"
    ''' <summary>
    ''' Clears Session("ReturnURL") before opening the Employee filter window, which targets the
    ''' txtMangr field.
    ''' </summary>
    Protected Sub LnkEmpProjFilters_Click(sender As Object, e As EventArgs) Handles LnkEmpProjFilters.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Page, "txtMangr")
    End Sub


    ''' <summary>
    ''' Steps back one position. If the new position is 0 or more, that record is loaded, and
    ''' Previous is disabled once position 0 is reached. If the step goes below 0, Previous is
    ''' disabled and the position is clamped back to 0.
    ''' </summary>
    Protected Sub lnkPrevious_Click(sender As Object, e As EventArgs) Handles lnkPrevious.Click

        lnkNext.Enabled = True
        ViewState("rowIndex") = ViewState("rowIndex") - 1

        Try
            ' A Hashtable's ToString returns its type name, which is never empty, so this test
            ' passes whenever the list is present. If the session value is missing, the call
            ' throws and the error goes to the handler.
            If Session("hashtableVenID").ToString() <> "" Then
                If ViewState("rowIndex") >= 0 Then
                    fp_ProcessSessionVariables(True, True, CType(Session("hashtableVenID"), Hashtable)("VenID" & ViewState("rowIndex")), False)

                    If ViewState("rowIndex") = 0 Then
                        lnkPrevious.Enabled = False
                    End If

                Else
                    lnkPrevious.Enabled = False
                    ViewState("rowIndex") = 0
                End If
            End If

            ' The selection index moves by one on every click, whichever branch ran above.
            ViewState("RowIndexForSelection") = CInt(ViewState("RowIndexForSelection")) - 1
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Steps forward one position. For example, with 5 entries and rowIndex at 3, the click loads
    ''' "VenID4" and disables Next. When the position passes the end, Next is disabled and the
    ''' increment is undone.
    ''' </summary>
    Protected Sub lnkNext_Click(sender As Object, e As EventArgs) Handles lnkNext.Click

        lnkPrevious.Enabled = True
        ViewState("rowIndex") = ViewState("rowIndex") + 1

        Try
            If Session("hashtableVenID").ToString() <> "" Then
                If ViewState("rowIndex") < CType(Session("hashtableVenID"), Hashtable).Count Then
                    fp_ProcessSessionVariables(True, True, CType(Session("hashtableVenID"), Hashtable)("VenID" & ViewState("rowIndex")), False)
                    If ViewState("rowIndex") >= CType(Session("hashtableVenID"), Hashtable).Count - 1 Then
                        lnkNext.Enabled = False
                    End If

                Else
                    lnkNext.Enabled = False
                    ViewState("rowIndex") = ViewState("rowIndex") - 1
                End If
            End If

            ' The selection index is moved up by one here, matching the decrement in the Previous
            ' handler.
            ViewState("RowIndexForSelection") = CInt(ViewState("RowIndexForSelection")) + 1
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

#End Region

End Class
