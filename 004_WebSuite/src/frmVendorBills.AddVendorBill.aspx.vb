Imports System.Data.OleDb
Imports System.Web.Services

Partial Public Class frmVendorBills
    Inherits BasePage

#Region "Declaration"
    ''' <summary>
    ''' Saves the bill header. It rejects a bill date on or before the closing date, then counts
    ''' VendorBill rows with the ViewState bill id. A count above zero runs an UPDATE and zero runs
    ''' an INSERT. Date and GUID literals are written in JET syntax (#date#, {guid {...}}) or as
    ''' quoted strings for other providers. pExitStatus is set True only when a duplicate bill
    ''' number stops an insert. The permission exits and the closing-date exit leave it unchanged.
    ''' </summary>
    Private Sub fp_AddinVendorBillTable(Optional ByRef pExitStatus As Boolean = False)
        Dim ls_Sql As String
        Dim ls_Count As String
        Dim ldt_logTime As DateTime = Now
        Try
            ' A fresh GUID is made on every call, but only the insert path uses it, as the new
            ' VendorBillID.
            VendorGuid = System.Guid.NewGuid()
            ls_VBdate = VBill_Date()

            '//Checking Whether the enterd date is less or equal to closing date.
            If gridVendorBillsItems.Items.Count > 0 Then
                ' The test is "<=", so a bill dated exactly on the closing date is refused. With a
                ' closing date of 31 March, a 31 March bill is blocked and a 1 April bill passes.
                If CDate(Session("ls_VBdate")) <= Session("gs_ClosingDate") Then
                    Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','Vendor Bill date cannot be older than the closing date.'); </script>")
                    blnIsClosed = True
                    Exit Sub
                End If
                blnIsClosed = False
            Else
                ' Apostrophes and commas are stripped before CDate, because ls_VBdate may carry
                ' SQL literal punctuation around the date.
                If gridVendorBillsItems.Items.Count = 0 And CDate(ls_VBdate.Replace("'", "").Replace(",", "")) <= CDate(Session("gs_ClosingDate")) Then
                    Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','Vendor Bill date cannot be older than the closing date.'); </script>")
                    blnIsClosed = True
                    Exit Sub
                End If
                blnIsClosed = False
            End If

            ' CDate below parses the due date text, so an empty or unparseable due date raises and
            ' ends in the exception handler.
            ls_VBduedate = txtDueDate.Text.Trim

            If UCase(Session("gs_DataProvider")) = "JET" Then
                ls_VBduedate = " #" & CDate(ls_VBduedate) & "#, "
            Else
                ls_VBduedate = " '" & CDate(ls_VBduedate) & "',"
            End If
            ' The count picks the branch. An empty scalar result skips both the update and the
            ' insert without any message.
            ls_Sql = "SELECT COUNT(*) FROM VendorBill WHERE VendorBillID ='" & gf_IsGuidMalformed(ViewState("VendorBillGuidID")) & "';"
            ls_Count = ""
            ls_Count = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
            If ls_Count <> "" Then
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' Both dates are rebuilt through MakeUSDATE with a trailing comma. That lets
                    ' them drop straight into the SET list or VALUES list, which is why the pieces
                    ' that follow start without a comma of their own.
                    ls_VBdate = "#" & MakeUSDATE(CDate(ls_VBdate.Replace("'", "").Replace(",", "")), False) & "#,"
                    ls_VBduedate = "#" & MakeUSDATE(CDate(ls_VBduedate.Replace("'", "").Replace(",", "")), False) & "#,"
                Else
                    ls_VBdate = "'" & MakeUSDATE(CDate(ls_VBdate.Replace("'", "").Replace(",", "")), False) & "',"
                    ls_VBduedate = "'" & MakeUSDATE(CDate(ls_VBduedate.Replace("'", "").Replace(",", "")), False) & "',"
                End If

                'update in vendor bill table
                If CInt(ls_Count) > 0 Then
                    ' The two UPDATE forms differ only in how LastUpdated and TermID are quoted.
                    ' The column list and order are the same.
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ls_Sql = "UPDATE VendorBill SET "
                        ls_Sql = ls_Sql & "BillDate= " & ls_VBdate & ""
                        ls_Sql = ls_Sql & "VendorID = '" & gf_CleanString(txtVendorID.Text) & "', "
                        ls_Sql = ls_Sql & "BillMemo = '" & gf_CleanString(txtMemo.Text) & "', "
                        ls_Sql = ls_Sql & "BillRef = '" & gf_CleanString(txtReference.Text) & "', "
                        ls_Sql = ls_Sql & "BillDueDate =" & ls_VBduedate & ""
                        ls_Sql = ls_Sql & "BillNumber = '" & txtBillNo.Text.Trim.Replace("'", "") & "', "
                        ' LastUpdated is the current time converted to UTC, formatted with
                        ' MakeUSDATE's second argument True, unlike the bill dates, which pass
                        ' False.
                        ls_Sql = ls_Sql & "LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
                        ' Term and AP account are added to the SET list only when a value is
                        ' selected, so an empty dropdown leaves the stored value as it was rather
                        ' than clearing it.
                        If ddVBTerm.SelectedValue <> String.Empty Then
                            ls_Sql = ls_Sql & ",TermID={guid {" & ddVBTerm.SelectedValue.ToString & "}}"
                        End If
                        If ddAcctPayable.SelectedValue <> String.Empty Then
                            ls_Sql = ls_Sql & ",APAccountID='" & ddAcctPayable.SelectedValue.ToString & "'"
                        End If

                        ' The WHERE clause formats the id with gf_GetBackendCompatibleGuidString,
                        ' while the count query above uses gf_IsGuidMalformed.
                        ls_Sql = ls_Sql & " WHERE VendorBillID = " & gf_GetBackendCompatibleGuidString(ViewState("VendorBillGuidID")) & ";"
                    Else
                        ls_Sql = "UPDATE VendorBill SET "
                        ls_Sql = ls_Sql & "BillDate= " & ls_VBdate & ""
                        ls_Sql = ls_Sql & "VendorID = '" & gf_CleanString(txtVendorID.Text) & "', "
                        ls_Sql = ls_Sql & "BillMemo = '" & gf_CleanString(txtMemo.Text) & "', "
                        ls_Sql = ls_Sql & "BillRef = '" & gf_CleanString(txtReference.Text) & "', "
                        ls_Sql = ls_Sql & "BillDueDate =" & ls_VBduedate & ""
                        ls_Sql = ls_Sql & "BillNumber = '" & txtBillNo.Text.Trim.Replace("'", "") & "', "
                        ls_Sql = ls_Sql & "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                        If ddVBTerm.SelectedValue <> String.Empty Then
                            ls_Sql = ls_Sql & " ,TermID='" & ddVBTerm.SelectedValue.ToString & "'"
                        End If
                        If ddAcctPayable.SelectedValue <> String.Empty Then
                            ls_Sql = ls_Sql & ",APAccountID='" & ddAcctPayable.SelectedValue.ToString & "'"
                        End If
                        ls_Sql = ls_Sql & " WHERE VendorBillID = " & gf_GetBackendCompatibleGuidString(ViewState("VendorBillGuidID")) & ";"

                    End If
                    ' Permission is checked after the SQL is built but before it runs. Update is
                    ' refused when giVB_AllowUpdate is False unless the session is in NewMode. On
                    ' refusal the memo is cleared and nothing is written.
                    If Session("giVB_AllowUpdate") = False AndAlso Not Session("NewMode") = True Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','You do not have permission to Update Record, Please contact your System Administrator.'); </script>")
                        txtMemo.Text = ""
                        Exit Sub
                    End If
                    gf_ExecuteQuery(Session("cnGlobal"), ls_Sql)
                    Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data updated successfully','MID'); </script>")
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor Bills", "Modify", txtBillNo.Text)
                    ' Storing the bill date here means the next call, if the grid has items,
                    ' checks this date against the closing date.
                    Session("ls_VBdate") = txtDate.Text.Trim
                Else
                    ' The duplicate check runs only when the ViewState flag forbids duplicates. A
                    ' hit clears and focuses the bill number, and pExitStatus tells the caller the
                    ' save did not happen.
                    If ViewState("fb_AllowDuplicateVBNum") = False Then
                        If ff_IsDuplicateVBNum(txtBillNo.Text.Trim) Then
                            txtBillNo.Text = ""
                            txtBillNo.Focus()
                            pExitStatus = True
                            Exit Sub
                        End If
                    End If
                    'insert into vendorbill table
                    ls_Sql = "INSERT INTO VendorBill(VendorBillID,BillNumber,BillDate, "
                    ' The VALUES parts appended below must follow this exact column order.
                    ' IsSystem is always 0, and CreatedOn and LastUpdated both take the current
                    ' UTC time.
                    ls_Sql = ls_Sql & "VendorID,BillMemo,BillDueDate,BillRef,LastUpdated,TermID,APAccountID,IsSystem,CreatedOn)"

                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' JET receives the new id wrapped in braces; the other provider gets the
                        ' bare GUID string.
                        ls_Sql = ls_Sql & " VALUES ('{" & VendorGuid.ToString & "}','" & txtBillNo.Text.Trim.Replace("'", "") & "'," & ls_VBdate

                        ' Vendor, memo and reference have apostrophes doubled, but the bill number
                        ' has apostrophes removed outright, so a number typed with one is stored
                        ' without it.
                        ls_Sql = ls_Sql & "'" & txtVendorID.Text.Trim.Replace("'", "''") & "'"
                        ' A blank memo or reference is stored as NULL rather than an empty string.
                        ' On insert, the term and AP account likewise become NULL when nothing is
                        ' selected.
                        If txtMemo.Text.Trim <> String.Empty Then
                            ls_Sql = ls_Sql & " ,'" & txtMemo.Text.Trim.Replace("'", "''") & "'"
                        Else
                            ls_Sql = ls_Sql & ",NULL"
                        End If

                        ' ls_VBduedate already ends with a comma, so the reference value follows
                        ' without one.
                        ls_Sql = ls_Sql & "," & ls_VBduedate

                        If txtReference.Text.Trim <> String.Empty Then
                            ls_Sql = ls_Sql & "'" & txtReference.Text.Trim.Replace("'", "''") & "'"
                        Else
                            ls_Sql = ls_Sql & "NULL"
                        End If

                        ls_Sql = ls_Sql & ",#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
                        If ddVBTerm.SelectedValue <> String.Empty Then
                            ls_Sql = ls_Sql & ",{guid {" & ddVBTerm.SelectedValue.ToString & "}}"
                        Else
                            ls_Sql = ls_Sql & ",NULL"
                        End If
                        If ddAcctPayable.SelectedValue <> String.Empty Then
                            ls_Sql = ls_Sql & ",'" & ddAcctPayable.SelectedValue.ToString & "'"
                        Else
                            ls_Sql = ls_Sql & ",NULL"
                        End If

                        ls_Sql = ls_Sql & ",0"
                        ls_Sql = ls_Sql & ",#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"

                        ls_Sql = ls_Sql & ");"
                    Else
                        ls_Sql = ls_Sql & " VALUES ( '" & VendorGuid.ToString & "','" & txtBillNo.Text.Trim.Replace("'", "") & "'," & ls_VBdate

                        ls_Sql = ls_Sql & "'" & txtVendorID.Text.Trim.Replace("'", "''") & "'"
                        If txtMemo.Text.Trim <> String.Empty Then
                            ls_Sql = ls_Sql & " ,'" & txtMemo.Text.Trim.Replace("'", "''") & "'"
                        Else
                            ls_Sql = ls_Sql & ",NULL"
                        End If

                        ls_Sql = ls_Sql & "," & ls_VBduedate

                        If txtReference.Text.Trim <> String.Empty Then
                            ls_Sql = ls_Sql & "'" & txtReference.Text.Trim.Replace("'", "''") & "'"
                        Else
                            ls_Sql = ls_Sql & "NULL"
                        End If

                        ls_Sql = ls_Sql & ",'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                        If ddVBTerm.SelectedValue <> String.Empty Then
                            ls_Sql = ls_Sql & " ,'" & ddVBTerm.SelectedValue.ToString & "'"
                        Else
                            ls_Sql = ls_Sql & ",NULL"
                        End If
                        If ddAcctPayable.SelectedValue <> String.Empty Then
                            ls_Sql = ls_Sql & ",'" & ddAcctPayable.SelectedValue.ToString & "'"
                        Else
                            ls_Sql = ls_Sql & ",NULL"
                        End If
                        ls_Sql = ls_Sql & ",0"
                        ls_Sql = ls_Sql & ",'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                        ls_Sql = ls_Sql & ");"
                    End If
                    ' The add permission is checked only after the INSERT text is built. On
                    ' refusal, NewVBID is not set and no row is written.
                    If Session("giVB_AllowAddNew") = False Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','You do not have  permission to Add New record, Please contact your System Administrator.'); </script>")
                        Exit Sub
                    End If
                    ' NewVBID is recorded before the insert runs, so it holds the id even if
                    ' execution then raises.
                    ViewState("NewVBID") = VendorGuid.ToString
                    gf_ExecuteQuery(Session("cnGlobal"), ls_Sql)

                    ' After the insert, fp_GetVendorBillIDJetSql runs with the new id, and
                    ' ViewState("VBInvNumFull") is then compared with the entered number.
                    fp_GetVendorBillIDJetSql(VendorGuid.ToString)
                    ' The last-number setting is written only when the entered bill number equals
                    ' VBInvNumFull with its braces removed. A hand-typed number that differs
                    ' leaves VB_LASTVBNUM unchanged.
                    If txtBillNo.Text = ViewState("VBInvNumFull").ToString.Replace("{", "").Replace("}", "") Then
                        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "VB_LASTVBNUM", ViewState("VBInvNumFull"))
                    End If
                    Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data saved successfully','MID'); </script>")
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor Bills", "New", txtBillNo.Text)
                    Session("ls_VBdate") = txtDate.Text.Trim
                    ' The journal link is enabled only once a new bill row exists.
                    lnklistProjJournal.Enabled = True

                End If

            End If

        Catch ex As Exception
            ' Any failure, including a CDate parse error, goes to gp_ExceptionHandler with False.
            ' The caller sees no exit status from this path.
            gp_ExceptionHandler(ex, False)
        End Try

    End Sub
#End Region
#Region "METHODS"
    ''' <summary>
    ''' Resets the header text boxes and the line-entry fields, sets units back to 1, and unchecks
    ''' the three check boxes. It leaves the bill date, due date and both dropdowns as they are.
    ''' </summary>
    Sub fp_ClearControls()
        txtVendorID.Text = ""
        txtReference.Text = ""
        txtMemo.Text = ""
        txtReference.Text = ""
        txtProj.Text = ""
        txtActivity.Text = ""
        TxtDescription.Text = ""
        txtUnits.Text = "1"
        txtrate.Text = ""
        txtMarkUp.Text = ""
        txtAmount.Text = ""
        txtNewMemo.Text = ""
        txtClassification.Text = ""
        txtPurchaseTax.Text = ""
        chkdServiceOrExp.Checked = False
        txtBillNo.Text = ""
        chkXtra.Checked = False
        chkBillable.Checked = False

        ' The grid is refilled by calling fp_fillGridVendorBillItems with an empty string and 0.
        fp_fillGridVendorBillItems(String.Empty, 0)

    End Sub
#End Region

End Class
