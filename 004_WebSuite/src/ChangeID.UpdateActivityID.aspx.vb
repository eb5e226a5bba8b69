Imports System.Data.OleDb
Imports System.Resources
Imports System.Web

Imports BQTimeLock2015
Imports PelnoLin
Imports PelnoLin.Enumerations

Partial Public Class ChangeID
    Inherits System.Web.UI.Page

#Region " Update ActivityID and related tables."

    ''' <summary>
    ''' Changes the key of one activity, or of one activity group when fb_IsGroup is set, from
    ''' txtOldID to txtNewID and repoints every listed table that stores that key. With chkMerge
    ''' checked the target record is taken to exist already, so the primary row is not renamed; the
    ''' references are moved and the old row is deleted instead. Each statement runs on its own
    ''' through gf_ExecuteQuery on Session("cnGlobal"), so a failure part way leaves the earlier
    ''' statements applied.
    ''' </summary>
    Private Sub fp_UpdateActivityID()
        Dim l_SQLString As String = ""
        Dim l_intLength As Integer
        Dim l_intPos As Integer
        Dim l_Code As String
        Dim l_Sub As String
        Dim l_NewID As String

        Try
            ' Activity path; the Else branch handles ActivityGroup keys and the tables that hold
            ' AGID.
            If Not fb_IsGroup Then
                ' Only a plain rename touches the Activity row itself; in merge mode the target
                ' activity already has its own row, and the old one is removed further down once
                ' nothing points at it.
                If Not chkMerge.Checked Then
                    ' The code and sub are written before the ID, so an ID that another activity
                    ' holds is refused before them: renaming onto it would fail at the ID.
                    If ff_NewIDInUse("Activity", "ActivityID") Then Exit Sub
                    l_NewID = txtNewID.Text.Trim
                    l_intLength = l_NewID.Length
                    ' The new ID is split at its first colon into ActivityCode and ActivitySub;
                    ' InStr is 1-based and gives 0 when there is no colon. "ABC:01" (length 6,
                    ' colon at 4) gives code "ABC" and sub "01"; "ABC:" (colon at 4, equal to the
                    ' length) goes to the second block; "ABC" with no colon skips both blocks, so
                    ' code and sub stay as stored and only the ID is renamed.
                    l_intPos = InStr(1, l_NewID, ":")
                    ' Covers a colon anywhere but the last character, including the first: ":01"
                    ' gives an empty code and sub "01". With several colons the sub keeps the
                    ' rest, so "A:B:C" gives code "A" and sub "B:C".
                    If l_intPos <> 0 And l_intPos <> l_intLength Then
                        l_Code = Left(l_NewID, l_intPos - 1) & ""
                        l_Sub = Right(l_NewID, l_intLength - l_intPos) & ""
                        '   Make sure the THOERETICAL limits of the ID are not hit.  If the
                        '   data gets by and is wrong, that is handled elsewhere.
                        If l_Code.Length > 15 Then
                            Alert.Show("Text to the left of the colon cannot be more than 15 characters", "",
                                       False, "", Me.Page.Title)
                            txtNewID.Focus()
                            Exit Sub
                        End If
                        ' The sub limit is checked only in this block; in the trailing-colon block
                        ' below the sub is always empty.
                        If l_Sub.Length > 15 Then
                            Alert.Show("Text to the right of the colon cannot be more than 15 characters", "",
                                       False, "", Me.Page.Title)
                            txtNewID.Focus()
                            Exit Sub
                        End If
                        l_SQLString = "UPDATE Activity "
                        l_SQLString = l_SQLString & "SET ActivityCode = '" & gf_CleanString(l_Code) & "', "
                        l_SQLString = l_SQLString & "ActivitySub = '" & gf_CleanString(l_Sub) & "',"

                        ' LastUpdated gets the server's current time converted to UTC; Jet takes
                        ' date literals between # signs, other providers get the value as quoted
                        ' text. Every UPDATE in this method builds LastUpdated the same way.
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                        Else
                            l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                        End If

                        ' The row is still found by the old ID because the ID itself is only
                        ' changed by the statement built after these blocks; reversing that order
                        ' would make this WHERE match nothing.
                        l_SQLString = l_SQLString & " WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)
                    End If
                    ' Trailing colon, e.g. "ABC:": the sub is written as Null rather than an empty
                    ' string, so only the code length needs checking.
                    If l_intPos <> 0 And l_intPos = l_intLength Then
                        l_Code = Left(l_NewID, l_intPos - 1)
                        l_Sub = Right(l_NewID, l_intLength - l_intPos)
                        If Len(l_Code) > 15 Then
                            Alert.Show("Text to the left of the colon cannot be more than 15 letters", "",
                                       False, "", Me.Page.Title)
                            txtNewID.Focus()
                            Exit Sub
                        End If
                        l_SQLString = "UPDATE Activity "
                        l_SQLString = l_SQLString & "SET ActivityCode = '" & gf_CleanString(l_Code) & "', "
                        l_SQLString = l_SQLString & "ActivitySub = Null,"

                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                        Else
                            l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                        End If

                        l_SQLString = l_SQLString & " WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)
                    End If
                    ' The primary row is renamed last among the Activity updates. ff_RenameFails
                    ' runs the statement, and when it returns True the method exits before any
                    ' dependent table below is changed.
                    l_SQLString = "UPDATE Activity "
                    l_SQLString = l_SQLString & "SET ActivityID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"

                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                    Else
                        l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    End If

                    l_SQLString = l_SQLString & " WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                    If ff_RenameFails(l_SQLString) Then Exit Sub
                    ' Set only after the rename went through; the merge branch further down sets
                    ' the same value.
                    sBQTableName = "Activity"

                End If

                ' From here the dependent tables are repointed in rename and merge mode alike:
                ' every row holding the old ID gets the new one, which in a merge folds the old
                ' activity's links into the existing target.
                l_SQLString = "UPDATE ActivityGroupDetail "
                l_SQLString = l_SQLString & "SET ActivityID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If

                l_SQLString = l_SQLString & " WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)

                l_SQLString = "UPDATE BudgetActivity "
                l_SQLString = l_SQLString & "SET ActivityID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If

                l_SQLString = l_SQLString & " WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)

                l_SQLString = "UPDATE FeeScheduleDetail "
                l_SQLString = l_SQLString & "SET ActivityID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If

                l_SQLString = l_SQLString & " WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)

                l_SQLString = "UPDATE TimeEntry "
                l_SQLString = l_SQLString & "SET ActivityID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If

                l_SQLString = l_SQLString & " WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)

                ' Only ProjectControl rows with ControlType = 2 are repointed; rows of other
                ' ControlType values keep their ControlID even when it equals the old ID text.
                l_SQLString = "UPDATE ProjectControl "
                l_SQLString = l_SQLString & "SET ControlID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If

                l_SQLString = l_SQLString & " WHERE (ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') AND (ControlType = 2);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)
                '   Delete duplicates to avoid duplicate error
                l_SQLString = "DELETE FROM ProjectControl WHERE ProjectControlID IN (SELECT "
                ' After a merge one project may hold the same ControlID twice. For each
                ' (ProjectID, ControlID) pair seen more than once, the subquery takes the largest
                ' ProjectControlID and that row is deleted; under the SQL provider the key is cast
                ' to VARCHAR(100) first, so "largest" is by text order. One row per pair goes each
                ' time this runs, and the grouping spans all ControlType 2 rows, not only those
                ' with the new ID.
                If Session("gs_DataProvider").Trim.ToUpper = "SQL" Then
                    l_SQLString &= " MAX(CAST(ProjectControlID AS VARCHAR(100))) "
                Else
                    l_SQLString &= " MAX(ProjectControlID) "
                End If
                l_SQLString &= " FROM ProjectControl WHERE ControlType = 2" _
                                & " AND ControlID IS NOT NULL GROUP BY ProjectID, ControlID HAVING COUNT(ControlID) > 1);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)

                ' Only non-expense rows are renamed here; a NULL IsExpense counts as non-expense.
                l_SQLString = "UPDATE EmployeeProjectData "
                l_SQLString = l_SQLString & "SET ID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                l_SQLString = l_SQLString & " WHERE (ID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') AND (IsExpense = 0 or IsExpense IS NULL);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)

                l_SQLString = "UPDATE EmployeeControl "
                l_SQLString = l_SQLString & "SET ControlID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If

                l_SQLString = l_SQLString & " WHERE ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                l_SQLString = l_SQLString & "AND (ControlType = 2);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)
                '   Delete duplicates to avoid duplicate error
                l_SQLString = "DELETE FROM EmployeeControl WHERE EmployeeControlID IN (SELECT "
                ' Same duplicate clean-up as for ProjectControl, grouped per EmployeeID instead of
                ' per project.
                If Session("gs_DataProvider").Trim.ToUpper = "SQL" Then
                    l_SQLString &= " MAX(CAST(EmployeeControlID AS VARCHAR(100))) "
                Else
                    l_SQLString &= " MAX(EmployeeControlID) "
                End If
                l_SQLString &= " FROM EmployeeControl WHERE ControlType = 2" _
                                & " AND ControlID IS NOT NULL GROUP BY EmployeeID, ControlID HAVING COUNT(ControlID) > 1);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)

                ' Purchase order lines move only when ItemType = 1, and manual invoice lines below
                ' only when ManInvItemType = 1; lines of other types share the ItemID and
                ' ManInvItemID columns and are left alone.
                l_SQLString = "UPDATE PurchaseOrderDetail "
                l_SQLString = l_SQLString & "SET ItemID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                l_SQLString = l_SQLString & " WHERE ItemID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                l_SQLString = l_SQLString & "AND (ItemType = 1);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)

                l_SQLString = "UPDATE ManInvDetail "
                l_SQLString = l_SQLString & "SET ManInvItemID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                l_SQLString = l_SQLString & " WHERE ManInvItemID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                l_SQLString = l_SQLString & "AND (ManInvItemType = 1);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)
            Else
                ' Group path: unless merging, the ActivityGroup row is renamed through
                ' ff_RenameFails, and a failure there stops the method before BudgetActivity,
                ' FeeScheduleDetail, ActivityGroupDetail, EmployeeProjectData and
                ' Activity.DefaultGroupID are touched.
                If Not chkMerge.Checked Then
                l_SQLString = "UPDATE ActivityGroup "
                l_SQLString = l_SQLString & "SET AGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If

                l_SQLString = l_SQLString & " WHERE AGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If ff_RenameFails(l_SQLString) Then Exit Sub
                End If

                l_SQLString = "UPDATE BudgetActivity "
                l_SQLString = l_SQLString & "SET AGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "',"

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If

                l_SQLString = l_SQLString & " WHERE AGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)

                l_SQLString = "UPDATE FeeScheduleDetail "
                l_SQLString = l_SQLString & "SET AGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "',"

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If

                l_SQLString = l_SQLString & " WHERE AGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)

                l_SQLString = "UPDATE ActivityGroupDetail "
                l_SQLString = l_SQLString & "SET AGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "',"

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If

                l_SQLString = l_SQLString & " WHERE AGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)

                ' Group entries are the rows with IsItemGroup = -1 and IsExpense = 0; unlike the
                ' activity path, a NULL IsExpense is not matched here.
                l_SQLString = "UPDATE EmployeeProjectData "
                l_SQLString = l_SQLString & "SET ID = '" & gf_CleanString(Trim(txtNewID.Text)) & "',"

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If

                l_SQLString = l_SQLString & " WHERE IsExpense = 0 AND IsItemGroup = -1 AND ID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)

                ' Activities whose default group was the old group get the new ID, so their
                ' default follows the rename or merge.
                l_SQLString = "UPDATE Activity "
                l_SQLString = l_SQLString & "SET DefaultGroupID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_SQLString = l_SQLString & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    l_SQLString = l_SQLString & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If

                l_SQLString = l_SQLString & " WHERE DefaultGroupID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)
            End If

            ' Runs only after every dependent table points at the new ID, so the row removed is
            ' the old record the merge has emptied of references. fb_IsGroup picks the table:
            ' ActivityGroup matched by AGID, or Activity matched by ActivityID.
            If chkMerge.Checked Then
                If fb_IsGroup Then
                    l_SQLString = "DELETE FROM ActivityGroup "
                    l_SQLString = l_SQLString & " WHERE AGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                Else
                l_SQLString = "DELETE FROM Activity "
                l_SQLString = l_SQLString & " WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                End If
                ' Set to "Activity" for both the group and the activity delete.
                sBQTableName = "Activity"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_SQLString)
            End If

            ' fs_UpdateQueryTable gets a key naming which kind of ID changed; the old ID is passed
            ' through gf_CleanString while the new ID is only trimmed.
            If Not fb_IsGroup Then
                fs_UpdateQueryTable("ActivityID", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))
            Else
                fs_UpdateQueryTable("ActivityGroup", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))
            End If

            If Not fb_IsGroup Then
                ' The message prefix is the session's custom label for activities, with " Group"
                ' added for groups, so a label of "Task" gives "Task Group ID has been changed
                ' successfully."
                f_MsgTable = Session("Activity_CustomLabel")
            Else
                f_MsgTable = Session("Activity_CustomLabel") & " Group"
            End If

            '   "" Activity ID has been changed successfully.
            Alert.Show(f_MsgTable & " ID has been changed successfully.", "",
                                 False, "", Me.Page.Title)
        Catch ex As Exception
            ' Any exception skips the success alert and goes to gp_ExceptionHandler; statements
            ' already executed are not undone here.
            gp_ExceptionHandler(ex, False, "")
        Finally
        End Try

    End Sub

#End Region

End Class
