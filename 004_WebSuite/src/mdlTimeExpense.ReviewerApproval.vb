' Supports reviewer approval of expense and time entries in a web session. One function reads an
' expense's markup. One procedure approves or unapproves a single ExpenseLog or TimeEntry row.
' Both take their settings, current user ID, data provider and connection from the ASP.NET
' session, so they need a live HttpContext with those keys set. The procedure first screens out
' invoiced rows and own-entry approvals and maps the checkbox state to an approval type. It then
' builds provider-specific UPDATE SQL, runs it through gf_ExecuteQuery and logs the event with
' gf_WriteToWorkFlow, passing errors to gp_ExceptionHandler instead of rethrowing them.
Imports System.Web

Partial Public Module mdlTimeExpense

    ''' <summary>
    ''' Returns the ExpMarkup value of one Expense row as a Double. It returns 0 when the row has no
    ''' markup, when no row matches, or when the query fails and the handler returns, since the
    ''' function's return value is never set on those paths and defaults to 0.
    ''' </summary>
    Public Function gf_getMarkUpFromExpense(ByVal pExpenseID As String) As Double
        Dim lrdoExpense As IDataReader = Nothing
        Dim lsSQL As String = String.Empty
        Try
            ' Single quotes in the ID are doubled so the value stays inside the quoted SQL
            ' literal, for example O'1 becomes 'O''1'.
            lsSQL = "SELECT ExpMarkup FROM Expense WHERE ExpID='" & Replace(pExpenseID, "'", "''") & "'"
            lrdoExpense = gf_ExecuteReader(lsSQL, HttpContext.Current.Session("cnGlobal"))

            ' Only the first row is read; any further matching rows are ignored.
            If lrdoExpense.Read Then
                If IsDBNull(lrdoExpense("ExpMarkup")) = False Then
                    gf_getMarkUpFromExpense = lrdoExpense("ExpMarkup")
                Else
                    gf_getMarkUpFromExpense = 0
                End If
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' This runs on every path, including after an exception, so the reader may still be
            ' Nothing here if gf_ExecuteReader threw.
            gp_CloseReader(lrdoExpense)
        End Try
    End Function
	''' <summary>
	''' Approves or unapproves one entry. pType selects Expense or Time (any other value does
	''' nothing), pID is the row key, pApprovalStatus is its current status text, and pCheckBoxState
	''' is the new checkbox value. Every rejection path exits silently without raising an error.
	''' </summary>
	Public Sub gp_ApproveUnapproveReviewer(ByVal pType As String, ByVal pInvNum As String, ByVal pApprovalStatus As String, ByVal pEmployeeID As String, ByVal pID As String, ByVal pCheckBoxState As String)
        Dim lsSQL As String = String.Empty
        Dim lsApprovalStatus As String
        Dim liApprovalType As ApprovalTypes
        Dim lbInvoiced As Boolean
        Dim lsInvNum As String

        lsApprovalStatus = pApprovalStatus
        lbInvoiced = False
        ' pInvNum comes as grid cell text, where an empty cell reads "&nbsp;". Only a real invoice
        ' number counts as invoiced.
        lsInvNum = pInvNum.Replace("&nbsp;", "")
        If lsInvNum <> "" Then
            lbInvoiced = True
        End If
        If lbInvoiced Then
            Exit Sub
        End If

        ' The time-entry own-approval setting is checked here for both entry types. When it
        ' forbids approving one's own entries and the entry's employee matches the session user
        ' (case-insensitive), nothing is changed. A Nothing checkbox state also does nothing.
        If HttpContext.Current.Session("gi_TEAllowApproveOwnTime") = False And pEmployeeID.ToUpper = HttpContext.Current.Session("gs_UserID").ToString.ToUpper Then
            Exit Sub
        ElseIf pCheckBoxState IsNot Nothing Then
            '*** Adding Approval Status to WorkFlowLog ***
            Select Case pCheckBoxState
                ' The match is exact and case-sensitive. Only "True" approves, so "true", "False"
                ' or an empty string all unapprove.
                Case Is = "True"
                    liApprovalType = ApprovalTypes.APPROVE
                Case Else
                    liApprovalType = ApprovalTypes.UNAPPROVE
            End Select

            If pType = "Expense" Then
                ' The empty branches are the rejection paths. An expense changes only when the
                ' expense own-approval rule allows it and giELAllowPost is true.
                If HttpContext.Current.Session("gi_ELAllowApproveOwnTime") = False And pEmployeeID.ToUpper = HttpContext.Current.Session("gs_UserID").ToString.ToUpper Then
                ElseIf HttpContext.Current.Session("giELAllowPost") = False Then
                Else
                    Select Case liApprovalType
                        Case Is = ApprovalTypes.APPROVE
                            'To allow update to Expenselog table consider "billed status"
                            If HttpContext.Current.Session("gi_ELAllowBilledEdit") = False Then
                                If Not lbInvoiced = Nothing Then
                                    If lbInvoiced = True Then
                                        Exit Sub
                                    End If
                                End If
                            End If

                            'To allow update to Expenselog table consider "posted status"
                            If lbInvoiced = False AndAlso HttpContext.Current.Session("gi_ELAllowPostedEdit") = False Then
                                ' When posted entries may not be edited, an entry whose current
                                ' status is "2" is left unchanged.
                                If lsApprovalStatus = "2" Then
                                    Exit Sub
                                End If
                            End If


                            ' Jet needs the date wrapped in # delimiters, while other providers
                            ' take it as a quoted string. In both cases the timestamp is the
                            ' current time converted to UTC and formatted by MakeUSDATE.
                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                                ' Approval sets ApprovalStatus to 2, records the session user as
                                ' approver and sets ELPosted to -1, the Jet/VB value for True.
                                lsSQL = "UPDATE ExpenseLog SET ApprovalStatus=2,ELPosted=-1, Approvedby='" & HttpContext.Current.Session("gs_UserID").ToString.Replace("'", "''") & "',LastUpdated =  #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# WHERE ELID = " & gf_GetBackendCompatibleGuidString(pID) & ";"
                            Else
                                lsSQL = "UPDATE ExpenseLog SET ApprovalStatus=2,ELPosted=-1, Approvedby='" & HttpContext.Current.Session("gs_UserID").ToString.Replace("'", "''") & "',LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' WHERE ELID = " & gf_GetBackendCompatibleGuidString(pID) & ";"
                            End If

                            Try
                                '*** No need to write 'Posted' record to ExpenseLogWorkFlow, as Posting doesn't become an actual event ***
                                If pApprovalStatus <> "2" Then
                                    ' The update runs first. If it throws, the workflow line is
                                    ' never reached, so no event is logged for a change that
                                    ' failed.
                                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)
                                    ' Write reviewer(s) update to ExpenseLogWorkFlow Table
                                    ' Events coded as:
                                    '0-entered
                                    '1-updated
                                    '2-approved 
                                    '3-disapproved
                                    '4-submitted for approval
                                    '5-unapproved
                                    '7-Reviewer Update
                                    '8-Time Entry Status Change
                                    gf_WriteToWorkFlow(pID, 7, 2, HttpContext.Current.Session("gs_UserID"), pEmployeeID, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                End If
                            Catch ex As Exception
                                gp_ExceptionHandler(ex, False, "")
                            End Try
                        Case Is = ApprovalTypes.UNAPPROVE
                            'To allow update to Expenselog table consider "billed status"
                            If HttpContext.Current.Session("gi_ELAllowBilledEdit") = False Then
                                If Not lbInvoiced = Nothing Then
                                    If lbInvoiced = True Then
                                        Exit Sub
                                    End If
                                End If
                            End If

                            'To allow update to Expenselog table consider "posted status"
                            If lbInvoiced = False AndAlso HttpContext.Current.Session("gi_ELAllowPostedEdit") = False Then
                                ' Because this check exits for status "2", unapproval of an
                                ' approved expense happens only when gi_ELAllowPostedEdit permits
                                ' posted edits.
                                If lsApprovalStatus = "2" Then
                                    Exit Sub
                                End If
                            End If


                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                                ' Unapproval resets ApprovalStatus and ELPosted to 0 and clears
                                ' Approvedby. The ApprovalStatus=2 condition means a row that is
                                ' not currently approved is left untouched by the database as
                                ' well.
                                lsSQL = "UPDATE ExpenseLog SET ApprovalStatus=0,ELPosted=0, Approvedby='',LastUpdated =  #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# WHERE ApprovalStatus=2 and ELID = " & gf_GetBackendCompatibleGuidString(pID) & ";"
                            Else
                                lsSQL = "UPDATE ExpenseLog SET ApprovalStatus=0,ELPosted=0, Approvedby='',LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' WHERE ApprovalStatus=2 and ELID = " & gf_GetBackendCompatibleGuidString(pID) & ";"
                            End If

                            Try
                                ' Status "0" means the entry is already unapproved, so both the
                                ' update and the log entry are skipped.
                                If pApprovalStatus <> "0" Then
                                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)
                                    ' Write reviewer(s) update to ExpenseLogWorkFlow Table
                                    ' Events coded as:
                                    '0-entered
                                    '1-updated
                                    '2-approved 
                                    '3-disapproved
                                    '4-submitted for approval
                                    '5-unapproved
                                    '7-Reviewer Update
                                    '8-Time Entry Status Change
                                    gf_WriteToWorkFlow(pID, 7, 5, HttpContext.Current.Session("gs_UserID"), pEmployeeID, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                End If
                            Catch ex As Exception
                                gp_ExceptionHandler(ex, False, "")
                            End Try
                    End Select
                End If
            ElseIf pType = "Time" Then
                ' This mirrors the expense branch but uses the time-entry settings and
                ' giAllowToApproveTEs, and writes to TimeEntry keyed by TEID.
                If HttpContext.Current.Session("gi_TEAllowApproveOwnTime") = False And pEmployeeID.ToUpper = HttpContext.Current.Session("gs_UserID").ToString.ToUpper Then
                ElseIf HttpContext.Current.Session("giAllowToApproveTEs") = False Then
                Else
                    Select Case liApprovalType
                        Case Is = ApprovalTypes.APPROVE
                            'To allow update to Timeentry table consider "billed status"
                            If HttpContext.Current.Session("gi_TEAllowBilledEdit") = False Then
                                If Not lbInvoiced = Nothing Then
                                    If lbInvoiced = True Then
                                        Exit Sub
                                    End If
                                End If
                            End If

                            'To allow update to Timeentry table consider "posted status"
                            If lbInvoiced = False AndAlso HttpContext.Current.Session("gi_TEAllowPostedEdit") = False Then
                                ' As with expenses, a status of "2" blocks the change here unless
                                ' gi_TEAllowPostedEdit allows posted edits.
                                If lsApprovalStatus = "2" Then
                                    Exit Sub
                                End If
                            End If

                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                                ' The same approve statement as for expenses, setting TEPosted to
                                ' -1 and ApprovalStatus to 2 for the given TEID.
                                lsSQL = "UPDATE TimeEntry SET ApprovalStatus=2,TEPosted=-1, Approvedby='" & HttpContext.Current.Session("gs_UserID").ToString.Replace("'", "''") & "',LastUpdated =  #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# WHERE TEID = " & gf_GetBackendCompatibleGuidString(pID) & ";"
                            Else
                                lsSQL = "UPDATE TimeEntry SET ApprovalStatus=2,TEPosted=-1, Approvedby='" & HttpContext.Current.Session("gs_UserID").ToString.Replace("'", "''") & "',LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' WHERE TEID = " & gf_GetBackendCompatibleGuidString(pID) & ";"
                            End If

                            Try
                                '*** No need to write 'Posted' record to TimeEntryArchive, as Posting doesn't become an actual event ***
                                If pApprovalStatus <> "2" Then
                                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)
                                    ' Write reviewer(s) update to TimeEntryArchive Table
                                    ' Events coded as:
                                    '0-entered
                                    '1-updated
                                    '2-approved 
                                    '3-disapproved
                                    '4-submitted for approval
                                    '5-unapproved
                                    '8-Time Entry Status Change
                                    gf_WriteToWorkFlow(pID, 8, 2, HttpContext.Current.Session("gs_UserID"), pEmployeeID, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                End If
                            Catch ex As Exception
                                gp_ExceptionHandler(ex, False, "")
                            End Try
                        Case Is = ApprovalTypes.UNAPPROVE
                            'To allow update to Timeentry table consider "billed status"
                            If HttpContext.Current.Session("gi_TEAllowBilledEdit") = False Then
                                If Not lbInvoiced = Nothing Then
                                    If lbInvoiced = True Then
                                        Exit Sub
                                    End If
                                End If
                            End If

                            'To allow update to Timeentry table consider "posted status"
                            If lbInvoiced = False AndAlso HttpContext.Current.Session("gi_TEAllowPostedEdit") = False Then
                                ' For an approved time entry ("2") this exits unless posted edits
                                ' are allowed, so in practice unapproval of a time entry depends
                                ' on gi_TEAllowPostedEdit.
                                If lsApprovalStatus = "2" Then
                                    Exit Sub
                                End If
                            End If

                            '... Unary procedure for Unapproving a time entry
                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                                ' Only rows whose ApprovalStatus is 2 are reset to 0, with
                                ' TEPosted cleared and the approver blanked.
                                lsSQL = "UPDATE TimeEntry SET ApprovalStatus=0,TEPosted=0, Approvedby='',LastUpdated =  #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# WHERE ApprovalStatus=2 and TEID= " & gf_GetBackendCompatibleGuidString(pID) & ";"
                            Else
                                lsSQL = "UPDATE TimeEntry SET ApprovalStatus=0,TEPosted=0, Approvedby='',LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' WHERE ApprovalStatus=2 and TEID= " & gf_GetBackendCompatibleGuidString(pID) & ";"
                            End If

                            Try
                                ' Status "0" already means unapproved, so the update and the event
                                ' are both skipped.
                                If pApprovalStatus <> "0" Then
                                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)
                                    ' Write reviewer(s) update to TimeEntryArchive Table
                                    ' Events coded as:
                                    '0-entered
                                    '1-updated
                                    '2-approved 
                                    '3-disapproved
                                    '4-submitted for approval
                                    '5-unapproved
                                    '8-Time Entry Status Change
                                    gf_WriteToWorkFlow(pID, 8, 5, HttpContext.Current.Session("gs_UserID"), pEmployeeID, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                End If
                            Catch ex As Exception
                                gp_ExceptionHandler(ex, False, "")
                            End Try
                    End Select
                End If
            End If

        End If

	End Sub

End Module
