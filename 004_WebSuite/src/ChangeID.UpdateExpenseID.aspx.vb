Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class ChangeID
    Inherits Page

    ''' <summary>
    ''' Renames an expense ID, or an expense group ID when fb_IsGroup is True, by sending one UPDATE
    ''' per table that stores that ID over the session's cnGlobal connection. Each statement is
    ''' built as text and matched on the trimmed old ID. The owning row is always renamed first, and
    ''' the method returns if ff_RenameFails reports a failure, so dependent tables only move once
    ''' the owning row accepted the new ID. With chkMerge checked, the Expense row itself is not
    ''' renamed. Its references are moved to the new ID and the old Expense row is deleted at the
    ''' end.
    ''' </summary>
    Private Sub fp_UpdateExpenseID()
        ' One string is reused for every statement. Each block starts by assigning "UPDATE ..." or
        ' "DELETE ...", which discards the text of the previous statement.
        Dim ls_SQLStatement As String = ""
        Try
            Dim lintLength As Integer
            Dim lintLocation As Integer
            Dim ls_NewValue As String
            Dim ls_Left As String
            Dim ls_Right As String

            ' Item mode covers the Expense row, its code and sub parts, and every table that
            ' refers to an expense by ExpID or an equivalent column. The Else branch handles only
            ' group IDs.
            If fb_IsGroup = False Then
                ' When merging, the old Expense row is deleted after its references move, so it is
                ' neither renamed nor split into code and sub here.
                If chkMerge.Checked = False Then
                    ' The code and sub are written before the ID, so an ID that another expense
                    ' holds is refused before them: renaming onto it would fail at the ID.
                    If ff_NewIDInUse("Expense", "ExpID") Then Exit Sub
                    ' InStr returns the 1-based position of the first colon, or 0 when there is
                    ' none. With no colon, neither split block below runs and only ExpID changes.
                    ' For example, "ABC:DEF" has length 7 and a colon at 4, while "ABC:" has both
                    ' values equal to 4.
                    ls_NewValue = txtNewID.Text.Trim
                    lintLength = ls_NewValue.Length
                    lintLocation = InStr(1, ls_NewValue, ":")
                    '------------------------------
                    'Case when New ID have : and something beyond the colon
                    'ie BBB:BBB or ABCDEFGHIJKLMNO:ABCDEFGHIJKLMNO 
                    If Not lintLocation = 0 And Not lintLocation = lintLength Then
                        ls_Left = Left(ls_NewValue, lintLocation - 1) & ""
                        ls_Right = Right(ls_NewValue, lintLength - lintLocation) & ""

                        ' Each side is limited to 15 characters. The limits are checked before
                        ' this method writes anything, so refusing here leaves every table as it
                        ' was.
                        If ls_Left.Length > 15 Then 'Detected
                            Alert.Show("Text to the left of the colon cannot be more than 15 characters", "", False, "", Page.Title)
                            txtNewID.Focus()
                            Exit Sub
                        End If
                        If ls_Right.Length > 15 Then 'Detected
                            Alert.Show("Text to the right of the colon cannot be more than 15 characters", "", False, "", Page.Title)
                            txtNewID.Focus()
                            Exit Sub
                        End If

                        ls_SQLStatement = "UPDATE Expense "
                        ' Single quotes in the new parts are doubled so they stay inside the
                        ' quoted SQL literal, e.g. O'NEIL is written as O''NEIL.
                        ls_SQLStatement = ls_SQLStatement & "SET ExpCode = '" & Replace(ls_Left, "'", "''") & "', "
                        ls_SQLStatement = ls_SQLStatement & "ExpSub = '" & Replace(ls_Right, "'", "''") & "',"
                        ' The JET provider takes date literals between # signs, and other
                        ' providers get a quoted string. The value is the current time converted
                        ' to UTC and formatted by MakeUSDATE. Every statement below repeats this
                        ' choice.
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                        Else
                            ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                        End If
                        ' The row is still found by the old ID because ExpID is only renamed in
                        ' the next statement.
                        ls_SQLStatement = ls_SQLStatement & " WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)
                    End If
                    '------------------------------
                    'Case when New ID have : and nothing beyond the colon
                    If Not lintLocation = 0 And lintLocation = lintLength Then
                        ls_Left = Left(ls_NewValue, lintLocation - 1)
                        ls_Right = Right(ls_NewValue, lintLength - lintLocation)

                        ' Only the left part can exceed a limit here, since nothing follows the
                        ' colon.
                        If Len(ls_Left) > 15 Then 'Detected
                            Alert.Show("Text to the left of the colon cannot be more than 15 letter", "", False, "", Page.Title)
                            txtNewID.Focus()
                            Exit Sub
                        End If

                        ls_SQLStatement = "UPDATE Expense "
                        ls_SQLStatement = ls_SQLStatement & "SET ExpCode = '" & Replace(ls_Left, "'", "''") & "', "
                        ls_SQLStatement = ls_SQLStatement & "ExpSub = Null,"
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                        Else
                            ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                        End If
                        ls_SQLStatement = ls_SQLStatement & " WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)
                    End If
                    '------------------------------
                    'DONE WITH EXPENSE ID
                    ls_SQLStatement = "UPDATE Expense "
                    ' The whole trimmed input, colon included, becomes the ExpID. So "ABC:DEF" is
                    ' stored whole here, while its parts went to ExpCode and ExpSub above.
                    ls_SQLStatement = ls_SQLStatement & "SET ExpID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                    Else
                        ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    End If
                    ls_SQLStatement = ls_SQLStatement & " WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                    ' If the rename is reported as failed, the method returns before any dependent
                    ' table is touched. Those tables then keep pointing at the old ID, whose row
                    ' still exists.
                    If ff_RenameFails(ls_SQLStatement) Then Exit Sub

                    ' Set only after the rename passed the check; the merge path sets it again
                    ' before its delete.
                    sBQTableName = "Expense"
                End If
                'DONE WITH EXPENSE - BQTable
                'NOW EXPENSE GROUP DETAIL

                ls_SQLStatement = "UPDATE ExpenseGroupDetail "
                ' From here on, item mode runs for both rename and merge. Every row that refers to
                ' the old expense ID is re-pointed to the new one, and each table is matched on
                ' its own column name.
                ls_SQLStatement = ls_SQLStatement & "SET ExpID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ls_SQLStatement = ls_SQLStatement & " WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)

                ' BudgetExpense, FeeScheduleDetailExp and ExpenseLog carry the ID in ExpID and
                ' take the same update with no extra filter.
                ls_SQLStatement = "UPDATE BudgetExpense "
                ls_SQLStatement = ls_SQLStatement & "SET ExpID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ls_SQLStatement = ls_SQLStatement & " WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)

                ls_SQLStatement = "UPDATE FeeScheduleDetailExp "
                ls_SQLStatement = ls_SQLStatement & "SET ExpID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ls_SQLStatement = ls_SQLStatement & " WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)

                ls_SQLStatement = "UPDATE ExpenseLog "
                ls_SQLStatement = ls_SQLStatement & "SET ExpID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ls_SQLStatement = ls_SQLStatement & " WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)

                ls_SQLStatement = "UPDATE ProjectControl "
                ' ProjectControl keeps the ID in ControlID. Only rows with ControlType 3 are
                ' moved, so a row of another type holding the same text keeps it.
                ls_SQLStatement = ls_SQLStatement & "SET ControlID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ls_SQLStatement = ls_SQLStatement & " WHERE (ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') AND " _
                                                    & "(ControlType = 3);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)

                'DELETE THE FIRST OCCURANCE OF DOUBLE PROJECT x EXPENSE IN THE PROJECT CONTROL TABLE
                '----------------------------------------------------------------------
                ls_SQLStatement = "DELETE FROM ProjectControl WHERE ProjectControlID IN (SELECT "

                ' After a rename or merge, one project can hold two ControlType 3 rows with the
                ' same ControlID. This delete groups ControlType 3 rows by ProjectID and ControlID
                ' and removes the row with the largest ProjectControlID from each group that has
                ' more than one. It scans the whole table, not only the renamed ID, and removes
                ' one row per group each time it runs.
                If Session("gs_DataProvider").Trim.ToUpper = "SQL" Then
                    ' Under the SQL provider the ID is cast to VARCHAR(100) before MAX, so IDs are
                    ' compared as text; of 9 and 10, the 9 counts as larger.
                    ls_SQLStatement &= " MAX(CAST(ProjectControlID AS VARCHAR(100))) "
                Else
                    ls_SQLStatement &= " MAX(ProjectControlID) "
                End If
                ls_SQLStatement &= " FROM ProjectControl WHERE ControlType = 3 AND " _
                                & "ControlID IS NOT NULL " _
                                & "GROUP BY ProjectID, ControlID HAVING COUNT(ControlID) > 1);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)


                ls_SQLStatement = "UPDATE EmployeeProjectData "
                ' EmployeeProjectData stores the expense in its generic ID column. Only rows with
                ' IsExpense = -1, the value VB uses for True, are moved.
                ls_SQLStatement = ls_SQLStatement & "SET ID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ls_SQLStatement = ls_SQLStatement & " WHERE (ID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') AND (IsExpense = -1);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)

                ls_SQLStatement = "UPDATE EmployeeControl "
                ' EmployeeControl is updated like ProjectControl, limited to ControlType 3.
                ls_SQLStatement = ls_SQLStatement & "SET ControlID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ls_SQLStatement = ls_SQLStatement & " WHERE ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                ls_SQLStatement = ls_SQLStatement & "AND (ControlType = 3);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)


                'DELETE THE FIRST OCCURANCE OF DOUBLE EMPLOYEE x EXPENSE IN THE EMPLOYEE CONTROL TABLE
                '----------------------------------------------------------------------
                ls_SQLStatement = "DELETE FROM EmployeeControl WHERE EmployeeControlID IN (SELECT "

                ' Same duplicate cleanup as for ProjectControl, grouped by EmployeeID and
                ' ControlID, with the same text cast under the SQL provider.
                If Session("gs_DataProvider").Trim.ToUpper = "SQL" Then
                    ls_SQLStatement &= " MAX(CAST(EmployeeControlID AS VARCHAR(100))) "
                Else
                    ls_SQLStatement &= " MAX(EmployeeControlID) "
                End If
                ls_SQLStatement &= " FROM EmployeeControl WHERE ControlType = 3 AND " _
                    & "ControlID IS NOT NULL " _
                    & "GROUP BY EmployeeID, ControlID HAVING COUNT(ControlID) > 1);"

                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)

                ls_SQLStatement = "UPDATE PurchaseOrderDetail "
                ' Purchase order lines hold the expense in ItemID. Only rows with ItemType 0 are
                ' moved.
                ls_SQLStatement = ls_SQLStatement & "SET ItemID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ls_SQLStatement = ls_SQLStatement & " WHERE ItemID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                ls_SQLStatement = ls_SQLStatement & "AND (ItemType = 0);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)

                ls_SQLStatement = "UPDATE ManInvDetail "
                ' Manual invoice lines hold it in ManInvItemID. Only rows with ManInvItemType 0
                ' are moved.
                ls_SQLStatement = ls_SQLStatement & "SET ManInvItemID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ls_SQLStatement = ls_SQLStatement & " WHERE ManInvItemID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                ls_SQLStatement = ls_SQLStatement & "AND (ManInvItemType = 0);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)
            Else
                ' Group mode renames XGID in ExpenseGroup first. If that fails, the method returns
                ' before the group's detail, fee schedule, budget, employee data and default group
                ' references move.
                ls_SQLStatement = "UPDATE ExpenseGroup "
                ls_SQLStatement = ls_SQLStatement & "SET XGID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ls_SQLStatement = ls_SQLStatement & " WHERE XGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If ff_RenameFails(ls_SQLStatement) Then Exit Sub

                ls_SQLStatement = "UPDATE ExpenseGroupDetail "
                ls_SQLStatement = ls_SQLStatement & "SET XGID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ls_SQLStatement = ls_SQLStatement & " WHERE XGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)

                ls_SQLStatement = "UPDATE FeeScheduleDetailExp "
                ls_SQLStatement = ls_SQLStatement & "SET XGID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ls_SQLStatement = ls_SQLStatement & " WHERE XGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)

                ls_SQLStatement = "UPDATE BudgetExpense "
                ls_SQLStatement = ls_SQLStatement & "SET XGID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ls_SQLStatement = ls_SQLStatement & " WHERE XGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)

                ls_SQLStatement = "UPDATE EmployeeProjectData "
                ' Only rows flagged with both IsExpense and IsItemGroup equal to -1 hold a group
                ' ID in this column.
                ls_SQLStatement = ls_SQLStatement & "SET ID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ls_SQLStatement = ls_SQLStatement & " WHERE IsExpense = -1 AND IsItemGroup = -1 AND ID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)

                ls_SQLStatement = "UPDATE Expense "
                ' Expenses whose DefaultGroupID is the old group ID are re-pointed to the new one.
                ls_SQLStatement = ls_SQLStatement & "SET DefaultGroupID = '" & Replace(Trim(txtNewID.Text), "'", "''") & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SQLStatement = ls_SQLStatement & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                ls_SQLStatement = ls_SQLStatement & " WHERE DefaultGroupID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)

            End If

            ' Runs after either branch, once the references have moved. It deletes from Expense by
            ' ExpID equal to the old text, and it does so in group mode too.
            If chkMerge.Checked = True Then
                ls_SQLStatement = "DELETE FROM Expense "
                ls_SQLStatement = ls_SQLStatement & " WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

                sBQTableName = "Expense"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQLStatement)

            End If
            'Done with Everything else.
            'Update Parameters in Query Table now as well....
            fs_UpdateQueryTable("ExpID", Trim(txtOldID.Text), Trim(txtNewID.Text))

            ' The success text uses the EC_CustomLabel session value, with " Group" appended in
            ' group mode.
            If Not fb_IsGroup Then
                f_MsgTable = Session("EC_CustomLabel")
            Else
                f_MsgTable = Session("EC_CustomLabel") & " Group"
            End If

            ' Reached only when no earlier Exit Sub was taken.
            Alert.Show(f_MsgTable & " ID has been changed successfully.", "", False, "", Page.Title)
        Catch ex As Exception
            ' Any exception goes to gp_ExceptionHandler. Statements already sent stay applied,
            ' since each ran through its own gf_ExecuteQuery call and nothing here undoes them.
            gp_ExceptionHandler(ex, False, "")
        Finally

        End Try
    End Sub

End Class
