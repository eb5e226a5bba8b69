Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports Jayrock.Json
Imports System.Web.UI
Imports System.Web

Partial Public Class ChangeID
    Inherits System.Web.UI.Page

    'Declarations

    Private Sub fp_UpdateSFS()
        'Description:   Change Service Fee Schedule ID from text box txtOldID to new ID in text box txtNewID
        '               filling all needed records in data base tables: FeeSchedule, FeeScheduleDetail, Budget and Project
        'Parameters: 
        'Returns:       Nothing
        'Modification history:
        '
        '    Date       Reason		
        '	 4/28/2011	TFS00017841: UPDATES SHOULD WARN THEM AND REMIND THEM THAT NO USER ID'S ARE UPDATED HERE
        '					Added additional instruction in message	reporting that action has been completed.
        '----------------------------------------------------------------------------------------------------

        'Declaration
        Dim sSQL As String = "" 'SQL Statement

        ' The steps run in a fixed order: the FeeSchedule row is renamed first, and only if that
        ' works are FeeScheduleDetail, Budget, Project and the stored query filters moved to the
        ' new ID. An exception at any step skips the remaining steps and goes to
        ' gp_ExceptionHandler, while the statements that already ran stay as they are.
        Try
            ''Update FeeSchedule table
            sSQL = "UPDATE FeeSchedule "
            ' Both IDs are trimmed and passed through gf_CleanString before they go between single
            ' quotes, so an ID typed as " FS1 " is matched and stored as "FS1".
            sSQL = sSQL & "SET FSID= '" & gf_CleanString(Me.txtNewID.Text.Trim()) & "', "
            ' The provider name is compared in upper case, so "Jet" or "jet" in the session also
            ' takes the # branch.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' Jet SQL puts date literals between # signs. The value is the server's current
                ' local time converted to UTC.
                sSQL = sSQL & " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                ' Any other provider gets the date as a quoted string. Each statement reads Now
                ' again, so the tables can get timestamps that differ slightly.
                sSQL = sSQL & " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            sSQL = sSQL & " WHERE FSID = '" & gf_CleanString(Me.txtOldID.Text.Trim()) & "';"
            ' ff_RenameFails runs the statement. When it returns True the method leaves before
            ' sBQTableName is set or any other table is touched, and no success message is shown.
            If ff_RenameFails(sSQL) Then Exit Sub

            'assign bqTableName
            sBQTableName = "FeeSchedule"

            'Update FeeScheduleDetail table
            sSQL = "UPDATE FeeScheduleDetail "
            sSQL = sSQL & "SET FSID = '" & gf_CleanString(Me.txtNewID.Text.Trim()) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSQL = sSQL & " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                sSQL = sSQL & " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            sSQL = sSQL & " WHERE fsid = '" & gf_CleanString(Me.txtOldID.Text.Trim()) & "';"
            ' From here on the results of gf_ExecuteQuery are not checked. Each later update runs
            ' whether or not earlier ones changed any rows, including when they changed zero.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

            'Update Budget Table
            sSQL = "UPDATE Budget "
            sSQL = sSQL & "SET FSID = '" & gf_CleanString(Me.txtNewID.Text.Trim()) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSQL = sSQL & " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                sSQL = sSQL & " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            sSQL = sSQL & " WHERE FSID = '" & gf_CleanString(Me.txtOldID.Text.Trim()) & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

            'Update Project Table
            sSQL = "UPDATE Project "
            sSQL = sSQL & "SET FSID = '" & gf_CleanString(Me.txtNewID.Text.Trim()) & "', "
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSQL = sSQL & " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                sSQL = sSQL & " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            sSQL = sSQL & " WHERE FSID = '" & gf_CleanString(Me.txtOldID.Text.Trim()) & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

            'Update all query tables
            fs_UpdateQueryTable("FSID", gf_CleanString(Trim(Me.txtOldID.Text)), gf_CleanString(Trim(Me.txtNewID.Text)))

            ' Reached only when every statement and the query-filter update finished without an
            ' exception. fs_UpdateQueryTable rethrows its errors, so a failure there lands in the
            ' Catch below instead of here.
            Call Alert.Show("Service Fee Schedule ID has been changed successfully.", , , , Me.Page.Title)

        Catch ex As Exception
            ' Any exception from the steps above ends here, after the statements before the
            ' failing one have already run.
            Call gp_ExceptionHandler(ex)
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Follows the same sequence as fp_UpdateSFS, but for the expense fee schedule. FSExpID is
    ''' renamed in FeeScheduleExp first under the ff_RenameFails guard, then in
    ''' FeeScheduleDetailExp, Budget and Project, and last in the query filters. For those filters
    ''' ff_ReturnID uses the field name FSExpID itself as the label.
    ''' </summary>
    Private Sub fp_UpdateEFS()
        'Description:   Change Expense Fee Schedule ID from text box txtOldID to new ID in text box txtNewID
        '               filling all needed records in data base tables: FeeScheduleExp, FeeScheduleDetailExp, Budget and Project
        'Parameters: 
        'Returns:       Nothing
        'Modification history:
        '
        '    Date       Reason		
        '	4/28/2011	TFS00017841: UPDATES SHOULD WARN THEM AND REMIND THEM THAT NO USER ID'S ARE UPDATED HERE
        '					Added additional instruction in message	reporting that action has been completed.
        '----------------------------------------------------------------------------------------------------

        'Declaration
        Dim sSQL As String = "" 'SQL Statement

        Try
            'Update FeeScheduleExp table
            sSQL = "UPDATE FeeScheduleExp "
            sSQL = sSQL & "SET FSExpID= '" & gf_CleanString(Me.txtNewID.Text.Trim()) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSQL = sSQL & " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                sSQL = sSQL & " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            sSQL = sSQL & " WHERE FSExpID = '" & gf_CleanString(Me.txtOldID.Text.Trim()) & "';"
            ' If the rename of the FeeScheduleExp row fails, the method stops here. Detail, Budget
            ' and Project rows keep the old FSExpID, and sBQTableName is not changed.
            If ff_RenameFails(sSQL) Then Exit Sub

            'assign bqTableName
            sBQTableName = "FeeScheduleExp"

            'Update FeeScheduleDetailExp Table
            sSQL = "UPDATE FeeScheduleDetailExp "
            sSQL = sSQL & "SET FSExpID= '" & gf_CleanString(Me.txtNewID.Text.Trim()) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSQL = sSQL & " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                sSQL = sSQL & " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            sSQL = sSQL & " WHERE FSExpID = '" & gf_CleanString(Me.txtOldID.Text.Trim()) & "';"
            ' The detail rows are updated without a guard. Zero matching rows is not treated as an
            ' error.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

            'Update Budget Table
            sSQL = "UPDATE Budget "
            sSQL = sSQL & "SET FSExpID = '" & gf_CleanString(Me.txtNewID.Text.Trim()) & "', "
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSQL = sSQL & " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                sSQL = sSQL & " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            sSQL = sSQL & " WHERE FSExpID = '" & gf_CleanString(Me.txtOldID.Text.Trim()) & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

            'Update Project Table
            sSQL = "UPDATE Project "
            sSQL = sSQL & "SET FSExpID = '" & gf_CleanString(Me.txtNewID.Text.Trim()) & "', "
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSQL = sSQL & " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                sSQL = sSQL & " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            sSQL = sSQL & " WHERE FSExpID= '" & gf_CleanString(Me.txtOldID.Text.Trim()) & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

            'Update all query tables
            fs_UpdateQueryTable("FSExpID", gf_CleanString(Trim(Me.txtOldID.Text)), gf_CleanString(Trim(Me.txtNewID.Text)))

            ' Shown only after all five updates, the query filters included, completed without an
            ' exception.
            Call Alert.Show("Expense Fee Schedule ID has been changed successfully.", , , , Me.Page.Title)

        Catch ex As Exception
            Call gp_ExceptionHandler(ex)
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Renames a budget ID everywhere it is used. blnBudget picks which custom label the message
    ''' uses and whether Project rows are repointed. When chkMerge is checked, the old Budget row is
    ''' not renamed. Instead its BudgetActivity and BudgetExpense rows are moved to the new ID and
    ''' the old Budget row is deleted.
    ''' </summary>
    Private Sub fp_UpdateBudgetID(ByVal blnBudget As Boolean)
        Dim sSQL As String = "" 'SQL Statement

        Try
            ' The guarded rename of the Budget row itself happens only without merge. In merge
            ' mode ff_RenameFails is never called and sBQTableName is left unchanged.
            If Not chkMerge.Checked Then
                'Update Budget Table
                sSQL = "UPDATE Budget "
                sSQL = sSQL & "SET BudgetID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    sSQL = sSQL & " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    sSQL = sSQL & " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                sSQL = sSQL & " WHERE BudgetID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                ' Leaves before any child table is touched when the Budget row could not be
                ' renamed.
                If ff_RenameFails(sSQL) Then Exit Sub

                'assign bqTableName
                sBQTableName = "Budget"
            End If

            ' Project rows are repointed only when blnBudget is True. When it is False, Project is
            ' not touched in either mode.
            If blnBudget Then
                'Update Project Table
                sSQL = "UPDATE Project "
                sSQL = sSQL & "SET BudgetID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    sSQL = sSQL & " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    sSQL = sSQL & " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                sSQL = sSQL & " WHERE BudgetID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
            End If

            'Update BudgetActivity Table
            sSQL = "UPDATE BudgetActivity "
            ' BudgetActivity and BudgetExpense are updated in both modes. In merge mode this is
            ' what moves the old budget's lines under the new ID.
            sSQL = sSQL & "SET BudgetID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSQL = sSQL & " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                sSQL = sSQL & " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            sSQL = sSQL & " WHERE BudgetID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

            'Update BudgetExpense Table
            sSQL = "UPDATE BudgetExpense "
            sSQL = sSQL & "SET BudgetID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSQL = sSQL & " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                sSQL = sSQL & " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            sSQL = sSQL & " WHERE BudgetID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

            ' The delete comes after the child tables were moved to the new ID. The old budget's
            ' activity and expense rows therefore survive under the new ID and are not left
            ' pointing at a deleted budget.
            If chkMerge.Checked Then
                sSQL = "DELETE FROM Budget "
                ' Only rows with the old ID are removed. The Budget row that already carries the
                ' new ID stays.
                sSQL = sSQL & " WHERE BudgetID = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
            End If

            'Update All Tables
            fs_UpdateQueryTable("BudgetID", gf_CleanString(Trim(txtOldID.Text)), gf_CleanString(Trim(txtNewID.Text)))

            If blnBudget Then
                ' The label comes from the session. If Session("Budget_CustomLabel") holds
                ' "Budget", the message reads "Budget ID has been changed successfully."
                Call Alert.Show(Session("Budget_CustomLabel") & " ID has been changed successfully.", , , , Me.Page.Title)
            Else
                ' Used when blnBudget is False, so the message uses the estimate label instead.
                Call Alert.Show(Session("Estimate_CustomLabel") & " ID has been changed successfully.", , , , Me.Page.Title)
            End If

        Catch ex As Exception
            ' Errors from the updates, including those rethrown by fs_UpdateQueryTable, are
            ' handled here. No success message is shown in that case.
            Call gp_ExceptionHandler(ex)
        Finally
        End Try

    End Sub

End Class
