' Rejects the workflow item selected on the page. It reads the selected record key, workflow type,
' entry type and employee from ViewState, and checks in the WorkFlow table that the item's latest
' entry is a submit or forward and not already a reject. If so, it sets the matching business
' record's ApprovalStatus to 4, writes a Reject entry to the workflow log and notifies the users
' involved. fp_Reject drives the whole process; fp_SqlText and fp_GuidText format the values it
' splices into SQL text. The grid is disabled while this runs, and the Finally block re-enables
' and reloads it whenever a row and record key were selected, even if a step threw.
#Region " Imports "

Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI


#End Region


Partial Public Class Workflow_frmWorkflow
    Inherits System.Web.UI.Page

#Region " fp_Reject "

    ''' <summary>
    ''' Takes all its input from ViewState (RowSelected, LinkedRecordID, WorkFlowType, EntryType,
    ''' EmpID) and from Session (cnGlobal connection, gs_DataProvider, gs_UserID), so those must be
    ''' set before it is called.
    ''' </summary>
    Private Sub fp_Reject()

        Try
            ' Nothing is rejected without a selected detail row and a record key. Because this
            ' Exit Sub sits inside the Try, the Finally block still runs; for RowSelected =
            ' "ParentGrid" with a key present, that block still re-enables and reloads the grid.
            If (ViewState("RowSelected") = "" Or ViewState("RowSelected") = "ParentGrid") OrElse VB.IsNothing(ViewState("RowSelected")) OrElse (ViewState("LinkedRecordID") = "" Or VB.IsNothing(ViewState("LinkedRecordID"))) Then
                Exit Sub
            End If
            ' Re-enabled in the Finally block, so the grid is off only for the duration of the
            ' reject.
            gridWorkFlow.Enabled = False
            Dim strSQL As String
            Dim arrWorkFlowTypeList() As String
            ' Stays Nothing unless one of the gf_BuildListOfUsersForEmailAndNotification calls
            ' below fills it; the send at the end depends on that.
            Dim sEmailList() As String = Nothing
            Dim sEmailNotificationType As String = ""
            Dim dt As DataTable
            Dim I, J As Integer

            If ViewState("RowSelected") = "ParentGrid" Then
                strSQL = "SELECT WorkFlowType FROM WorkFlow WHERE "
                ' EntryType may hold a custom screen label from Session. It is swapped for the
                ' numeric enum value so that it can be concatenated unquoted into the SQL below.
                If ViewState("EntryType") = Session("Budget_CustomLabel") Then
                    ViewState("EntryType") = enWorkFlowScreens.Budget
                ElseIf ViewState("EntryType") = Session("Estimate_CustomLabel") Then
                    ViewState("EntryType") = enWorkFlowScreens.Estimates
                End If
                strSQL += " EntryType = " & ViewState("EntryType")
                strSQL += " AND LinkedRecordID = '" & fp_SqlText(ViewState("LinkedRecordID")) & "'"
                strSQL += " AND WorkFlowAction = " & enWorkFlowAction.Submit
                strSQL += ";"
                ' Produces one workflow type per Submit row found for this record.
                dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), strSQL, True)
                For I = 0 To dt.Rows.Count - 1
                    ReDim Preserve arrWorkFlowTypeList(I)
                    arrWorkFlowTypeList(I) = dt.Rows(I).Item("WorkFlowType").ToString
                Next I
            Else
                ReDim Preserve arrWorkFlowTypeList(0)
                arrWorkFlowTypeList(0) = ViewState("WorkFlowType")
            End If

            ' Whichever branch ran above, the list is reset here to the single type held in
            ' ViewState, so the loop below handles exactly that one type.
            ReDim arrWorkFlowTypeList(0)
            arrWorkFlowTypeList(0) = ViewState("WorkFlowType")


            ' For each type, the reject goes ahead only if two checks on the latest workflow
            ' entries pass; otherwise the type is left alone.
            For J = 0 To arrWorkFlowTypeList.Length - 1

                ' The derived table WF finds each record's newest LastUpdated within this workflow
                ' type. The join keeps only rows carrying that newest timestamp, and the count
                ' asks whether one of them is a Submit or Forward. For example, entries Submit at
                ' 09:00 and Forward at 10:00 leave only the 10:00 row, giving a count of 1.
                strSQL = "SELECT Count(*) FROM WorkFlow "
                strSQL += " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                strSQL += " FROM WorkFlow WHERE WorkFlowType = '" & fp_SqlText(arrWorkFlowTypeList(J)) & "'"
                strSQL += " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                strSQL += " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                strSQL += " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                strSQL += " WHERE "
                strSQL += " EntryType = " & ViewState("EntryType")
                strSQL += " AND WorkFlow.LinkedRecordID = '" & fp_SqlText(ViewState("LinkedRecordID")) & "'"
                strSQL += " AND WorkFlowType = '" & fp_SqlText(arrWorkFlowTypeList(J)) & "'"
                strSQL += " AND (WorkFlowAction = " & enWorkFlowAction.Submit & _
                    " OR WorkFlowAction = " & enWorkFlowAction.Forward & ")"
                strSQL += ";"
                ' The scalar result is stored back into strSQL as text, so the comparison below is
                ' against the string "0".
                strSQL = gf_ExecuteQueryScalar(strSQL, System.Web.HttpContext.Current.Session("cnGlobal"))
                'Update if required

                If strSQL <> "0" Then
                    ' Uses the same latest-entry join, but counts Reject rows. A nonzero count
                    ' means a Reject shares the newest timestamp, in which case the update below
                    ' is skipped.
                    strSQL = "SELECT Count(*) FROM WorkFlow "
                    strSQL += " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                    strSQL += " FROM WorkFlow WHERE WorkFlowType = '" & fp_SqlText(arrWorkFlowTypeList(J)) & "'"
                    strSQL += " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                    strSQL += " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                    strSQL += " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                    strSQL += " WHERE "
                    strSQL += " EntryType = " & ViewState("EntryType")
                    strSQL += " AND WorkFlow.LinkedRecordID = '" & fp_SqlText(ViewState("LinkedRecordID")) & "'"
                    strSQL += " AND WorkFlowType = '" & fp_SqlText(arrWorkFlowTypeList(J)) & "'"
                    strSQL += " AND WorkFlowAction = " & enWorkFlowAction.Reject
                    strSQL += ";"
                    strSQL = gf_ExecuteQueryScalar(strSQL, System.Web.HttpContext.Current.Session("cnGlobal"))

                    If strSQL = "0" Then
                        ' Each branch updates its own table, logs the Reject, and chooses a
                        ' notification type and recipients. EntryType values that match no Case
                        ' leave the record and the log untouched.
                        Select Case ViewState("EntryType")
                            Case enWorkFlowScreens.TimeEntry
                                strSQL = "UPDATE TimeEntry SET "
                                ' Only rows still at ApprovalStatus 1 or 3 are changed. The Reject
                                ' log entry below is written even when the WHERE clause matches no
                                ' row.
                                strSQL += " ApprovalStatus = 4 "
                                ' Jet takes date literals between # signs, while other providers
                                ' get a quoted string. In both cases the stamp is the current time
                                ' converted to UTC and formatted by MakeUSDATE.
                                If VB.UCase(Session("gs_DataProvider")) = "JET" Then
                                    strSQL += ",LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(VB.Now), True) & "# "
                                Else
                                    strSQL += ",LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(VB.Now), True) & "' "
                                End If
                                strSQL += " WHERE (ApprovalStatus = 1 OR ApprovalStatus = 3) AND "
                                strSQL += " TEID = "
                                ' For Jet, the key is reparsed by fp_GuidText into a {guid {...}}
                                ' literal, and a malformed key throws into the Catch block. Other
                                ' providers compare against the quoted, brace-wrapped text.
                                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                    strSQL += " {guid {" & fp_GuidText(ViewState("LinkedRecordID")) & "}}"
                                Else
                                    strSQL += " '{" & fp_SqlText(ViewState("LinkedRecordID")) & "}'"
                                End If
                                strSQL += ";"
                                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
                                ' The log entry is written after the status update and records the
                                ' rejecting user, the employee from ViewState and the workflow
                                ' type being processed.
                                gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.TimeEntry, enWorkFlowAction.Reject,
                                                   Session("gs_UserID"), ViewState("EmpID"), "",
                                                   arrWorkFlowTypeList(J), Nothing, Nothing, "", -1)
                                ' With no EmpID there are no recipients, and the notification type
                                ' is cleared.
                                If ViewState("EmpID") <> "" AndAlso gf_BuildListOfUsersForEmailAndNotification(sEmailList, ViewState("EmpID")) = True Then
                                    sEmailNotificationType = "REJECT TIME"
                                Else
                                    sEmailNotificationType = ""
                                End If

                            Case enWorkFlowScreens.ExpenseLog
                                strSQL = "UPDATE ExpenseLog SET "
                                strSQL += " ApprovalStatus = 4 "
                                If VB.UCase(Session("gs_DataProvider")) = "JET" Then
                                    strSQL += ",LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(VB.Now), True) & "# "
                                Else
                                    strSQL += ",LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(VB.Now), True) & "' "
                                End If
                                strSQL += " WHERE (ApprovalStatus = 1 OR ApprovalStatus = 3) AND "
                                strSQL += " ELID = "
                                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                    strSQL += " {guid {" & fp_GuidText(ViewState("LinkedRecordID")) & "}}"
                                Else
                                    strSQL += " '{" & fp_SqlText(ViewState("LinkedRecordID")) & "}'"
                                End If

                                strSQL += ";"
                                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
                                gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.ExpenseLog, enWorkFlowAction.Reject,
                                                   Session("gs_UserID"), ViewState("EmpID"), "",
                                                   arrWorkFlowTypeList(J), Nothing, Nothing, "", -1)
                                If ViewState("EmpID") <> "" AndAlso gf_BuildListOfUsersForEmailAndNotification(sEmailList, ViewState("EmpID")) = True Then
                                    sEmailNotificationType = "REJECT EXPENSE"
                                Else
                                    sEmailNotificationType = ""
                                End If
                            Case enWorkFlowScreens.Invoices
                                ' Invoices are matched by invoice number rather than a GUID key.
                                ' Only lines with no PayID are changed, and the current user is
                                ' stored in ApprovedBy.
                                strSQL = "UPDATE TransactionTable SET "
                                strSQL += " ApprovalStatus = 4, "
                                strSQL += " ApprovedBy = '" & fp_SqlText(Session("gs_UserID")) & "'"
                                strSQL += " WHERE (ApprovalStatus = 1 OR ApprovalStatus = 3) AND "
                                strSQL += " TransactionInvNum= '" & fp_SqlText(ViewState("LinkedRecordID")) & "' AND (PayID IS NULL) "
                                strSQL += ";"
                                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
                                gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.Invoices, enWorkFlowAction.Reject,
                                                   Session("gs_UserID"), ViewState("EmpID"), "",
                                                   arrWorkFlowTypeList(J), Nothing, Nothing, "", -1)
                                ' The invoice notice goes to the ActionBy user of the WorkFlow row
                                ' that matches these literal EntryType and WorkFlowAction values
                                ' for this record, not to EmpID. An empty result means no
                                ' notification.
                                Dim sUserName As String = gf_ExecuteQueryScalar("SELECT ActionBy FROM WorkFlow WHERE EntryType=9 AND WorkFlowAction=1 AND LinkedRecordID='" & fp_SqlText(ViewState("LinkedRecordID").ToString.Trim) & "'", CType(Session.Item("cnGlobal"), OleDbConnection))
                                If sUserName <> "" AndAlso gf_BuildListOfUsersForEmailAndNotification(sEmailList, sUserName.Trim) = True Then
                                    sEmailNotificationType = "REJECT INVOICE"
                                Else
                                    sEmailNotificationType = ""
                                End If


                            Case enWorkFlowScreens.PTO
                                ' PTO, purchase orders and vendor bills follow one pattern: set
                                ' status 4 and ApprovedBy, key on the record's GUID column, then
                                ' log and notify the EmpID users.
                                strSQL = "UPDATE PTORequests SET ApprovalStatus= 4, ApprovedBy='" & fp_SqlText(Session("gs_UserID")) & "'"
                                strSQL += " WHERE (ApprovalStatus = 1 OR ApprovalStatus = 3) AND PTOID = "
                                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                    strSQL += " {guid {" & fp_GuidText(ViewState("LinkedRecordID")) & "}}"
                                Else
                                    strSQL += " '{" & fp_SqlText(ViewState("LinkedRecordID")) & "}'"
                                End If
                                strSQL += ";"
                                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
                                gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.PTO, enWorkFlowAction.Reject,
                                                   Session("gs_UserID"), ViewState("EmpID"), "",
                                                   arrWorkFlowTypeList(J), Nothing, Nothing, "", -1)
                                If ViewState("EmpID") <> "" AndAlso gf_BuildListOfUsersForEmailAndNotification(sEmailList, ViewState("EmpID")) = True Then
                                    sEmailNotificationType = "REJECT PTO"
                                Else
                                    sEmailNotificationType = ""
                                End If
                            Case enWorkFlowScreens.Purchase_Order
                                strSQL = "UPDATE PurchaseOrder SET ApprovalStatus= 4, ApprovedBy='" & fp_SqlText(Session("gs_UserID")) & "'"
                                strSQL += " WHERE (ApprovalStatus = 1 OR ApprovalStatus = 3) AND POID = "
                                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                    strSQL += " {guid {" & fp_GuidText(ViewState("LinkedRecordID")) & "}}"
                                Else
                                    strSQL += " '{" & fp_SqlText(ViewState("LinkedRecordID")) & "}'"
                                End If
                                strSQL += ";"
                                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
                                gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.Purchase_Order, enWorkFlowAction.Reject,
                                                   Session("gs_UserID"), ViewState("EmpID"), "",
                                                   arrWorkFlowTypeList(J), Nothing, Nothing, "", -1)
                                If ViewState("EmpID") <> "" AndAlso gf_BuildListOfUsersForEmailAndNotification(sEmailList, ViewState("EmpID")) = True Then
                                    sEmailNotificationType = "REJECT PO"
                                Else
                                    sEmailNotificationType = ""
                                End If
                            Case enWorkFlowScreens.VendorBill
                                strSQL = "UPDATE VendorBill SET ApprovalStatus= 4, ApprovedBy='" & fp_SqlText(Session("gs_UserID")) & "'"
                                strSQL += " WHERE (ApprovalStatus = 1 OR ApprovalStatus = 3) AND VendorBillID = "
                                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                    strSQL += " {guid {" & fp_GuidText(ViewState("LinkedRecordID")) & "}}"
                                Else
                                    strSQL += " '{" & fp_SqlText(ViewState("LinkedRecordID")) & "}'"
                                End If

                                strSQL += ";"
                                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
                                gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.VendorBill, enWorkFlowAction.Reject,
                                                   Session("gs_UserID"), ViewState("EmpID"), "",
                                                   arrWorkFlowTypeList(J), Nothing, Nothing, "", -1)
                                If ViewState("EmpID") <> "" AndAlso gf_BuildListOfUsersForEmailAndNotification(sEmailList, ViewState("EmpID")) = True Then
                                    sEmailNotificationType = "REJECT VB"
                                Else
                                    sEmailNotificationType = ""
                                End If
                            Case enWorkFlowScreens.Budget
                                ' fpRejectBudget handles the record change for budgets, so this
                                ' branch builds no SQL of its own. It then logs the Reject and
                                ' notifies as the other branches do.
                                fpRejectBudget()
                                gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.Budget, enWorkFlowAction.Reject,
                                                     Session("gs_UserID"), ViewState("EmpID"), "",
                                                     arrWorkFlowTypeList(J), Nothing, Nothing, "", -1)
                                If ViewState("EmpID") <> "" AndAlso gf_BuildListOfUsersForEmailAndNotification(sEmailList, ViewState("EmpID")) = True Then
                                    sEmailNotificationType = "REJECT BUDGET"
                                Else
                                    sEmailNotificationType = ""
                                End If
                            Case enWorkFlowScreens.Estimates
                                ' Estimates are rejected only when the session flag allows
                                ' estimate approval. Otherwise nothing is updated, logged or
                                ' notified.
                                If Session("fbEstimateAllowApprove") = True Then
                                    fpRejectBudget()
                                    gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.Estimates, enWorkFlowAction.Reject,
                                                         Session("gs_UserID"), ViewState("EmpID"), "",
                                                         arrWorkFlowTypeList(J), Nothing, Nothing, "", -1)
                                    If ViewState("EmpID") <> "" AndAlso gf_BuildListOfUsersForEmailAndNotification(sEmailList, ViewState("EmpID")) = True Then
                                        sEmailNotificationType = "REJECT ESTIMATE"
                                    Else
                                        sEmailNotificationType = ""
                                    End If
                                End If
                        End Select

                    End If
                End If
            Next J
            ' One notification is sent after the loop, using the recipient list and the
            ' notification type chosen by the branch that ran last.
            If sEmailList IsNot Nothing Then
                If sEmailList.Length > 0 Then
                    gf_SendNotification(Me.Page, sEmailList, Session("gs_UserID"), sEmailNotificationType, _
                                        Session("cnGlobal"), "", Nothing)
                End If
            End If
        Catch ex As Exception
            ' Any failure in the queries, GUID parsing or notification ends up here and skips the
            ' remaining steps, though the Finally block still runs.
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' Repeats the empty checks of the entry guard but not the "ParentGrid" test. When a
            ' row and a key are both present, the grid is re-enabled and its details are reloaded,
            ' so a rejected item shows its new state.
            If (ViewState("RowSelected") = "" Or VB.IsNothing(ViewState("RowSelected"))) OrElse (ViewState("LinkedRecordID") = "" Or VB.IsNothing(ViewState("LinkedRecordID"))) Then
            Else
                gridWorkFlow.Enabled = True
                fp_getDetailsInGrid(True, "", False, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' CStr turns Nothing into an empty string, and each single quote is doubled so the value can
    ''' sit inside a quoted SQL literal, for example "O'Neil" becomes "O''Neil".
    ''' </summary>
    Private Function fp_SqlText(ByVal value As Object) As String
        Return VB.Replace(CStr(value), "'", "''")
    End Function

    ''' <summary>
    ''' Parses the trimmed text as a GUID and returns it in the hyphenated, brace-free, lowercase
    ''' form. For example " A1B2C3D4-0000-4000-8000-00000000000A " becomes
    ''' "a1b2c3d4-0000-4000-8000-00000000000a". Text that is not a GUID throws, so no Jet GUID
    ''' literal is ever built from bad input.
    ''' </summary>
    Private Function fp_GuidText(ByVal value As Object) As String
        Return New System.Guid(CStr(value).Trim).ToString("D")
    End Function

#End Region 'fp_Reject 

End Class
