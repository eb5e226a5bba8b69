' Records workflow events, each identified by an integer action code, against a linked record in
' the WorkFlow table, using the OleDb connection kept in Session("cnGlobal"). gf_WriteToWorkFlow
' first fills in a missing recipient, then decides which workflow types the event applies to, then
' checks each type's latest history row against rules for the requested action, and finally
' inserts one row per type. lf_QuoteText doubles single quotes in every text value spliced into
' the SQL. The session value gs_DataProvider selects the GUID and date literal syntax, so both
' session entries must exist before a call.
Imports System.Web
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Module mdlGProc

	''' <summary>
	''' Returns True only when every workflow type in the final list passed its checks and had its
	''' row inserted. Returns False for an empty LinkedRecordID, at the first failed check, or on
	''' any exception. SentTo is ByVal, so the recipient lookups below never reach the caller. Each
	''' INSERT runs on its own, so if a later type fails, rows already inserted for earlier types
	''' stay written.
	''' </summary>
	Public Function gf_WriteToWorkFlow(ByVal LinkedRecordID As String, ByVal EntryType As Integer, _
	   ByVal WorkFlowAction As Integer, ByVal ActionBy As String, ByVal SentTo As String, ByRef Notes As String, _
	   ByVal WorkFlowType As String, Optional ByRef ps_EmailTo() As String = Nothing, Optional ByRef pGrid As DataGrid = Nothing, Optional ByVal psEmpID As String = "", Optional ByVal piIndex As Integer = -1) As Boolean

		Dim lsSQL As String
		Dim lsEventDate As String = ""
		Dim lsAtchRec As String

		Dim dtWF As DataTable
		Dim liInx As Integer, liInx2 As Integer
		' Holds the text result of each scalar query (counts, a maximum action code, a maximum
		' timestamp), not only dates.
		Dim lsDate As String
		' The workflow types the event will be written for; it is seeded with the caller's type
		' and may be replaced below.
		Dim lsWorkFlowTypes() As String = Nothing

		' An empty ID ends the call before any query runs.
		If LinkedRecordID = "" Then
			Return False
		End If

		Try
			'----- if event needs to be sent to the previous chain in the previous Entity, sent to field 	will be ""
			If (SentTo.Trim = "") Then
				' Takes the ActionBy of an action 1 row for this record and entry type across all
				' workflow types. The query has no ORDER BY, so when several rows match, it does
				' not fix which one is returned.
				lsSQL = "SELECT ActionBy FROM WorkFlow WHERE "
				lsSQL = lsSQL & " EntryType = " & EntryType
				lsSQL = lsSQL & " AND LinkedRecordID = '" & lf_QuoteText(LinkedRecordID) & "'"
				lsSQL = lsSQL & " AND WorkFlowAction = 1"
				lsSQL = lsSQL & " ;"

				lsSQL = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
				SentTo = lsSQL

				' Falls back on the entry type: 11 and 15 look up a vendor by GUID, and 9 looks up
				' the highest employee ID for the transaction. Any other entry type leaves SentTo
				' blank.
				If SentTo.Trim = "" Then
					If EntryType = 11 Then
						'get Vendor ID for the Bill
						lsSQL = "SELECT VendorID From VendorBill WHERE VendorBillID = "
						' JET receives a {guid {...}} literal and other providers a quoted braced
						' string. New Guid throws when LinkedRecordID is not a GUID, which ends in
						' the Catch and returns False.
						If UCase(CType(HttpContext.Current.Session, System.Web.SessionState.HttpSessionState)("gs_DataProvider")) = "JET" Then
							lsSQL &= " {guid {" & New System.Guid(LinkedRecordID).ToString & "}}"
						Else
							lsSQL &= " '{" & New System.Guid(LinkedRecordID).ToString & "}'"
						End If
						lsSQL &= ";"
						SentTo = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					ElseIf EntryType = 15 Then
						'get Vendor ID for the Purchase Order
						lsSQL = "SELECT VendorID From PurchaseOrder WHERE POID = "
						If UCase(CType(HttpContext.Current.Session, System.Web.SessionState.HttpSessionState)("gs_DataProvider")) = "JET" Then
							lsSQL &= " {guid {" & New System.Guid(LinkedRecordID).ToString & "}}"
						Else
							lsSQL &= " '{" & New System.Guid(LinkedRecordID).ToString & "}'"
						End If
						lsSQL &= ";"
						SentTo = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					ElseIf EntryType = 9 Then
						'Find last employee with this transaction number
						lsSQL = "SELECT MAX(EmployeeID) From TransactionTable WHERE TransactionInvNum = "
						' Here LinkedRecordID is compared as invoice-number text, not as a GUID.
						lsSQL &= "'" & lf_QuoteText(LinkedRecordID) & "'"
						lsSQL &= ";"
						SentTo = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					End If
				End If

			End If

			ReDim Preserve lsWorkFlowTypes(0)
			lsWorkFlowTypes(0) = WorkFlowType

			' Actions 1 and 3 always stay on the caller's type. For other codes, the query finds
			' the newest row per LinkedRecordID and WorkFlowType, then keeps types whose newest
			' action fits the filter: 4 needs 1 or 3, 5 needs 2, 0 needs 1, 2 needs anything but
			' 2, and any other code adds no filter.
			If WorkFlowAction <> 1 And WorkFlowAction <> 3 Then
				'----- fill - Dataset with Unique WorkFlowTypes - one row per type
				lsSQL = " SELECT DISTINCT Workflow.WorkFlowType FROM WorkFlow INNER JOIN"
				lsSQL = lsSQL & " (SELECT WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
				lsSQL = lsSQL & " FROM WorkFlow GROUP BY WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType) LastWFItems"
				lsSQL = lsSQL & " ON (WorkFlow.LinkedRecordID = LastWFItems.LinkedRecordID AND WorkFlow.WorkFlowType = LastWFItems.WorkFlowType AND WorkFlow.LastUpdated ="
				lsSQL = lsSQL & " LastWFItems.MaxofLastUpdated)"
				lsSQL = lsSQL & " WHERE (WorkFlow.EntryType = " & EntryType & ") "

				If WorkFlowAction = 4 Then
					lsSQL = lsSQL & " AND (WorkFlow.WorkFlowAction=1 OR WorkFlow.WorkFlowAction=3) "
				ElseIf WorkFlowAction = 5 Then
					lsSQL = lsSQL & " AND (WorkFlow.WorkFlowAction=2) "
				ElseIf WorkFlowAction = 0 Then
					lsSQL = lsSQL & " AND (WorkFlow.WorkFlowAction=1) "
				ElseIf WorkFlowAction = 2 Then
					lsSQL = lsSQL & " AND (WorkFlow.WorkFlowAction<>2) "
				End If

				lsSQL = lsSQL & " AND WorkFlow.LinkedRecordID = '" & lf_QuoteText(LinkedRecordID) & "'"
				lsSQL = lsSQL & ";"

				dtWF = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), lsSQL, True)

				'----- if Workflow type (Batch, Invoice, Trans AcctgDate,AcctgQty, AcctgAmount, Manual Update Approval Without Pay etc) is not on grid
				If dtWF.Rows.Count > 0 Then
					' The list is replaced only when the caller's type is missing from the
					' results. If the type is present, or no rows come back, the event stays on
					' the caller's type alone. Example: action 0 with type "A", where the newest
					' rows show "B" and "C" at action 1 and nothing for "A", writes one row for
					' "B" and one for "C".
					If dtWF.Select("WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'").Length = 0 Then
						' Resets the array to one slot, and the loop then grows it by one entry
						' per returned row.
						ReDim lsWorkFlowTypes(0)

						For liInx = 0 To dtWF.Rows.Count - 1
							ReDim Preserve lsWorkFlowTypes(liInx)
							lsWorkFlowTypes(liInx) = dtWF.Rows(liInx).Item("WorkFlowType").ToString
						Next
					End If
				End If
			End If

			' WorkFlowType is overwritten on each pass. A change made to WorkFlowAction in one
			' pass carries into later passes and is the code the INSERT writes.
			For liInx2 = 0 To lsWorkFlowTypes.Length - 1
				WorkFlowType = lsWorkFlowTypes(liInx2)

				'----- cannot reject if a Reject or Change Required exists
				If WorkFlowAction = 3 Then

					' Every newest-row count below has the same shape. The inner query finds the
					' newest LastUpdated per LinkedRecordID among rows of this type, the join
					' keeps the rows stamped with that time, and the outer WHERE narrows to this
					' entry type, record and type. A count other than "0" means the current state
					' holds the tested action.
					lsSQL = "SELECT Count(*) FROM WorkFlow "
					lsSQL &= " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
					lsSQL = lsSQL & " FROM WorkFlow WHERE WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL &= " GROUP BY WorkFlow.LinkedRecordID) AS WF "
					lsSQL &= " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
					lsSQL &= " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
					lsSQL &= " WHERE "
					lsSQL = lsSQL & " EntryType = " & EntryType
					lsSQL = lsSQL & " AND WorkFlow.LinkedRecordID = '" & lf_QuoteText(LinkedRecordID) & "'"
					lsSQL = lsSQL & " AND WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL = lsSQL & " AND WorkFlowAction = 3"
					lsSQL &= ";"

					lsDate = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					' Refuses when the newest row is already action 3.
					If lsDate <> "0" Then
						gf_WriteToWorkFlow = False
						Exit Function
					End If

					lsSQL = "SELECT Count(*) FROM WorkFlow "
					lsSQL &= " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
					lsSQL = lsSQL & " FROM WorkFlow WHERE WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL &= " GROUP BY WorkFlow.LinkedRecordID) AS WF "
					lsSQL &= " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
					lsSQL &= " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
					lsSQL &= " WHERE "
					lsSQL = lsSQL & " EntryType = " & EntryType
					lsSQL = lsSQL & " AND WorkFlow.LinkedRecordID = '" & lf_QuoteText(LinkedRecordID) & "'"
					lsSQL = lsSQL & " AND WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL = lsSQL & " AND WorkFlowAction = 1"
					lsSQL &= ";"

					lsDate = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					' With no pending action 1, the event is recorded as action 1 instead of 3.
					If lsDate = "0" Then
						WorkFlowAction = 1    ' for next WF Type
					Else
						lsSQL = "SELECT Count(*) FROM WorkFlow "
						lsSQL &= " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
						lsSQL = lsSQL & " FROM WorkFlow WHERE WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
						lsSQL &= " GROUP BY WorkFlow.LinkedRecordID) AS WF "
						lsSQL &= " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
						lsSQL &= " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
						lsSQL &= " WHERE "
						lsSQL = lsSQL & " EntryType = " & EntryType
						lsSQL = lsSQL & " AND WorkFlow.LinkedRecordID = '" & lf_QuoteText(LinkedRecordID) & "'"
						lsSQL = lsSQL & " AND WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
						' With an action 1 pending, this refuses when any newest row is another
						' action, or is an action 1 to this same SentTo. Example: newest row is
						' action 1 to "B" and SentTo is "A", so the count is 0 and action 3 is
						' written. With SentTo "B" the count is 1 and the call returns False.
						lsSQL = lsSQL & " AND ((WorkFlowAction <> 1 ) OR (WorkFlowAction = 1 AND SentTo = '" & lf_QuoteText(SentTo) & "' ))"
						lsSQL &= ";"

						lsDate = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
						If lsDate <> "0" Then
							gf_WriteToWorkFlow = False
							Exit Function
						End If
					End If

				ElseIf WorkFlowAction = 0 Then
					' For action 0, refuses when the newest row is already action 0.
					lsSQL = "SELECT Count(*) FROM WorkFlow "
					lsSQL &= " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
					lsSQL = lsSQL & " FROM WorkFlow WHERE WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL &= " GROUP BY WorkFlow.LinkedRecordID) AS WF "
					lsSQL &= " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
					lsSQL &= " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
					lsSQL &= " WHERE "
					lsSQL = lsSQL & " EntryType = " & EntryType
					lsSQL = lsSQL & " AND WorkFlow.LinkedRecordID = '" & lf_QuoteText(LinkedRecordID) & "'"
					lsSQL = lsSQL & " AND WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL = lsSQL & " AND WorkFlowAction = 0"
					lsSQL &= ";"

					lsDate = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					If lsDate <> "0" Then
						gf_WriteToWorkFlow = False
						Exit Function
					End If

					lsSQL = "SELECT Count(*) FROM WorkFlow "
					lsSQL &= " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
					lsSQL = lsSQL & " FROM WorkFlow WHERE WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL &= " GROUP BY WorkFlow.LinkedRecordID) AS WF "
					lsSQL &= " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
					lsSQL &= " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
					lsSQL &= " WHERE "
					lsSQL = lsSQL & " EntryType = " & EntryType
					lsSQL = lsSQL & " AND WorkFlow.LinkedRecordID = '" & lf_QuoteText(LinkedRecordID) & "'"
					lsSQL = lsSQL & " AND WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL = lsSQL & " AND WorkFlowAction = 1"
					lsSQL &= ";"

					lsDate = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					' Action 0 is written only on top of a pending action 1; in every other case
					' the call returns False.
					If lsDate <> "0" Then
						GoTo EndLoop
					End If
					gf_WriteToWorkFlow = False
					Exit Function

				ElseIf WorkFlowAction = 5 Then
					'----- cannot send for Quality Check if Quality Check already exists
					lsSQL = "SELECT Count(*) FROM WorkFlow "
					lsSQL &= " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
					lsSQL = lsSQL & " FROM WorkFlow WHERE WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL &= " GROUP BY WorkFlow.LinkedRecordID) AS WF "
					lsSQL &= " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
					lsSQL &= " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
					lsSQL &= " WHERE "
					lsSQL = lsSQL & " EntryType = " & EntryType
					lsSQL = lsSQL & " AND WorkFlow.LinkedRecordID = '" & lf_QuoteText(LinkedRecordID) & "'"
					lsSQL = lsSQL & " AND WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL = lsSQL & " AND WorkFlowAction = 5"
					lsSQL &= ";"

					lsDate = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					If lsDate = "0" Then
						GoTo EndLoop
					Else
						gf_WriteToWorkFlow = False
						Exit Function
					End If

				ElseIf WorkFlowAction = 1 Then
					' For action 1, refuses a repeat send to the same SentTo.
					lsSQL = "SELECT Count(*) FROM WorkFlow "
					lsSQL &= " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
					lsSQL = lsSQL & " FROM WorkFlow WHERE WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL &= " GROUP BY WorkFlow.LinkedRecordID) AS WF "
					lsSQL &= " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
					lsSQL &= " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
					lsSQL &= " WHERE "
					lsSQL = lsSQL & " EntryType = " & EntryType
					lsSQL = lsSQL & " AND WorkFlow.LinkedRecordID = '" & lf_QuoteText(LinkedRecordID) & "'"
					lsSQL = lsSQL & " AND WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL = lsSQL & " AND WorkFlowAction = 1"
					lsSQL = lsSQL & " AND SentTo = '" & lf_QuoteText(SentTo) & "'"
					lsSQL &= ";"

					lsDate = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					If lsDate <> "0" Then
						gf_WriteToWorkFlow = False
						Exit Function
					End If

					' Refuses when the newest row is action 2.
					lsSQL = "SELECT Count(*) FROM WorkFlow "
					lsSQL &= " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
					lsSQL = lsSQL & " FROM WorkFlow WHERE WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL &= " GROUP BY WorkFlow.LinkedRecordID) AS WF "
					lsSQL &= " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
					lsSQL &= " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
					lsSQL &= " WHERE "
					lsSQL = lsSQL & " EntryType = " & EntryType
					lsSQL = lsSQL & " AND WorkFlow.LinkedRecordID = '" & lf_QuoteText(LinkedRecordID) & "'"
					lsSQL = lsSQL & " AND WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL = lsSQL & " AND WorkFlowAction = 2"
					lsSQL &= ";"

					lsDate = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					If lsDate <> "0" Then
						gf_WriteToWorkFlow = False
						Exit Function
					End If

					' Takes the highest action code among the newest rows and reads it as text.
					lsSQL = "SELECT MAX(WorkFlowAction) AS WorkFlowAction FROM WorkFlow "
					lsSQL &= " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
					lsSQL = lsSQL & " FROM WorkFlow WHERE WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL &= " GROUP BY WorkFlow.LinkedRecordID) AS WF "
					lsSQL &= " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
					lsSQL &= " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
					lsSQL &= " WHERE "
					lsSQL = lsSQL & " EntryType = " & EntryType
					lsSQL = lsSQL & " AND WorkFlow.LinkedRecordID = '" & lf_QuoteText(LinkedRecordID) & "'"
					lsSQL = lsSQL & " AND WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL &= ";"

					lsDate = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					' "" means no history for this type, and 0 or 4 allow a plain action 1. "1"
					' can only be a pending send to another recipient, since same-recipient sends
					' were refused above, so the event becomes action 3. Example: newest row is
					' action 1 to "X" and the call sends to "Y", so the row is written as 3. Any
					' other value (3, 5 or higher) refuses.
					If lsDate = "" Or lsDate = "0" Or lsDate = "4" Then
						GoTo EndLoop
					ElseIf lsDate = "1" Then
						WorkFlowAction = 3
						GoTo EndLoop
					Else
						gf_WriteToWorkFlow = False
						Exit Function
					End If

				ElseIf WorkFlowAction = 2 Then
					' Counts the whole history for this type, not only the newest rows. If the
					' record never had action 1, 2 or 3, action 2 is written with no further
					' check.
					lsSQL = "SELECT Count(*) FROM WorkFlow "
					lsSQL &= " WHERE "
					lsSQL = lsSQL & " EntryType = " & EntryType
					lsSQL = lsSQL & " AND WorkFlow.LinkedRecordID = '" & lf_QuoteText(LinkedRecordID) & "'"
					lsSQL = lsSQL & " AND WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL = lsSQL & " AND (WorkFlowAction = 2"
					lsSQL = lsSQL & " OR WorkFlowAction = 1"
					lsSQL = lsSQL & " OR WorkFlowAction = 3)"
					lsSQL &= ";"

					'----- if event has already been sent, don't send it again
					lsDate = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					If lsDate <> "0" Then
						lsSQL = "SELECT Count(*) FROM WorkFlow "
						lsSQL &= " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
						lsSQL = lsSQL & " FROM WorkFlow WHERE WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
						lsSQL &= " GROUP BY WorkFlow.LinkedRecordID) AS WF "
						lsSQL &= " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
						lsSQL &= " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
						lsSQL &= " WHERE "
						lsSQL = lsSQL & " EntryType = " & EntryType
						lsSQL = lsSQL & " AND WorkFlow.LinkedRecordID = '" & lf_QuoteText(LinkedRecordID) & "'"
						lsSQL = lsSQL & " AND WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
						lsSQL = lsSQL & " AND WorkFlowAction = 2"
						lsSQL &= ";"

						' Given such history, refuses only when the newest row is already action
						' 2.
						lsDate = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
						If lsDate <> "0" Then
							gf_WriteToWorkFlow = False
							Exit Function
						End If
					End If

				ElseIf WorkFlowAction = 4 Then
					' Action 4 needs a newest row with action 1 or 3. The following checks for 4
					' or 2 can only match when several rows share the newest LastUpdated.
					lsSQL = "SELECT Count(*) FROM WorkFlow "
					lsSQL &= " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
					lsSQL = lsSQL & " FROM WorkFlow WHERE WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL &= " GROUP BY WorkFlow.LinkedRecordID) AS WF "
					lsSQL &= " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
					lsSQL &= " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
					lsSQL &= " WHERE "
					lsSQL = lsSQL & " EntryType = " & EntryType
					lsSQL = lsSQL & " AND WorkFlow.LinkedRecordID = '" & lf_QuoteText(LinkedRecordID) & "'"
					lsSQL = lsSQL & " AND WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL = lsSQL & " AND (WorkFlowAction = 1"
					lsSQL = lsSQL & " OR WorkFlowAction = 3)"
					lsSQL &= ";"

					lsDate = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					If lsDate = "0" Then
						gf_WriteToWorkFlow = False
						Exit Function
					End If

					lsSQL = "SELECT Count(*) FROM WorkFlow "
					lsSQL &= " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
					lsSQL = lsSQL & " FROM WorkFlow WHERE WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL &= " GROUP BY WorkFlow.LinkedRecordID) AS WF "
					lsSQL &= " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
					lsSQL &= " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
					lsSQL &= " WHERE "
					lsSQL = lsSQL & " EntryType = " & EntryType
					lsSQL = lsSQL & " AND WorkFlow.LinkedRecordID = '" & lf_QuoteText(LinkedRecordID) & "'"
					lsSQL = lsSQL & " AND WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL = lsSQL & " AND WorkFlowAction = 4"
					lsSQL &= ";"

					lsDate = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					If lsDate <> "0" Then
						gf_WriteToWorkFlow = False
						Exit Function
					End If

					lsSQL = "SELECT Count(*) FROM WorkFlow "
					lsSQL &= " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
					lsSQL = lsSQL & " FROM WorkFlow WHERE WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL &= " GROUP BY WorkFlow.LinkedRecordID) AS WF "
					lsSQL &= " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
					lsSQL &= " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
					lsSQL &= " WHERE "
					lsSQL = lsSQL & " EntryType = " & EntryType
					lsSQL = lsSQL & " AND WorkFlow.LinkedRecordID = '" & lf_QuoteText(LinkedRecordID) & "'"
					lsSQL = lsSQL & " AND WorkFlowType = '" & lf_QuoteText(WorkFlowType) & "'"
					lsSQL = lsSQL & " AND WorkFlowAction = 2"
					lsSQL &= ";"

					lsDate = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					If lsDate <> "0" Then
						gf_WriteToWorkFlow = False
						Exit Function
					End If
				End If

' Reached by GoTo from the 0, 5 and 1 branches, and by falling through from 3, 2, 4 and any other
' code.
EndLoop:

				' Each inserted row gets a fresh GUID as its WorkFlowId.
				lsAtchRec = System.Guid.NewGuid.ToString
				lsSQL = "INSERT INTO WorkFlow(WorkFlowId,EventDate,LinkedRecordID,EntryType,WorkFlowAction,ActionBy"
				lsSQL = lsSQL & ",SentTo,Notes,WorkFlowType,LastUpdated) VALUES("

				' Only JET gets the {guid {...}} literal, while every other provider gets quoted
				' braced text.
				If UCase(CType(HttpContext.Current.Session, System.Web.SessionState.HttpSessionState)("gs_DataProvider")) = "JET" Then
					lsSQL = lsSQL & " {guid {" & lsAtchRec & "}},"
				Else
					lsSQL = lsSQL & " '{" & lsAtchRec & "}',"
				End If
				' Only SQL quotes the event date. Every other provider, JET included, uses #
				' delimiters, so a provider that is neither JET nor SQL gets a quoted GUID with a
				' #date#.
				If UCase(CType(HttpContext.Current.Session, System.Web.SessionState.HttpSessionState)("gs_DataProvider")) = "SQL" Then
					lsSQL = lsSQL & "'" & MakeUSDATE(Now(), False) & "','"
				Else
					lsSQL = lsSQL & "#" & MakeUSDATE(Now(), False) & "#,'"
				End If

				lsSQL = lsSQL & lf_QuoteText(LinkedRecordID) & "',"
				lsSQL = lsSQL & EntryType.ToString & ","
				lsSQL = lsSQL & WorkFlowAction.ToString & ",'"
				lsSQL = lsSQL & lf_QuoteText(ActionBy) & "','"
				lsSQL = lsSQL & lf_QuoteText(SentTo) & "',"
				' An empty Notes value is stored as NULL rather than an empty string.
				lsSQL = lsSQL & If(Notes = "", "NULL", "'" & lf_QuoteText(Notes) & "'") & ",'"
				' Uses the list entry for this pass, which is the same value as WorkFlowType after
				' the assignment at the top of the loop.
				lsSQL = lsSQL & lf_QuoteText(lsWorkFlowTypes(liInx2)) & "',"

				If UCase(CType(HttpContext.Current.Session, System.Web.SessionState.HttpSessionState)("gs_DataProvider")) = "SQL" Then
					' LastUpdated starts from the current UTC time, held as text.
					lsEventDate = CStr(TimeZone.CurrentTimeZone.ToUniversalTime(Now())) ' to avoid getting postdated bills

					'----- if expensive datetime is not capturing milliseconds..is it worth it ?
					lsDate = "SELECT MAX(LastUpdated) FROM Workflow ;"
					' The maximum is taken over the whole table, not this record. When it is at or
					' past the candidate, the new stamp becomes that maximum plus one second, so
					' the new row is strictly the newest and the newest-row joins find it alone.
					' Example: maximum 14:03:07 and now 14:03:07 gives 14:03:08. A second type
					' written in the same second then sees 14:03:08 and gets 14:03:09.
					lsDate = gf_ExecuteQueryScalar(lsDate, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					If lsDate <> "" Then
						If CDate(lsDate) >= CDate(lsEventDate) Then
							lsEventDate = CDate(lsDate).AddSeconds(1)
						End If
					End If

					' The SQL provider stores LastUpdated as a quoted ISO date string.
					lsEventDate = gf_ConvertDateToISOFormat(CDate(lsEventDate))
					lsSQL = lsSQL & "'" & lsEventDate & "'"
				Else
					' Same stamp rule as the SQL branch, including the one-second bump past the
					' table maximum.
					lsEventDate = CStr(TimeZone.CurrentTimeZone.ToUniversalTime(Now())) ' to avoid getting postdated bills

					'----- if datetime is not capturing milliseconds..is it worth it ?
					lsDate = "SELECT MAX(LastUpdated) FROM Workflow ;"
					lsDate = gf_ExecuteQueryScalar(lsDate, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
					If lsDate <> "" Then
						If CDate(lsDate) >= CDate(lsEventDate) Then
							lsEventDate = CDate(lsDate).AddSeconds(1)
						End If
					End If

					' Other providers store LastUpdated as an unquoted decimal date value.
					lsEventDate = gf_GetDecimalDate(CDate(lsEventDate))
					lsSQL = lsSQL & lsEventDate
				End If

				lsSQL = lsSQL & " );"

				'----- Execute INSERT
				gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), lsSQL)	'--- Insert new event
			Next

			' Set only after every type in the list has been inserted.
			gf_WriteToWorkFlow = True

		Catch ex As Exception
			' Reports the exception through the shared handler and returns False. Any INSERTs
			' already run stay in place.
			gp_ExceptionHandler(ex, False, "")
			gf_WriteToWorkFlow = False
		End Try

	End Function

	''' <summary>
	''' Makes text safe to place inside single-quoted SQL literals by doubling each quote, so it's
	''' becomes it''s. Nothing becomes an empty string.
	''' </summary>
	Private Function lf_QuoteText(ByVal psValue As String) As String
		If psValue Is Nothing Then Return ""
		Return psValue.Replace("'", "''")
	End Function

End Module
