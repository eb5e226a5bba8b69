#Region "Imports"
Imports System.Data
Imports System.Data.OleDb
#End Region

Partial Public Class br
    Inherits BasePage

    ''' <summary>
    ''' Loads the billing schedule detail rows that match strFilter into the page's parallel arrays,
    ''' which are indexed by row position. It then stamps this session's BR_SessionGUID into the
    ''' BRID column of eligible expense log and time entry rows in the date range. Unbilled rows are
    ''' also set to status 'L', and rows already at 'P' with no TransactionID get only the BRID. The
    ''' four UPDATEs run in a fixed order, and a final WUD update selects time entries by the 'L'
    ''' status and BRID that those UPDATEs set.
    ''' </summary>
    Private Sub fp_GetProjSettings(ByVal strFilter As String)

        Dim objDataSet As New DataSet
        Dim dteFrom As String
        Dim dteTo As String
        Dim obj_Sql As OleDbDataAdapter
        Dim intCounter As Int16
        Dim strSQL As String


        Try
            'get the dates so we can check them in the new query.
            dteFrom = MakeUSDATE((txtDateFrom.Text), False)
            dteTo = MakeUSDATE(txtDateTo.Text, False)

            'get all the bill sched, based on the supplied filters
            strSQL = "SELECT BillingScheduleDetail.* "
            strSQL &= " FROM Project INNER JOIN BillingScheduleDetail ON"
            strSQL &= " Project.ProjectID = BillingScheduleDetail.ProjectID"
            strSQL &= " WHERE (BillingScheduleDetail.BSDStatus Is Null) OR"
            strSQL &= " (BillingScheduleDetail.BSDStatus ='N') OR"
            strSQL &= " (BillingScheduleDetail.BSDStatus ='L') AND"
            strSQL &= " (" & strFilter & ")"
            strSQL &= " ORDER BY BillingScheduleDetail.BSDBillNum;"
            obj_Sql = Nothing
            Try
                ' The adapter uses the connection shared in Session("cnGlobal"). An error during
                ' Fill goes to gp_ExceptionHandler, and the Finally block disposes the adapter in
                ' either case.
                obj_Sql = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                obj_Sql.Fill(objDataSet, "BillSched")
            Catch excError As Exception
                gp_ExceptionHandler(excError, False)
            Finally
                If obj_Sql IsNot Nothing Then
                    obj_Sql.Dispose()
                    obj_Sql = Nothing
                End If
            End Try

            fi_BillSchedCount = 0
            fi_BillSchedCount = objDataSet.Tables("BillSched").Rows.Count
            fs_BillSchedProjects = Nothing
            fs_bsRetainer = Nothing
            fs_BillSchedAmount = Nothing
            fs_BSDCounterReal = Nothing
            fi_BSDInclExp = Nothing
            fi_BSDInclExtra = Nothing
            fs_BSDNotes = Nothing

            ' ReDim n sets the upper bound to n, so each array has one slot more than there are
            ' rows. For example, 3 rows give indices 0 to 3, and slot 3 is never filled by the
            ' loop.
            ReDim fs_BillSchedProjects(fi_BillSchedCount)
            ReDim fs_bsRetainer(fi_BillSchedCount)
            ReDim fs_BillSchedAmount(fi_BillSchedCount)
            ReDim fs_BSDCounterReal(fi_BillSchedCount)
            ReDim fi_BSDInclExp(fi_BillSchedCount)
            ReDim fi_BSDInclExtra(fi_BillSchedCount)
            ReDim fs_BSDNotes(fi_BillSchedCount)

            intCounter = -1

            For intCounter = 0 To objDataSet.Tables("BillSched").Rows.Count - 1
                With objDataSet.Tables("BillSched")
                    'get the sum of tes and exes from the bill sched detail table. so we can update this account.
                    fs_BillSchedProjects(intCounter) = .Rows(intCounter).Item("ProjectID")
                    ' Concatenating with "" turns a DBNull amount into an empty string, so a
                    ' missing amount or retainer counts as "0".
                    Dim strAmount As String = IIf((.Rows(intCounter).Item("BSDAmount") & "") = "", "0", .Rows(intCounter).Item("BSDAmount"))
                    Dim strRetainer As String = IIf((.Rows(intCounter).Item("BSDRetainerAppliedAmt") & "") = "", "0", .Rows(intCounter).Item("BSDRetainerAppliedAmt"))
                    ' The subtraction converts both strings to numbers, then stores the result
                    ' back as a string. For example, BSDAmount 500 and retainer 200 give "300",
                    ' which is the amount stored for that row.
                    strAmount = strAmount - strRetainer
                    fs_bsRetainer(intCounter) = strRetainer
                    fs_BillSchedAmount(intCounter) = strAmount
                    ' A database null comes back as DBNull, not Nothing, so a null BSDCounter is
                    ' stored in the array as DBNull.
                    fs_BSDCounterReal(intCounter) = If(.Rows(intCounter).Item("BSDCounter") Is Nothing, Nothing, .Rows(intCounter).Item("BSDCounter"))
                    ' When the column is null, the slot keeps the value ReDim gave it.
                    If IsDBNull(.Rows(intCounter).Item("BSDInclExp")) = False Then
                        fi_BSDInclExp(intCounter) = .Rows(intCounter).Item("BSDInclExp")
                    End If
                    If IsDBNull(.Rows(intCounter).Item("BSDInclExtra")) = False Then
                        fi_BSDInclExtra(intCounter) = .Rows(intCounter).Item("BSDInclExtra")
                    End If

                    ' Notes are copied only when the row's show-notes flag is true, so every other
                    ' slot stays Nothing.
                    If IsDBNull(.Rows(intCounter).Item("BSShowNotesonInv")) = False Then
                        If CBool(.Rows(intCounter).Item("BSShowNotesonInv")) = True Then
                            fs_BSDNotes(intCounter) = .Rows(intCounter).Item("BSDNotes") & ""
                        End If
                    End If
                End With
            Next
            'update expense log so these items wold  not be available .
            strSQL = "UPDATE ExpenseLog SET ELBilled = 'L' , BRID = "
            ' The GUID literal and the date delimiters depend on the provider. SQL gets a quoted
            ' string and quoted dates, and any other provider gets the {guid {...}} literal and
            ' #date# delimiters.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQL &= " '{" & Session("BR_SessionGUID").ToString & "}' WHERE (ELDate BETWEEN '" & dteFrom & "' AND '" & dteTo & "')"
            Else
                strSQL &= " {guid {" & Session("BR_SessionGUID").ToString & "}} WHERE (ELDate BETWEEN #" & dteFrom & "# AND #" & dteTo & "#)"
            End If
            ' Only posted rows that are still unbilled (status 'N', null or empty) and not yet
            ' claimed by any BRID are locked here.
            strSQL &= " AND ((ElBilled = 'N') OR (ElBilled is Null) OR (ElBilled = '')) AND ((BRID is NULL)) "
            strSQL &= " AND (ELPosted <> 0) "

            ' When the view-by choice equals the first project custom label, a non-empty
            ' ls_ProjectFromReminder list is used as an IN list. Otherwise the rows are limited to
            ' the project ID range from the text boxes, with single quotes doubled. For any other
            ' view-by choice, strFilter becomes a subquery on Project, and an empty strFilter adds
            ' no project limit at all.
            Select Case cmbViewBy.Text
                Case Session("gs_Project_CusLabels_0")
                    If ls_ProjectFromReminder.Trim <> String.Empty Then
                        strSQL = strSQL & "AND (ProjectID IN(" & ls_ProjectFromReminder & "))"
                    Else
                        strSQL = strSQL & "AND (ProjectID BETWEEN '" & txtIDFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtIDTo.Text.Trim.Replace("'", "''") & "') "
                    End If
                Case Else
                    If strFilter <> "" Then
                        strSQL = strSQL & " AND (ProjectID IN( SELECT ProjectID FROM Project Where " & strFilter & "))"
                    End If
            End Select

            strSQL = strSQL & ";"
            gf_ExecuteQuery(Session("cnGlobal"), strSQL)
            ' This second pass claims rows already at status 'P' that have no TransactionID. It
            ' sets BRID only and leaves their status unchanged.
            strSQL = "UPDATE ExpenseLog SET BRID = "
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQL &= " '" & Session("BR_SessionGUID").ToString & "' WHERE (ELDate BETWEEN '" & dteFrom & "' AND '" & dteTo & "')"
            Else
                strSQL &= " {guid {" & Session("BR_SessionGUID").ToString & "}} WHERE (ELDate BETWEEN #" & dteFrom & "# AND #" & dteTo & "#)"
            End If
            strSQL &= " AND (ElBilled='P' AND TransactionID IS NULL) AND (BRID is NULL) "
            strSQL &= " AND (ELPosted <> 0)"

            Select Case cmbViewBy.Text
                Case Session("gs_Project_CusLabels_0")
                    If ls_ProjectFromReminder.Trim <> String.Empty Then
                        strSQL = strSQL & "AND (ProjectID IN(" & ls_ProjectFromReminder & "))"
                    Else
                        strSQL = strSQL & "AND (ProjectID BETWEEN '" & txtIDFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtIDTo.Text.Trim.Replace("'", "''") & "') "
                    End If

                Case Else
                    If strFilter <> "" Then
                        strSQL = strSQL & " AND (ProjectID IN( SELECT ProjectID FROM Project Where " & strFilter & "))"
                    End If
            End Select
            strSQL = strSQL & ";"
            gf_ExecuteQuery(Session("cnGlobal"), strSQL)

            'update time entry so these items too wold not be available.
            strSQL = "UPDATE TimeEntry SET TEBillStatus = 'L', BRID = "
            ' This is the same locking pass as for the expense log, applied to time entries
            ' through TEBillStatus, TEDate and TEPosted.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQL &= " '" & Session("BR_SessionGUID").ToString & "' WHERE (TEDate BETWEEN '" & dteFrom & "' AND '" & dteTo & "')"
            Else
                strSQL &= " {guid {" & Session("BR_SessionGUID").ToString & "}} WHERE (TEDate BETWEEN #" & dteFrom & "# AND #" & dteTo & "#)"
            End If
            strSQL &= " AND ((TEBillStatus = 'N') OR (TEBillStatus is Null) OR (TEBillStatus = '')) AND ((BRID is NULL))"
            strSQL &= " AND (TEPosted <> 0) "

            Select Case cmbViewBy.Text
                Case Session("gs_Project_CusLabels_0")
                    If ls_ProjectFromReminder.Trim <> String.Empty Then
                        strSQL = strSQL & "AND (ProjectID IN(" & ls_ProjectFromReminder & "))"
                    Else
                        strSQL = strSQL & "AND (ProjectID BETWEEN '" & txtIDFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtIDTo.Text.Trim.Replace("'", "''") & "') "
                    End If
                Case Else
                    If strFilter <> "" Then
                        strSQL = strSQL & " AND (ProjectID IN( SELECT ProjectID FROM Project Where " & strFilter & "))"
                    End If
            End Select
            strSQL = strSQL & ";"
            gf_ExecuteQuery(Session("cnGlobal"), strSQL)
            ' This is the same claim-only pass for 'P' time entries without a TransactionID.
            strSQL = "UPDATE TimeEntry SET BRID = "
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQL &= " '" & Session("BR_SessionGUID").ToString & "' WHERE (TEDate BETWEEN '" & dteFrom & "' AND '" & dteTo & "')"
            Else
                strSQL &= " {guid {" & Session("BR_SessionGUID").ToString & "}} WHERE (TEDate BETWEEN #" & dteFrom & "# AND #" & dteTo & "#)"
            End If
            strSQL &= " AND (TEBillStatus='P' AND TransactionID IS NULL) AND ((BRID is NULL))"
            strSQL &= " AND (TEPosted <> 0) "

            Select Case cmbViewBy.Text
                Case Session("gs_Project_CusLabels_0")
                    If ls_ProjectFromReminder.Trim <> String.Empty Then
                        strSQL = strSQL & "AND (ProjectID IN(" & ls_ProjectFromReminder & "))"
                    Else
                        strSQL = strSQL & "AND (ProjectID BETWEEN '" & txtIDFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtIDTo.Text.Trim.Replace("'", "''") & "') "
                    End If
                Case Else
                    If strFilter <> "" Then
                        strSQL = strSQL & " AND (ProjectID IN( SELECT ProjectID FROM Project Where " & strFilter & "))"
                    End If
            End Select
            strSQL = strSQL & ";"
            gf_ExecuteQuery(Session("cnGlobal"), strSQL)
            ' This runs after the time entry updates because it picks rows by the 'L' status and
            ' this session's BRID that they set. It sets WUD to 1 only where WUD is still null.
            strSQL = "UPDATE TimeEntry SET TimeEntry.WUD = 1 "
            strSQL &= "WHERE (TimeEntry.WUD IS NULL) "
            strSQL &= "AND (TimeEntry.TEBillStatus='L')"
            ' Here the branch tests for JET instead of SQL. Jet gets the {guid {...}} literal, and
            ' every other provider gets the braced GUID inside quotes.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSQL &= " AND (TimeEntry.BRID= {guid {" & Session("BR_SessionGUID").ToString & "}});"
            Else
                strSQL &= " AND (TimeEntry.BRID= '{" & Session("BR_SessionGUID").ToString & "}');"
            End If
            gf_ExecuteQuery(Session("cnGlobal"), strSQL)
        Catch excError As Exception
            gp_ExceptionHandler(excError, False)
        Finally
            ' The data set is disposed whether or not any step above failed.
            objDataSet.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Builds the next invoice number for a project from its prefix{number}postfix format and
    ''' returns it with the numeric part in braces. An empty project ID returns "1000" without
    ''' braces. "{1000}" is returned when the format has no brace pair or an error occurs.
    ''' </summary>
    Private Function fp_GetNextInvNo(Optional ByVal strProjID As String = "") As String
        Dim intOpen As Integer
        Dim intClose As Integer
        Dim lngNewInvNo As Long
        Dim strPrefix As String
        Dim strInvNo As String
        Dim strPostfix As String
        Dim lngFmtLen As Integer
        Dim lngLen As Integer
        Dim strPadded As String
        Dim celData As String
        Dim celData2 As String
        Dim blnFound As Boolean
        Dim celProjInvNumFormat As String
        Dim I As Int16
        Dim dr_Temp As DataRow
        Dim strFilter As String = ""
        Dim objdt_RecentData As DataTable
        Dim cnn_New As OleDbConnection
        Dim strNewInvNumber As String = "{1000}"

        If strProjID = "" Then
            Return "1000"
        Else
            ' The project ID is placed in the query with its single quotes doubled.
            strFilter = "Select UseCustomInvNum, InvPrefix, InvNum, InvPostFix from Project where ProjectID = '" & strProjID.Replace("'", "''") & "'"
        End If
        cnn_New = Session("cnGlobal")
        objdt_RecentData = gf_GetDataTable(cnn_New, strFilter, 1, 10, Session("MaximumRecords"), True)
        dr_Temp = objdt_RecentData.Rows(0)
        If dr_Temp IsNot Nothing Then
            ' Builds the format from the project's columns. For example, prefix "AB-", InvNum
            ' "0041" and an empty postfix give "AB-{0041}". The two Replace calls collapse doubled
            ' braces when InvNum already holds its own braces.
            celProjInvNumFormat = dr_Temp("InvPrefix") & "{" & dr_Temp("InvNum") & "}" & dr_Temp("InvPostfix")
            celProjInvNumFormat = celProjInvNumFormat.Replace("{{", "{")
            celProjInvNumFormat = celProjInvNumFormat.Replace("}}", "}")
            ' When every part is empty, the format is "{}", and the project ID with a default
            ' number is used instead, such as "P7-{1000}".
            If celProjInvNumFormat = "{}" Then
                celProjInvNumFormat = strProjID & "-{1000}"
            End If
        End If

        Try
            ' The text before the first "{" becomes the prefix, the text up to the next "}"
            ' becomes the number, and the remainder becomes the postfix.
            intOpen = celProjInvNumFormat.IndexOf("{")
            If intOpen >= 0 Then
                intClose = celProjInvNumFormat.IndexOf("}", intOpen)
                If intClose > 0 And intClose > intOpen Then
                    strPrefix = celProjInvNumFormat.Substring(0, intOpen)
                    strInvNo = celProjInvNumFormat.Substring(intOpen + 1, intClose - intOpen - 1)
                    strInvNo = Replace(strInvNo, "{", "")
                    strInvNo = Replace(strInvNo, "}", "")
                    strPostfix = celProjInvNumFormat.Substring(intClose + 1)
                    ' When UseCustomInvNum is -1 (the numeric value of True), the three parts come
                    ' straight from the project columns instead of from the parsed format.
                    If dr_Temp("UseCustomInvNum") = -1 Then
                        strPrefix = dr_Temp("InvPrefix") & ""
                        strInvNo = dr_Temp("InvNum")
                        strPostfix = dr_Temp("InvPostfix") & ""
                    End If

                    ' The width of the stored number sets the zero padding. The GoTo target sits
                    ' below this line, so the width is measured once and kept across retries.
                    lngFmtLen = strInvNo.Length()
2:
                    ' Each retry jumps back here with the last candidate and adds one. For
                    ' example, width 4 and "0041" give 42, which is padded to "0042". If that
                    ' number is taken, the next try gives "0043".
                    lngNewInvNo = Convert.ToInt64(strInvNo) + 1
                    strInvNo = lngNewInvNo.ToString()

                    'create a string of zeros (0) the length of the balance.
                    strPadded = ""
                    ' The number of padding zeros is the original width minus the digits of the
                    ' new number. A negative or zero result adds no zeros.
                    lngLen = lngFmtLen - strInvNo.Length
                    For I = 0 To lngLen - 1
                        strPadded &= "0"
                    Next

                    'skip this number if it has already been used
                    blnFound = False
                    celData = strPrefix & strInvNo & strPostfix
                    celData2 = strPrefix & strPadded & strInvNo & strPostfix
                    blnFound = False

                    If blnFound = False Then
                        Dim strCheck As String
                        ' Both the unpadded form ("AB-42") and the padded form ("AB-0042") are
                        ' checked, so a number already used in either form is skipped. An empty
                        ' scalar result is taken to mean the number is unused.
                        strCheck = gf_ExecuteQueryScalar("SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum ='" & celData.Replace("'", "''") & "' OR TransactionInvNum ='" & celData2.Replace("'", "''") & "';", Session("cnGlobal"))
                        If strCheck = "" Then
                            'Found an invoice number that is not being used...create a unique invoice number, the user can change it to something else.
                            strNewInvNumber = strPrefix & "{" & strPadded & strInvNo & "}" & strPostfix
                        Else
                            ' The number is taken, so the loop jumps back to try the next one.
                            blnFound = True
                            GoTo 2
                        End If
                    Else
                        GoTo 2
                    End If
                End If
            End If

        Catch exc As Exception
            gp_ExceptionHandler(exc, False)
        Finally
        End Try
        ' Returns the value set at the top unless a free number was found above.
        Return strNewInvNumber

    End Function

    ''' <summary>
    ''' Gets the grid row index from the text box's client ID, then recalculates that row's totals
    ''' before the grid totals. For example, "gridBR_ctl05_txtRetainer" gives 5, and subtracting 2
    ''' gives row 3.
    ''' </summary>
    Protected Sub txtRetainer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strID As String
        Dim intID As Integer
        strID = sender.clientid.ToString
        strID = strID.Replace("gridBR_ctl", "")
        strID = strID.Replace("_txtRetainer", "")
        intID = CInt(strID)
        intID = intID - 2
        fp_UpdateRowTotals(intID, "Retainer", False)
        fp_UpdateGridTotals()
    End Sub
    Protected Sub txtAmtNextDue_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'update row and column totals after the sbmount next due has been changed
        Dim strID As String
        Dim intID As Integer
        strID = sender.clientid.ToString
        strID = strID.Replace("gridBR_ctl", "")
        strID = strID.Replace("_txtAmtNextDue", "")
        intID = CInt(strID)
        intID = intID - 2
        ' Both recalculations are skipped when the request field named by postEventSourceID equals
        ' "UpdateBRGrid".
        If Request(postEventSourceID) <> "UpdateBRGrid" Then
            fp_UpdateRowTotals(intID, "AmtNextDue", False)
            fp_UpdateGridTotals()
        End If

    End Sub

End Class
