Imports System.Data.OleDb
Imports System.Web
Imports Microsoft.VisualBasic
Partial Public Class ChangeID
    Inherits System.Web.UI.Page

#Region "Update Employee"
    ''' <summary>
    ''' Renames an employee, vendor or employee group ID through every table that stores it, taking
    ''' the IDs from txtOldID and txtNewID. fb_IsGroup picks the group path, which renames
    ''' EmployeeGroup through ff_RenameFails and then its EGID dependants. The individual path
    ''' repoints the Budget tables first, renames the Employee row unless chkMerge is checked, and
    ''' then updates every column that can hold the ID, from time entries and payments to approvals,
    ''' reminders and to-dos. Under merge the old Employee row is deleted instead of renamed, and
    ''' its SecurityTable rows are dropped rather than moved.
    ''' </summary>
    Private Sub fp_UpdateEmployeeID()
        ' One statement string is reused throughout; each block overwrites s_Sql and sends it
        ' before the next block starts, so the order of blocks is the order of writes.
        Dim s_Sql As String = ""
        Try
            ' Employees and vendors share this path, so the vendor columns further down are
            ' updated whichever of the two SelectIDtoChange names.
            If Not fb_IsGroup Then
                ' The budgets are renamed before the employee, so an ID that another employee or
                ' vendor holds is refused before them: renaming onto it would fail at the employee.
                If Not chkMerge.Checked AndAlso ff_NewIDInUse("Employee", "EmployeeID") Then Exit Sub
                s_Sql = "UPDATE Budget "
                ' The new ID is trimmed and every single quote doubled, so O'Neil is written as
                ' 'O''Neil' and stays one SQL literal; the old ID in each WHERE clause goes
                ' through gf_CleanString instead.
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "',"
                ' JET receives a #...# date literal and other providers a quoted string, both
                ' holding the current time converted to UTC and formatted by MakeUSDATE; every
                ' block below repeats this switch.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ' Matching on the old ID alone means every Budget row of that employee moves, and
                ' a table with no such rows is left unchanged without error.
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                ' gf_ExecuteQuery is called without checking a result; only an exception stops the
                ' sequence, and it is caught at the end of the method.
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE BudgetActivity "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE BudgetExpense "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' Only a plain rename moves the Employee row itself; under merge the record
                ' already under the new ID is left as it is, and the old row is deleted further
                ' down.
                If Not chkMerge.Checked Then
                    s_Sql = "UPDATE Employee "
                    s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                    Else
                        s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    End If
                    s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                    ' When ff_RenameFails reports failure the method returns at once, with the
                    ' three Budget tables already pointing at the new ID.
                    If ff_RenameFails(s_Sql) Then Exit Sub
                End If

                    ' Manager references move under both rename and merge, so employees whose
                    ' EmpManager held the old ID now name the new one; sBQTableName is set here
                    ' whether or not the Employee row was renamed.
                    sBQTableName = "Employee"
                    s_Sql = "UPDATE Employee "
                    s_Sql &= "SET EmpManager = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                    Else
                        s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    End If
                    s_Sql &= " WHERE (EmpManager = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' LoginID is adjusted only for a plain rename, where the renamed row still carries
                ' the old ID as its login.
                If Not chkMerge.Checked Then
                    s_Sql = "UPDATE Employee "
                    ' The new LoginID is whatever gf_ValidateID returns when given the Employee
                    ' table, the LoginID column, the length 50, the trimmed new ID and the global
                    ' connection.
                    s_Sql &= "SET LoginID = '" & gf_ValidateID("Employee", "LoginID", 50, Trim(txtNewID.Text) & "", HttpContext.Current.Session("cnGlobal"), False, "") & "', "
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                    Else
                        s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    End If
                    ' The WHERE clause matches EmployeeID on the new ID, so this statement depends
                    ' on the Employee rename above having already run; a row whose LoginID
                    ' differed from the old ID keeps its login unchanged.
                    s_Sql &= " WHERE (EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "') AND (LoginID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)
                End If

                ' Group memberships follow the employee, so the same groups list the employee
                ' under the new ID.
                s_Sql = "UPDATE EmployeeGroupDetail "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE ExpenseLog "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "',"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' ExpenseLog needs a second statement for ApprovedBy; a row whose EmployeeID and
                ' ApprovedBy both held the old ID is changed by both statements.
                s_Sql = "UPDATE ExpenseLog "
                s_Sql &= "SET ApprovedBy = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' Fee schedule rows for the employee move in both the detail table and its Exp
                ' counterpart, each with its own statement.
                s_Sql = "UPDATE FeeScheduleDetail "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE FeeScheduleDetailExp "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' On a plain rename security rows move with the employee; on merge the old ID's
                ' rows are deleted, so the surviving ID keeps only its own SecurityTable entries.
                If Not chkMerge.Checked Then
                    s_Sql = "UPDATE SecurityTable "
                    s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                    Else
                        s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    End If
                    s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)
                Else
                    ' delete saved id from security
                    s_Sql = "DELETE FROM SecurityTable "
                    s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)
                End If

                ' Project and TimeEntry follow; TimeEntry is updated twice, once on EmployeeID and
                ' once on ApprovedBy, the one-statement-per-column pattern this method uses
                ' wherever a table has several columns holding the ID.
                s_Sql = "UPDATE Project "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "',"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE TimeEntry "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "',"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE TimeEntry "
                s_Sql &= "SET ApprovedBy = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' Payroll rows under the old EmployeeID move to the new one in the same way.
                s_Sql = "UPDATE QBPayroll "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' Messages are matched on both the recipient and the sender column, so neither
                ' side of a message stays on the old ID.
                s_Sql = "UPDATE MessageTable "
                s_Sql &= "SET MessageTo = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE MessageTo = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE MessageTable "
                s_Sql &= "SET MessageFrom = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE MessageFrom = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' AutoComplete, ProjectJournal and EmployeeProjectData are repointed on EmployeeID
                ' alone.
                s_Sql = "UPDATE AutoComplete "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "',"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' ControlType = 1 limits the change to one kind of ProjectControl entry, so a
                ' control of another type whose ControlID equals the old ID is left alone.
                s_Sql = "UPDATE ProjectControl "
                s_Sql &= "SET ControlID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') AND (ControlType = 1);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE ProjectJournal "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' On this path EmployeeProjectData is matched on EmployeeID without the
                ' IsEmployeeGroup test that the group path applies.
                s_Sql = "UPDATE EmployeeProjectData "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' WebUsers, Client and TransactionTable rows that name the old employee move to
                ' the new ID here; TransactionTable is visited again later for SubmittedBy and
                ' ApprovedBy.
                s_Sql = "UPDATE WebUsers "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE Client "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE TransactionTable "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' EmployeeControl rows are moved on EmployeeID like the tables before it.
                s_Sql = "UPDATE EmployeeControl "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' VendorID columns in VendorBill and PurchaseOrder take the same old and new IDs;
                ' for an employee rename they change only where a vendor reference equals the old
                ' ID.
                s_Sql = "UPDATE VendorBill "
                s_Sql &= "SET VendorID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE VendorID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' PurchaseOrder gets four statements, one for each column that can hold the ID:
                ' VendorID, ApprovedBy, CreatedBy and, further down, SubmittedBy.
                s_Sql = "UPDATE PurchaseOrder "
                s_Sql &= "SET VendorID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE VendorID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE PurchaseOrder "
                s_Sql &= "SET ApprovedBy = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE PurchaseOrder "
                s_Sql &= "SET CreatedBy = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE CreatedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' ReportControl and RetainerHistory are repointed on EmployeeID.
                s_Sql = "UPDATE ReportControl "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE RetainerHistory "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' The archive tables are updated like the live ones, so archived transactions and
                ' payments keep matching the renamed record.
                s_Sql = "UPDATE TransactionArchive "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' PaymentArchive and Payment are changed only on their entered-by and modified-by
                ' columns, each with its own statement; neither gets an EmployeeID update here.
                s_Sql = "UPDATE PaymentArchive "
                s_Sql &= "SET PayEnteredBy = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (PayEnteredBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE PaymentArchive "
                s_Sql &= "SET PayModifiedBy = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (PayModifiedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE Payment "
                s_Sql &= "SET PayEnteredBy = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (PayEnteredBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE Payment "
                s_Sql &= "SET PayModifiedBy = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (PayModifiedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' LinkedFiles.LinkedRecordID is compared with values built by
                ' gf_GetFileLinkedRecordIDFormat using FileAttachmentEntryType.Employee; the
                ' results are spliced in without quotes, so any quoting the column needs has to
                ' come from that formatter.
                s_Sql = "UPDATE LinkedFiles "
                s_Sql &= "SET LinkedRecordID=" & gf_GetFileLinkedRecordIDFormat(FileAttachmentEntryType.Employee, txtNewID.Text.Trim()) & " ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (LinkedRecordID =" & gf_GetFileLinkedRecordIDFormat(FileAttachmentEntryType.Employee, txtOldID.Text) & ") "
                ' The EntryType filter is 5 when SelectIDtoChange reads Vendor and 6 for any other
                ' choice, so only attachments recorded under the selected kind are moved.
                If SelectIDtoChange.SelectedValue = "Vendor" Then
                    s_Sql &= "AND (EntryType = " & 5 & ");"
                Else
                    s_Sql &= "AND (EntryType = " & 6 & ");"
                End If
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' Under merge the old Employee row is deleted at this point, while the statements
                ' after it still repoint rows from the old ID to the new one.
                If chkMerge.Checked Then
                    s_Sql = "DELETE FROM Employee "
                    s_Sql &= " WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)
                End If

                ' PTORequests is updated for both the requesting employee and the approver, and
                ' PTPayroll on EmployeeID.
                s_Sql = "UPDATE PTORequests "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE PTORequests "
                s_Sql &= "SET ApprovedBy = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE PTPayroll "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' VendorBill is visited again for SubmittedBy and ApprovedBy, separately from its
                ' VendorID update above.
                s_Sql = "UPDATE VendorBill "
                s_Sql &= "SET SubmittedBy = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (SubmittedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE VendorBill "
                s_Sql &= "SET ApprovedBy = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' TransactionTable's SubmittedBy and ApprovedBy are changed in their own
                ' statements, apart from its EmployeeID update earlier.
                s_Sql = "UPDATE TransactionTable "
                s_Sql &= "SET SubmittedBy = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (SubmittedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE TransactionTable "
                s_Sql &= "SET ApprovedBy = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' This completes the four PurchaseOrder columns that can hold the ID.
                s_Sql = "UPDATE PurchaseOrder "
                s_Sql &= "SET SubmittedBy = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (SubmittedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' UserRegistry rows are repointed on EmployeeID like the other per-employee
                ' tables.
                s_Sql = "UPDATE UserRegistry "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' A second LinkedFiles update, on its EmployeeID column, separate from the
                ' LinkedRecordID change above and with no EntryType filter.
                s_Sql = "UPDATE LinkedFiles "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' RecurringSchedules is updated on both EmployeeID and CreatedBy, one statement
                ' each.
                s_Sql = "UPDATE RecurringSchedules "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE RecurringSchedules "
                s_Sql &= "SET CreatedBy = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE (CreatedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' ReminderFor holds several IDs in one string, each wrapped in Chr(254) on both
                ' sides, so an equality test cannot find them and the ID is replaced inside the
                ' string instead.
                s_Sql = "UPDATE Employee "
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ' On SQL the server's Replace swaps every delimited occurrence of the old ID
                    ' at once; wrapping both sides in the delimiter keeps old ID A1 from matching
                    ' inside A10.
                    s_Sql &= "SET ReminderFor = Replace(ReminderFor,'" & Chr(254) & Replace(Trim(txtOldID.Text), "'", "''") & Chr(254) & "', '" & Chr(254) & Replace(Trim(txtNewID.Text), "'", "''") & Chr(254) & "'), "
                Else
                    ' Other providers rebuild the string around the first match: LEFT keeps
                    ' everything up to and including the leading delimiter, the new ID follows,
                    ' and MID resumes at the trailing delimiter. With D for the delimiter,
                    ' ReminderFor DA1DB2D and old ID B2 give INSTR 4, LEFT of 4 = DA1D, MID from
                    ' 4+4-1 = 7 = D, so new ID C3 yields DA1DC3D. A second occurrence in the same
                    ' string stays unchanged.
                    s_Sql &= " SET ReminderFor = LEFT(ReminderFor, INSTR(ReminderFor,'" & Chr(254) & Replace(Trim(txtOldID.Text), "'", "''") & Chr(254) & "')) & '" & Replace(Trim(txtNewID.Text), "'", "''") & "' &  MID(ReminderFor, INSTR(ReminderFor,'" & Chr(254) & Replace(Trim(txtOldID.Text), "'", "''") & Chr(254) & "') + LEN('" & Chr(254) & Replace(Trim(txtOldID.Text), "'", "''") & Chr(254) & "') - 1),"
                End If
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ' Only rows whose ReminderFor contains the delimited old ID are touched, so the
                ' INSTR-based expression never runs on a row where the match is absent.
                s_Sql &= " WHERE ReminderFor Like '%" & Chr(254) & gf_CleanString(Trim(txtOldID.Text)) & Chr(254) & "%';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' WorkFlow entries move on both the acting and the receiving side, one statement
                ' per column.
                s_Sql = "UPDATE WorkFlow "
                s_Sql &= "SET ActionBy = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE ActionBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE WorkFlow "
                s_Sql &= "SET SentTo = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE SentTo = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE ToDoTable "
                s_Sql &= "SET OwnerID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE OwnerID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE ToDoTable "
                s_Sql &= "SET AssignedTo = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE AssignedTo = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE ToDoTable "
                s_Sql &= "SET LinkedRecordID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE LinkedRecordID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                s_Sql &= " AND EntryType = " & 6 & ";"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' NotificationMembers and Query close the individual path; after them control
                ' falls through to the merge delete, fs_UpdateQueryTable and the success message.
                s_Sql = "UPDATE NotificationMembers "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE Query "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)
            Else
                'UPDATES WHEN GROUP ID IS BEING RENAMED
                sBQTableName = "EmployeeGroup"
                ' Group IDs live in EGID columns, so this path uses its own set of tables;
                ' sBQTableName is set before the rename is tried.
                s_Sql = "UPDATE EmployeeGroup "
                s_Sql &= "SET EGID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                ' A failed group rename stops the method here, before any EGID reference is
                ' changed.
                If ff_RenameFails(s_Sql) Then Exit Sub

                ' Budget activity and expense rows follow the group on EGID; the Budget table
                ' itself is not touched on this path.
                s_Sql = "UPDATE BudgetActivity "
                s_Sql &= "SET EGID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE BudgetExpense "
                s_Sql &= "SET EGID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' EmployeeProjectData keeps group and individual IDs in one EmployeeID column;
                ' IsEmployeeGroup = -1 restricts the change to group rows, so an employee whose ID
                ' equals the old group ID is left alone.
                s_Sql = "UPDATE EmployeeProjectData "
                s_Sql &= "SET EmployeeID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE IsEmployeeGroup = -1 AND EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' Fee schedules assigned to the group move in both the detail and the Exp table.
                s_Sql = "UPDATE FeeScheduleDetail "
                s_Sql &= "SET EGID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                s_Sql = "UPDATE FeeScheduleDetailExp "
                s_Sql &= "SET EGID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE EGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)

                ' Employees whose DefaultGroupID names the old group follow it to the new group
                ' ID.
                s_Sql = "UPDATE Employee "
                s_Sql &= "SET DefaultGroupID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_Sql &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    s_Sql &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                s_Sql &= " WHERE DefaultGroupID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)
            End If

            ' Only an individual merge deletes an Employee row; a group rename never removes one.
            If chkMerge.Checked And fb_IsGroup = False Then
                s_Sql = "DELETE FROM Employee "
                s_Sql &= " WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), s_Sql)
            End If

            ' fs_UpdateQueryTable gets the key column name, EmployeeID or EGID, with the old ID
            ' passed through gf_CleanString and the new ID only trimmed; it runs after every table
            ' update above.
            If fb_IsGroup = False Then
                fs_UpdateQueryTable("EmployeeID", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))
            Else
                fs_UpdateQueryTable("EGID", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))
            End If
            ' The success message is picked by SelectIDtoChange; if it is neither Employee nor
            ' Vendor, the changes are still made but no message is shown.
            If SelectIDtoChange.SelectedValue = "Employee" Then
                If fb_IsGroup = False Then
                    ' A label of Staff would give "Staff ID has been changed successfully." here
                    ' and "Staff Group ID has been changed successfully." on the group path.
                    f_MsgTable = Session("gs_Employee_CusLabels_0")
                Else
                    f_MsgTable = Session("gs_Employee_CusLabels_0") & " Group"
                End If
                Alert.Show(f_MsgTable & " ID has been changed successfully.", "", False, "", Page.Title)
            End If

            If SelectIDtoChange.SelectedValue = "Vendor" Then
                If fb_IsGroup = False Then
                    ' Vendor wording is read from Session("VNDRCustonLabel") under that exact key,
                    ' with " Group" appended on the group path.
                    f_MsgTable = Session("VNDRCustonLabel")
                Else
                    f_MsgTable = Session("VNDRCustonLabel") & " Group"
                End If
                Alert.Show(f_MsgTable & " ID has been changed successfully.", "", False, "", Page.Title)
            End If
        Catch ex As Exception
            ' An exception from any statement ends the method here without a success message;
            ' statements sent before it are not undone by this method.
            gp_ExceptionHandler(ex, False, "")
        Finally
        End Try
    End Sub

#End Region

End Class
