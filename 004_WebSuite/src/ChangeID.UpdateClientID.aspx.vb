Option Explicit On
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Partial Public Class ChangeID
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Renames a client or client group ID across the database, taking the IDs from txtOldID and
    ''' txtNewID, and fb_IsGroup chooses between the two paths. The owning row (Client or
    ''' ClientGroup) is renamed first through ff_RenameFails, and the method returns before any
    ''' dependent table is touched if that reports failure. With chkMerge checked for a client, the
    ''' Client row is not renamed at all: the dependent rows are pointed at the new ID and the old
    ''' Client row is deleted at the end.
    ''' </summary>
    Private Sub fp_UpdateClientID()
        ' Every statement is assembled in lsSQL and overwritten by the next block, so each UPDATE
        ' must be sent before the string is rebuilt.
        Dim lsSQL As String = ""
		Try


			' An individual client has many dependent tables keyed on ClientID, while a group
			' rename only touches ClientGroup and the Client.DefaultGroupID column that points at
			' it.
			If Not fb_IsGroup Then
				' Under merge the Client row for the new ID keeps its own record untouched, and
				' the old Client row survives until the final DELETE.
				If Not chkMerge.Checked Then
					lsSQL = "UPDATE Client "
					lsSQL = lsSQL & "SET ClientID = '" & (gf_CleanString(txtNewID.Text.Trim())) & "',"
					' JET gets a #...# date literal and any other provider a quoted string; both
					' carry the current local time converted to UTC and formatted by MakeUSDATE.
					' The same switch is repeated in every statement of this method.
					If UCase(Session("gs_DataProvider")) = "JET" Then
						lsSQL = lsSQL & " LastUpdated = #" & _
						  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
					Else
						lsSQL = lsSQL & " LastUpdated = '" & _
						  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
					End If
					lsSQL = lsSQL & " WHERE ClientID = '" & (gf_CleanString(txtOldID.Text.Trim())) & "';"
					' ff_RenameFails runs the statement and decides success; on failure nothing
					' else has been written yet, because this is the first write on the rename
					' path.
					If ff_RenameFails(lsSQL) Then Exit Sub
					' sBQTableName is set only after the Client rename succeeds; under merge this
					' path does not set it.
					sBQTableName = "Client"
				End If
				' From here each table is repointed with the same SET ClientID, LastUpdated, WHERE
				' ClientID shape, one gf_ExecuteQuery per table; a table with no rows for the old
				' ID simply updates nothing.
				lsSQL = "UPDATE ClientContact "
				lsSQL = lsSQL & "SET ClientID = '" & (gf_CleanString(txtNewID.Text.Trim())) & "',"
				If UCase(Session("gs_DataProvider")) = "JET" Then
					lsSQL = lsSQL & " LastUpdated = #" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
				Else
					lsSQL = lsSQL & " LastUpdated = '" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
				End If
				lsSQL = lsSQL & " WHERE ClientID = '" & (gf_CleanString(txtOldID.Text.Trim())) & "';"
				' The outcome of gf_ExecuteQuery is not inspected here, so from this point a
				' failing statement surfaces only as an exception caught at the end of the method.
				gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

				lsSQL = "UPDATE ClientGroupDetail "
				lsSQL = lsSQL & "SET ClientID = '" & (gf_CleanString(txtNewID.Text.Trim())) & "',"
				If UCase(Session("gs_DataProvider")) = "JET" Then
					lsSQL = lsSQL & " LastUpdated = #" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
				Else
					lsSQL = lsSQL & " LastUpdated = '" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
				End If
				lsSQL = lsSQL & " WHERE ClientID = '" & (gf_CleanString(txtOldID.Text.Trim())) & "';"
				gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

				lsSQL = "UPDATE Payment "
				lsSQL = lsSQL & "SET ClientID = '" & (gf_CleanString(txtNewID.Text.Trim())) & "',"
				If UCase(Session("gs_DataProvider")) = "JET" Then
					lsSQL = lsSQL & " LastUpdated = #" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
				Else
					lsSQL = lsSQL & " LastUpdated = '" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
				End If
				lsSQL = lsSQL & " WHERE ClientID = '" & (gf_CleanString(txtOldID.Text.Trim())) & "';"
				gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

				lsSQL = "UPDATE TransactionTable "
				lsSQL = lsSQL & "SET ClientID = '" & (gf_CleanString(txtNewID.Text.Trim())) & "',"
				If UCase(Session("gs_DataProvider")) = "JET" Then
					lsSQL = lsSQL & " LastUpdated = #" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
				Else
					lsSQL = lsSQL & " LastUpdated = '" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
				End If
				lsSQL = lsSQL & " WHERE ClientID = '" & (gf_CleanString(txtOldID.Text.Trim())) & "';"
				gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

				lsSQL = "UPDATE Project "
				lsSQL = lsSQL & "SET ClientID = '" & (gf_CleanString(txtNewID.Text.Trim())) & "',"
				If UCase(Session("gs_DataProvider")) = "JET" Then
					lsSQL = lsSQL & " LastUpdated = #" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
				Else
					lsSQL = lsSQL & " LastUpdated = '" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
				End If
				lsSQL = lsSQL & " WHERE ClientID = '" & (gf_CleanString(txtOldID.Text.Trim())) & "';"
				gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

				lsSQL = "UPDATE PurchaseOrder "
				lsSQL = lsSQL & "SET ClientID = '" & (gf_CleanString(txtNewID.Text.Trim())) & "',"
				If UCase(Session("gs_DataProvider")) = "JET" Then
					lsSQL = lsSQL & " LastUpdated = #" & _
				  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
				Else
					lsSQL = lsSQL & " LastUpdated = '" & _
				  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
				End If
				lsSQL = lsSQL & " WHERE ClientID = '" & (gf_CleanString(txtOldID.Text.Trim())) & "';"

				gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

				lsSQL = "UPDATE PurchaseOrderDetail "
				lsSQL = lsSQL & "SET ClientID = '" & (gf_CleanString(txtNewID.Text.Trim())) & "',"
				If UCase(Session("gs_DataProvider")) = "JET" Then
					lsSQL = lsSQL & " LastUpdated = #" & _
				  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
				Else
					lsSQL = lsSQL & " LastUpdated = '" & _
				  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
				End If
				lsSQL = lsSQL & " WHERE ClientID = '" & (gf_CleanString(txtOldID.Text.Trim())) & "';"

				gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

				' update archives
				lsSQL = "UPDATE TransactionArchive "
				lsSQL = lsSQL & "SET ClientID = '" & (gf_CleanString(txtNewID.Text.Trim())) & "', "
				If UCase(Session("gs_DataProvider")) = "JET" Then
					lsSQL = lsSQL & " LastUpdated = #" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
				Else
					lsSQL = lsSQL & " LastUpdated = '" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
				End If
				lsSQL = lsSQL & " WHERE ClientID = '" & (gf_CleanString(txtOldID.Text.Trim())) & "';"
				gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

				lsSQL = "UPDATE RetainerHistory "
				lsSQL = lsSQL & "SET ClientID = '" & (gf_CleanString(txtNewID.Text.Trim())) & "', "
				If UCase(Session("gs_DataProvider")) = "JET" Then
					lsSQL = lsSQL & " LastUpdated = #" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
				Else
					lsSQL = lsSQL & " LastUpdated = '" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
				End If
				lsSQL = lsSQL & " WHERE ClientID = '" & (gf_CleanString(txtOldID.Text.Trim())) & "';"
				gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

				lsSQL = "UPDATE PaymentArchive "
				lsSQL = lsSQL & "SET ClientID = '" & (gf_CleanString(txtNewID.Text.Trim())) & "', "
				If UCase(Session("gs_DataProvider")) = "JET" Then
					lsSQL = lsSQL & " LastUpdated = #" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
				Else
					lsSQL = lsSQL & " LastUpdated = '" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
				End If
				lsSQL = lsSQL & " WHERE ClientID = '" & (gf_CleanString(txtOldID.Text.Trim())) & "';"
				gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)


				' LinkedFiles keeps the owner in LinkedRecordID in the form
				' gf_GetFileLinkedRecordIDFormat builds, and that result is spliced in without
				' added quotes, so both the new and the old value go through the formatter;
				' EntryType then limits the change to client attachments.
				lsSQL = "UPDATE LinkedFiles "
				lsSQL = lsSQL & "SET LinkedRecordID=" & gf_GetFileLinkedRecordIDFormat(FileAttachmentEntryType.Client, txtNewID.Text.Trim()) & " ,"
				If UCase(Session("gs_DataProvider")) = "JET" Then
					lsSQL = lsSQL & " LastUpdated = #" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
				Else
					lsSQL = lsSQL & " LastUpdated = '" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
				End If
				lsSQL = lsSQL & " WHERE (LinkedRecordID =" & gf_GetFileLinkedRecordIDFormat(FileAttachmentEntryType.Client, txtOldID.Text) & ") "
				lsSQL = lsSQL & "AND (EntryType = " & FileAttachmentEntryType.Client & ");"

				gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

				lsSQL = "UPDATE ToDoTable "
				lsSQL = lsSQL & "SET LinkedRecordID = '" & gf_CleanString(Trim(txtNewID.Text)) & "',"

				If UCase(Session("gs_DataProvider")) = "JET" Then
					lsSQL = lsSQL & " LastUpdated = #" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
				Else
					lsSQL = lsSQL & " LastUpdated = '" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
				End If
				lsSQL = lsSQL & " WHERE LinkedRecordID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
				lsSQL = lsSQL & " AND EntryType = " & enTables.Clients & ";"
				gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)
			Else
				' The group path sets sBQTableName before trying its rename, whereas the client
				' path sets it only after success.
				sBQTableName = "ClientGroup"
				lsSQL = "UPDATE ClientGroup "
				lsSQL = lsSQL & "SET CGID = '" & (gf_CleanString(txtNewID.Text.Trim())) & "',"

				If UCase(Session("gs_DataProvider")) = "JET" Then
					lsSQL = lsSQL & " LastUpdated = #" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
				Else
					lsSQL = lsSQL & " LastUpdated = '" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
				End If
				lsSQL = lsSQL & " WHERE CGID = '" & (gf_CleanString(txtOldID.Text.Trim())) & "';"

				' If the ClientGroup rename fails, the method returns and Client.DefaultGroupID
				' references stay on the old group ID.
				If ff_RenameFails(lsSQL) Then Exit Sub

				' Clients whose DefaultGroupID names the old group follow it to the new group ID.
				lsSQL = "UPDATE Client "
				lsSQL = lsSQL & "SET DefaultGroupID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' ,"

				If UCase(Session("gs_DataProvider")) = "JET" Then
					lsSQL = lsSQL & " LastUpdated = #" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
				Else
					lsSQL = lsSQL & " LastUpdated = '" & _
					  MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
				End If
				lsSQL = lsSQL & " WHERE DefaultGroupID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

				gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)
			End If
			' Merge removes the old Client row last, after its dependent rows have been moved to
			' the new ID, so those rows no longer refer to the deleted record.
			If chkMerge.Checked Then
				lsSQL = "DELETE FROM Client "
				lsSQL = lsSQL & " WHERE ClientID = '" & (gf_CleanString(txtOldID.Text.Trim())) & "';"

				gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)
			End If

			' fs_UpdateQueryTable receives the key column name (ClientID or CGID), the old ID as
			' passed through gf_CleanString, and the new ID only trimmed; it runs after every
			' table update above.
			If Not fb_IsGroup Then
				fs_UpdateQueryTable("ClientID", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))
			Else
				fs_UpdateQueryTable("CGID", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))
			End If

            ' The success label comes from Session("Client_CustomLabel") with " Group" appended on
            ' the group path, so a label of Customer yields "Customer Group ID has been changed
            ' successfully."
            If Not fb_IsGroup Then
                f_MsgTable = Session("Client_CustomLabel")
            Else
                f_MsgTable = Session("Client_CustomLabel") & " Group"
            End If
			Alert.Show(f_MsgTable & " ID has been changed successfully.", "alert", False, "", Me.Page.Title)
		Catch ex As Exception
			' Any exception from building or running a statement lands here and no success message
			' is shown; statements already sent before it are not undone by this method.
			gp_ExceptionHandler(ex, False, "")
		Finally
		End Try
    End Sub

End Class
