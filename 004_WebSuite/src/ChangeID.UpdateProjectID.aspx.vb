Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb
Imports System.Web.Mail
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Data.SqlClient

Partial Class ChangeID
    Inherits System.Web.UI.Page

    'NAME:  fp_UpdateProjectID

    Private Sub fp_UpdateProjectID()

        ' fp_UpdateProjectID renames a project ID, or a project group ID when fb_IsGroup is True,
        ' sending one UPDATE per referring table over the cnGlobal connection. The owning row is
        ' renamed first, and Exit Try stops the work if that rename is refused. Here i holds the
        ' length of the trimmed new ID and n the 1-based position of its first colon, or 0 when
        ' there is none.
        Dim i As Integer
        Dim n As Integer
        Dim sLeft As String
        Dim sRight As String

        ' One string is reused; each block assigns a fresh statement before running it.
        Dim s_sql As String = ""

        Try

            '----------- PROJECT -----------

            If Not fb_IsGroup Then
                ' When merging, the old Project row is deleted after its references move, so it is
                ' neither renamed nor split into code and phase.
                If Not chkMerge.Checked Then
                    ' The code and phase are written before the ID, so an ID that another project
                    ' holds is refused before them: renaming onto it would fail at the ID.
                    If ff_NewIDInUse("Project", "ProjectID") Then Exit Try
                    ' Trimmed so that the length and colon position match the text being stored.
                    ' For example, "  P1:A " becomes "P1:A", with i = 4 and n = 3.
                    Dim sNewID As String = txtNewID.Text.Trim()

                    i = sNewID.Length
                    n = InStr(1, sNewID, ":")

                    'Update the project ID

                    If n <> 0 And n <> i Then

                        ' Colon followed by text: "P1:A" gives sLeft "P1" (n-1 characters) and
                        ' sRight "A" (i-n characters). Only the first colon splits, so "P1:A:B"
                        ' gives "P1" and "A:B".
                        sLeft = Left(sNewID, n - 1) & ""
                        sRight = Right(sNewID, i - n) & ""

                        ' Each side may hold up to 54 characters. The checks run before this
                        ' method writes anything, so refusing leaves the database as it was.
                        If sLeft.Length > 54 Then
                            Alert.Show("Text to the left of the colon cannot be more than 54 characters", "", False, "", Me.Page.Title)
                            txtNewID.Focus()
                            ' Exit Try jumps past End Try. Since nothing follows it, the method
                            ' ends with only the length alert shown and no success message.
                            Exit Try
                        End If

                        If sRight.Length > 54 Then
                            Alert.Show("Text to the right of the colon cannot be more than 54 characters", "", False, "", Me.Page.Title)
                            txtNewID.Focus()
                            Exit Try
                        End If


                        s_sql = "UPDATE Project "
                        ' New text goes through gf_CleanString before being placed between the
                        ' quotes of the SQL literal.
                        s_sql = s_sql & "SET ProjectCode = '" & gf_CleanString(sLeft) & "', "
                        s_sql = s_sql & "ProjectPhase = '" & gf_CleanString(sRight) & "',"
                        ' JET takes # delimited dates, and other providers take a quoted string.
                        ' The value is the current UTC time formatted by MakeUSDATE, and every
                        ' block below repeats this.
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                        Else
                            s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                        End If


                        ' Still matched on the old ID because ProjectID changes only in the next
                        ' statement.
                        s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                        mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)

                    End If

                    '---------------------------------------------------------------------------------
                    'Only a Branch:

                    If n <> 0 And n = i Then

                        ' A trailing colon, as in "P1:", gives ProjectCode "P1" and sets
                        ' ProjectPhase to Null. The empty right part is not checked.
                        sLeft = Left(sNewID, n - 1)
                        sRight = Right(sNewID, i - n)

                        If Len(sLeft) > 54 Then
                            Alert.Show("Text to the left of the colon cannot be more than 54 letter", "", False, "", Me.Page.Title)
                            txtNewID.Focus()
                            Exit Try
                        End If

                        s_sql = "UPDATE Project "
                        s_sql = s_sql & "SET ProjectCode = '" & gf_CleanString(sLeft) & "', "
                        s_sql = s_sql & "ProjectPhase = Null ,"
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                        Else
                            s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                        End If

                        s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                        mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)

                    End If

                    '--------------------------------------------------------------------------------
                    'Update Project Table

                    s_sql = "UPDATE Project "
                    ' The full trimmed input, colon included, becomes ProjectID, so "P1:A" is
                    ' stored whole.
                    s_sql = s_sql & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                    Else
                        s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                    End If

                    s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                    ' If the rename is refused, Exit Try ends the method before any dependent
                    ' table changes, so they keep the old ID, whose row still exists.
                    If ff_RenameFails(s_sql) Then Exit Try

                End If

                '--------------------------------------------------------------------------------
                'Update ParentProjectID in the project table

                sBQTableName = "Project"

                s_sql = "UPDATE Project "
                ' Runs in both rename and merge. Child projects whose ParentProjectID is the old
                ' ID are re-pointed to the new one.
                s_sql = s_sql & "SET ParentProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE ParentProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)


                '--------------------------------------------------------------------------------
                'Project record got changed
                s_sql = "UPDATE billingscheduledetail "
                ' From here to QBProjectAccounts, each table keeps the project in a ProjectID
                ' column and receives the same unfiltered update keyed on the old ID.
                s_sql = s_sql & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)

                '--------------------------------------------------------------------------------
                'Project record got changed
                s_sql = "UPDATE expenselog "
                s_sql = s_sql & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)


                '--------------------------------------------------------------------------------
                'Project record got changed
                'Changed the project detail record
                s_sql = "UPDATE ProjectGroupDetail "
                s_sql = s_sql & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)

                '--------------------------------------------------------------------------------
                'Project record got changed
                'Changed the time entry record
                s_sql = "UPDATE TimeEntry "
                s_sql = s_sql & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)


                '--------------------------------------------------------------------------------
                'Project record got changed
                'Changed the transaction record
                s_sql = "UPDATE TransactionTable "
                s_sql = s_sql & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)

                '--------------------------------------------------------------------------------
                'Project record got changed
                'Changed the Project Control table
                s_sql = "UPDATE ProjectControl "
                ' ProjectControl is matched on ProjectID with no ControlType filter, so every
                ' control row of the project moves.
                s_sql = s_sql & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)


                '--------------------------------------------------------------------------------
                'Project record got changed
                'Changed the Project Journal table
                s_sql = "UPDATE ProjectJournal "
                s_sql = s_sql & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)


                '--------------------------------------------------------------------------------
                'Project record got changed
                'Changed the Employee Project Data table
                s_sql = "UPDATE EmployeeProjectData "
                s_sql = s_sql & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)

                '--------------------------------------------------------------------------------
                'Project record got changed
                'Changed the Employee Control table
                s_sql = "UPDATE EmployeeControl "
                ' EmployeeControl refers to projects through ControlID. Only rows with ControlType
                ' 1 are moved, so rows of other types with the same text are left alone.
                s_sql = s_sql & "SET ControlID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                s_sql = s_sql & "AND (ControlType = 1);"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)

                '--------------------------------------------------------------------------------
                'Project record got changed
                'Updated Purchase Order
                s_sql = "UPDATE PurchaseOrder "
                s_sql = s_sql & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)

                '--------------------------------------------------------------------------------
                'Project record got changed
                'Updated PurchaseDetail
                s_sql = "UPDATE PurchaseOrderDetail "
                s_sql = s_sql & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)

                '--------------------------------------------------------------------------------
                'Project record got changed
                'Updated RetainerHistory
                s_sql = "UPDATE RetainerHistory "
                ' RetainerHistory and TransactionArchive take the same ProjectID update as the
                ' live tables above.
                s_sql = s_sql & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)

                '--------------------------------------------------------------------------------
                'Project record got changed
                'Updated TransactionArchive
                s_sql = "UPDATE TransactionArchive "
                s_sql = s_sql & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)

                '--------------------------------------------------------------------------------
                'Project record got changed
                'Updated QBProjectAccounts
                s_sql = "UPDATE QBProjectAccounts "
                s_sql = s_sql & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)


                '----------------------------------------------------------------------------------

                'Self-Maintenance

                s_sql = "UPDATE LinkedFiles "
                ' The linked record value comes from gf_GetFileLinkedRecordIDFormat with the
                ' Project entry type and is inserted without surrounding quotes. Its output
                ' therefore has to be a complete SQL literal. The WHERE clause builds the old
                ' value the same way, so both sides match in format.
                s_sql = s_sql & "SET  LinkedRecordID=" & mdlGProc.gf_GetFileLinkedRecordIDFormat(mdlGProc.FileAttachmentEntryType.Project, txtNewID.Text.Trim()) & " ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE (LinkedRecordID =" & mdlGProc.gf_GetFileLinkedRecordIDFormat(mdlGProc.FileAttachmentEntryType.Project, txtOldID.Text) & ") "
                ' Only attachment rows with EntryType 3 are moved.
                s_sql = s_sql & "AND (EntryType = " & 3 & ");"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)

                s_sql = "UPDATE ToDoTable "
                s_sql = s_sql & "SET LinkedRecordID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE LinkedRecordID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                s_sql = s_sql & " AND EntryType = " & 3 & ";"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)

            Else

                '----------- GROUP ONLY -----------
                'Updated Project Group title
                s_sql = "UPDATE ProjectGroup "
                ' Group mode renames PGID in ProjectGroup first. If ff_RenameFails reports a
                ' failure, Exit Try ends the method before any project's DefaultGroupID is
                ' changed.
                s_sql = s_sql & "SET PGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE PGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If ff_RenameFails(s_sql) Then Exit Try

                '--------------------------------------------------------------------------------
                'Updated pGroup
                s_sql = "UPDATE Project "
                ' Projects whose default group was the old group ID are re-pointed to the new one.
                s_sql = s_sql & "SET DefaultGroupID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    s_sql = s_sql & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    s_sql = s_sql & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                End If

                s_sql = s_sql & " WHERE DefaultGroupID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)

            End If

            'Delete after checked the merge option
            If chkMerge.Checked = True Then
                ' Runs after either branch, once references have moved. It deletes from Project by
                ' ProjectID equal to the old text, and it does so in group mode too.
                s_sql = "DELETE FROM Project "
                s_sql = s_sql & " WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), s_sql)

            End If

            If Not fb_IsGroup Then
                ' Item mode passes "ProjectID" and group mode passes "ProjectGroup". The old ID
                ' goes through gf_CleanString, while the new one is only trimmed.
                Call fs_UpdateQueryTable("ProjectID", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))
            Else
                Call fs_UpdateQueryTable("ProjectGroup", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))
            End If
            If Not fb_IsGroup Then
                ' The success text uses the gs_Project_CusLabels_0 session value, with " Group"
                ' appended in group mode.
                f_MsgTable = Session("gs_Project_CusLabels_0")
            Else
                f_MsgTable = Session("gs_Project_CusLabels_0") & " Group"
            End If

            ' Shown only when no Exit Try was taken earlier.
            Alert.Show(f_MsgTable & " ID has been changed successfully.", "", False, "", Me.Page.Title)

        Catch ex As Exception
            ' Any exception goes to gp_ExceptionHandler. Statements already sent are not undone
            ' here, since each ran through its own gf_ExecuteQuery call.
            Call mdlGProc.gp_ExceptionHandler(ex, False, "")
        Finally
        End Try

    End Sub


End Class
