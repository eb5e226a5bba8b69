Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.HttpContext
Imports System.Drawing
Imports System.Data
Imports System.Data.OleDb


Partial Public Class InvReview
    Inherits BasePage

#Region "functions"
    ''' <summary>
    ''' Reverses or voids one posted invoice and returns True only if every step runs without an
    ''' exception. It refuses when any row with this invoice number carries a PayID. Otherwise it
    ''' builds a filter for the affected transaction rows and, when voiding, archives them first. It
    ''' then deletes them, unlinks the billed items, relabels the project notes and, for a reversal,
    ''' rolls back the invoice numbering.
    ''' </summary>
    Private Function ff_Reverse(ByVal CheckPayment As Integer, ByVal InvNum As String, ByVal TransactionID As String, _
                                ByVal Joint As Boolean, ByVal IsManualInv As Boolean, ByVal ProjectID As String, ByVal IsVoid As Boolean, Optional ByVal isLateFeeInvoice As Boolean = False, Optional ByVal index As Integer = 0) As Boolean

        ' One reader serves both the payment check and the joint-invoice scan, and the outer
        ' Finally closes it again.
        Dim reader As IDataReader = Nothing
        Dim rtnVal As Boolean = True
        Dim Filter As String = String.Empty
        Dim sSQL As String
        Dim TID As String = String.Empty
        Dim sProjId As String = String.Empty
        sSQL = String.Empty
        Try

            ' Set to False first so that every Exit Function and Exit Try below returns False.
            ff_Reverse = False
            sSQL = "SELECT TransactionTable.PayID FROM TRansactionTable "
            ' On the SQL provider, PayID is converted to VARCHAR before it is compared with the
            ' empty string. Other providers compare the column directly.
            If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                sSQL += " WHERE ((CONVERT(VARCHAR(40),TransactionTable.PayID) <> '')" & _
                        " AND (TransactionTable.PayID Is Not Null) "
            Else
                sSQL += " WHERE ((TransactionTable.PayID <> '')" & _
                        " AND (TransactionTable.PayID Is Not Null) "
            End If
            ' Apostrophes are doubled so the value stays inside the literal, e.g. O'Neil becomes
            ' O''Neil.
            sSQL += " AND (TransactionTable.TransactionInvNum = '" & InvNum.Trim().Replace("'", "''") & "'));"
            Dim IsPaymentFound As Boolean = False
            Try
                reader = gf_ExecuteReader(sSQL, _
                                          CType(Session("cnGlobal"), OleDbConnection))

                ' One row is enough to block the reversal. The invoice number is appended to
                ' ViewState("IR_paymentMsg") with a literal \n separator, so the message collects
                ' every blocked invoice.
                If reader.Read Then
                    ViewState("IR_paymentMsg") += InvNum.Trim & "\n"
                    IsPaymentFound = True
                End If

            Catch ex As Exception
                ' A failed query is reported but not rethrown, and IsPaymentFound stays False, so
                ' the reversal continues.
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(reader)
            End Try


            ' A paid invoice leaves every table untouched and returns False.
            If (IsPaymentFound) Then
                ff_Reverse = False
                Exit Function
            End If

            Dim uTID As String = ""
            Dim boolUsedWUD As Boolean = False
            Dim strUsedWUD As String

            ' For a single invoice, both Filter and TID target the one TransactionID, wrapped in
            ' braces. UsedWUD is read only from that row.
            If Joint = False Then
                Filter = " (TransactionID = '{" & TransactionID.Trim & "}')"
                TID = " WHERE (TransactionTable.TransactionID = '{" & TransactionID.Trim & "}') "
                uTID = TransactionID.Trim
                uTID = uTID.Replace("{", "")
                uTID = uTID.Replace("}", "")
                ' The SQL provider compares against a quoted braced string. Other providers use
                ' the {guid {...}} literal form.
                If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                    strUsedWUD = "SELECT UsedWUD FROM TransactionTable WHERE TransactionID = '{" & TransactionID.Trim & "}';"
                Else
                    strUsedWUD = "SELECT UsedWUD FROM TransactionTable WHERE TransactionID = {guid {" & TransactionID.Trim & "}};"
                End If
                strUsedWUD = gf_ExecuteQueryScalar(strUsedWUD, CType(Session("cnGlobal"), OleDbConnection))
                ' An empty scalar result leaves boolUsedWUD False.
                If strUsedWUD <> "" Then boolUsedWUD = CBool(strUsedWUD)
            Else
                If Joint = True Then
                    ' For a joint invoice, every row sharing the invoice number joins Filter as an
                    ' OR chain. For example, rows A and B give "(TransactionID = '{A}') OR
                    ' (TransactionID = '{B}')".
                    sSQL = "SELECT TransactionTable.TransactionID, UsedWUD FROM TransactionTable WHERE TransactionInvNum = '" & InvNum.Trim.Replace("'", "''") & "';"
                    Try
                        reader = gf_ExecuteReader(sSQL, _
                                                  CType(Session("cnGlobal"), OleDbConnection))

                        Do While reader.Read()

                            If Filter <> "" Then Filter = Filter & " OR "
                            Filter = Filter & _
                                    "(TransactionID = '{" & reader("TransactionID").ToString & "}')"
                            ' Once any row reports UsedWUD as true, later rows cannot reset it.
                            If boolUsedWUD = False Then
                                If IsDBNull(reader("UsedWUD")) = False Then
                                    boolUsedWUD = CBool(reader("UsedWUD"))
                                End If
                            End If
                        Loop

                    Catch ex As Exception
                        gp_ExceptionHandler(ex, False, "")
                    Finally
                        gp_CloseReader(reader)
                    End Try

                    ' The joint WHERE clause is limited to rows whose PayID is null, while Filter
                    ' names every row read above.
                    TID = " WHERE (TransactionTable.TransactionInvNum = '" & Trim(InvNum).Replace("'", "''") & "' "
                    TID += " AND (TransactionTable.PayID is Null))"


                End If
            End If

            'Void
            If (IsVoid = True) Then
                ' Voiding looks at the grid's SelectedItem. A row not yet marked void is copied
                ' into TransactionArchive and its LastUpdated is stamped. A row already marked
                ' void leaves through Exit Try and returns False.
                If Not CType(gridIR.SelectedItem.FindControl("chkIsVoid"), CheckBox).Checked Then
                    ' If the archive copy fails, nothing is deleted and the function returns
                    ' False.
                    If Not ff_CopyInvoice(TID) Then Exit Try
                    ' LastUpdated is written as an ISO date string on the SQL provider and as a
                    ' decimal date value otherwise.
                    If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE TransactionArchive SET LastUpdated='" & gf_ConvertDateToISOFormat(Date.UtcNow) & "' WHERE TransactionInvNum = '" & InvNum.Trim.Replace("'", "''") & "';")
                    Else
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE TransactionArchive SET LastUpdated=" & gf_GetDecimalDate(Date.UtcNow) & " WHERE TransactionInvNum = '" & InvNum.Trim.Replace("'", "''") & "';")
                    End If
                Else
                    Exit Try
                End If

            End If

            'Do Deletes
            sSQL = "DELETE FROM TransactionTable "
            ' TID supplies the WHERE clause, so this deletes either the one transaction or every
            ' unpaid row of the joint invoice.
            sSQL = sSQL & TID & ";"

            ' When the row at index is marked void, its rows live in TransactionArchive. Replacing
            ' every occurrence of the table name also rewrites the qualified column in TID, e.g.
            ' "DELETE FROM TransactionArchive WHERE (TransactionArchive.TransactionID = '{X}') ;".
            ' Billing, expense and time items are not reset on this path.
            If (CType(gridIR.Items(index).FindControl("chkIsVoid"), CheckBox).Checked = True) Then
                sSQL = sSQL.Replace("TransactionTable", "TransactionArchive")
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
                If IsManualInv = True Then
                    sSQL = "DELETE FROM ManInvDetail  WHERE " & Filter & ";"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
                End If
                If Joint = True Then
                    ' The history record for a joint invoice uses the literal "Joint" with the
                    ' invoice number. A single invoice uses its TransactionID twice.
                    gp_ChangeIDHistoryAddRecord(1, "TransactionArchive", "Joint", InvNum, CStr(Session("gs_Userid")))
                Else
                    gp_ChangeIDHistoryAddRecord(1, "TransactionArchive", TransactionID.Trim, TransactionID.Trim, CStr(Session("gs_Userid")))
                End If
            Else
                Dim dtJointInv As DataTable = Nothing
                If (Joint = True) Then
                    ' The joint TransactionIDs must be read before the DELETE below removes their
                    ' rows, because they are needed for the AR detail cleanup afterwards.
                    Dim strSQLJointInv As String = "SELECT TransactionID FROM TransactionTable WHERE TransactionInvNum ='" & InvNum.Replace("'", "''") & "' AND PayID IS NULL;"
                    dtJointInv = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strSQLJointInv, True)
                End If
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
                'delete the associated ARTranasctionDetail records also
                If (Joint = True) Then
                    ' dtJointInv is filled only when Joint is True, and this access sits under the
                    ' same condition.
                    If dtJointInv.Rows.Count > 0 Then
                        For Each row As DataRow In dtJointInv.Rows
                            gp_DeleteARTransactionDetail(Convert.ToString(row.Item("TransactionID")))
                        Next
                    End If
                    gp_ChangeIDHistoryAddRecord(1, "TransactionTable", "Joint", InvNum, CStr(Session("gs_Userid")))
                Else
                    gp_DeleteARTransactionDetail(TransactionID)
                    gp_ChangeIDHistoryAddRecord(1, "TransactionTable", TransactionID.Trim, TransactionID.Trim, CStr(Session("gs_Userid")))
                End If


                'do deletes for ManInvDetail
                If (IsManualInv = True) Then
                    ' Filter covers every row of a joint invoice, so all of their manual detail
                    ' lines are removed.
                    sSQL = "DELETE FROM ManInvDetail  WHERE " & Filter & ";"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
                End If

                'Delete RecurringSchedules before reversing
                If Session("IsVoidInv") = False Then
                    sSQL = "DELETE FROM RecurringSchedules WHERE TransactionID="
                    If Session("gs_DataProvider").ToString().Trim.ToUpper() = "SQL" Then
                        sSQL = sSQL & "'{" & TransactionID.Trim & "}';"
                    Else
                        sSQL = sSQL & "{guid {" & TransactionID.Trim & "}};"
                    End If
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
                End If

                'reverse billing schedule items
                If isLateFeeInvoice = False Then
                    sSQL = "UPDATE BillingScheduleDetail "
                    sSQL = sSQL & " SET TransactionID = Null, BSDStatus = Null "
                    sSQL = sSQL & " WHERE (" & Filter & ");"

                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
                End If

                'reverse expense items
                If isLateFeeInvoice = False Then
                    ' Expense items are marked unbilled ('N') and unlinked. This is also skipped
                    ' for late-fee invoices.
                    sSQL = "UPDATE ExpenseLog "
                    sSQL = sSQL & " SET ELBilled = 'N', TransactionID = Null "
                    sSQL = sSQL & " WHERE (" & Filter & ");"

                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
                End If

                'reverse detail items
                If isLateFeeInvoice = False Then
                    ' Time entries go back to status 'N'. WUD=1 is added only when the
                    ' FRMINVREV_REVERSE_WUD setting (default "0") is true and no transaction row
                    ' had UsedWUD set.
                    sSQL = "UPDATE TimeEntry "
                    sSQL = sSQL & " SET TEBillStatus = 'N', TransactionID = NULL "
                    If CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMINVREV_REVERSE_WUD", "0", False, "")) And boolUsedWUD = False Then
                        sSQL = sSQL & ",WUD=1 "
                    End If
                    sSQL = sSQL & " WHERE (" & Filter & ");"

                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
                End If

            End If


            ' Link entries in the Project Notes section to null associated transaction
            'when transaction reversed
            sSQL = "UPDATE ProjectJournal Set LinkID='REV-" & InvNum.Trim().Replace("'", "''") & "' WHERE LinkID='" & InvNum.Replace("'", "''") & "'"

            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)

            ' For a joint invoice, ProjectID is replaced by the project whose prefix, number and
            ' postfix, joined together, equal the invoice number. Null parts count as empty
            ' strings through COALESCE or IIF.
            If Joint = True Then
                sSQL = "SELECT ProjectID FROM Project WHERE ("
                If Session("gs_DataProvider").ToString().Trim.ToUpper() = "SQL" Then
                    sSQL += "COALESCE(InvPrefix, '') + COALESCE(InvNum,'') + COALESCE(InvPostFix,'')"
                Else
                    sSQL += "IIF(InvPrefix = NULL ,'',InvPrefix) & IIF(InvNum = NULL ,'',InvNum) & IIF(InvPostFix = NULL ,'',InvPostFix)"
                End If
                sSQL += ")='" & InvNum.Replace("'", "''") & "'"
                ProjectID = gf_ExecuteQueryScalar(sSQL, CType(Session("cnGlobal"), OleDbConnection))
            End If

            Dim rProject As DataTable

            Dim bycustom As Boolean = False
            ' The project row decides whether the numbering rollback uses the project's own
            ' counter or the global one.
            rProject = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT UseCustomInvNum, InvPrefix, InvNum, InvPostFix FROM Project WHERE ProjectID='" & ProjectID & "'", _
                                           0, 10, CInt(Session("MaximumRecords")), True)
            ' Voids keep the numbering as it is, and only reversals roll it back.
            If IsVoid = False Then
                ' The project counter is used only when UseCustomInvNum equals -1 and this invoice
                ' number equals the project's current prefix, number and postfix.
                If rProject.Rows.Count > 0 AndAlso _
                    rProject.Rows(0)("UseCustomInvNum") = -1 AndAlso _
                    InvNum.Trim = (rProject.Rows(0)("InvPrefix").ToString.Trim + rProject.Rows(0)("InvNum").ToString.Trim + rProject.Rows(0)("InvPostFix").ToString.Trim) Then

                    bycustom = True
                End If

                'Adjust NextInvoice Number 
                If bycustom Then
                    ' The number is decremented with its width kept. For example, InvNum "0042"
                    ' gives CLng 42 - 1 = 41, formatted with "0000" as "0041".
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), _
                                  "UPDATE Project SET InvNum = '" & Format(CLng(rProject.Rows(0)("InvNum")) - 1, New String("0"c, rProject.Rows(0)("InvNum").ToString.Trim.Length)) & "' WHERE ProjectID = '" & ProjectID.Trim & "';")
                Else
                    ' Otherwise the session's LastInvNum is compared case-insensitively with its
                    ' braces stripped. gf_AutoIncrement runs only when it matches this invoice.
                    Dim strLastInvNum As String = Replace(Replace(Session("LastInvNum").ToString(), "{", ""), "}", "")
                    If strLastInvNum.ToUpper = InvNum.ToUpper Then
                        gf_AutoIncrement(Session, CStr(Session("LastInvNum")), "LastInvNum", True, "INV")
                    End If
                End If

            End If

            ' True is set before logging, so an exception from WriteToEventLogFile is reported but
            ' the result stays True.
            ff_Reverse = True
            ' The log records "Voided" or "Reverse", depending on IsVoid.
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Invoice Review", IIf(IsVoid, "Voided", "Reverse"), InvNum.Trim)

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(reader)
        End Try

    End Function

    ''' <summary>
    ''' Appends the TransactionTable rows matched by ls_filter, which must be a full WHERE clause or
    ''' empty, to TransactionArchive through INSERT ... SELECT *. The two tables therefore need
    ''' matching column order. Any exception is reported and the function returns False.
    ''' </summary>
    Private Function ff_CopyInvoice(ByVal ls_filter As String) As Boolean
        Dim sSQL As String
        Try
            sSQL = "Insert into TransactionArchive " & _
                          " SELECT * FROM TransactionTable " & ls_filter & ";"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
            Return True
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Posts or finalises every checked grid row. An already numbered invoice gets send-bill flag
    ''' 'B' and its custom fields. A draft, whose number starts with "&lt;", receives a real invoice
    ''' number, and its transactions are pushed to AR in batches. Each row may produce a PDF and an
    ''' alert, and the grid is reloaded and recoloured at the end.
    ''' </summary>
    Private Sub fp_MarkPrinted()

        Dim SQL As String = String.Empty
        Dim LinkWhere As String = String.Empty
        Dim bDO As String = String.Empty

        Const IsDraft As Boolean = True


        Dim Joint As Boolean
        Dim sRow() As DataRow
        Dim dt As DataTable
        Dim bConvertDraft As Boolean

        Dim nslbIR As ArrayList
        Dim InvSendBill As String = ""
        Dim Inv1 As String = ""
        Dim Post As Boolean = False

        ' Processing needs a selected grid item, even though the rows acted on are the ones whose
        ' chkSelected box is checked.
        If gridIR.SelectedIndex < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Invoice Review','Nothing selected.'); </script>")
            Exit Sub
        End If

        ' The validator is created on first use. A validation failure stops before any row is
        ' updated.
        If objCustomUIIR Is Nothing Then
            objCustomUIIR = New clsCustomFields
        End If

        If objCustomUIIR.ValidateOtherFieldsForTypes(Me.Page) = False Then
            Exit Sub
        End If

        Dim txtTID As String = ""

        Post = False
        ' Session("dtIR") holds the grid's data, and each grid row finds its data row by matching
        ' cell 27 against the Row column.
        dt = CType(Session("dtIR"), DataTable)

        nslbIR = New ArrayList

        bConvertDraft = True

        Dim row As Integer = 0
        For row = 0 To gridIR.Items.Count - 1
            If CType(gridIR.Items(row).FindControl("chkSelected"), CheckBox).Checked = True Then

                sRow = dt.Select("Row=" & gridIR.Items(row).Cells(27).Text)

                ' Appending "" turns DBNull values into empty strings.
                InvSendBill = sRow(0).Item("TransactionInvSendBill") & ""
                Inv1 = sRow(0).Item("Inv#") & ""
                txtTID = sRow(0).Item("TransactionID") & ""
                Joint = sRow(0).Item("TransactionJointInv") & ""

                If (Inv1.StartsWith("<")) Then
                    bConvertDraft = True
                Else
                    bConvertDraft = False
                End If
                Dim iIsDraft As Int16 = 0

                If bConvertDraft = False Then
                    ' LinkWhere targets either the one transaction or every unpaid row of the
                    ' joint invoice.
                    If Joint = False Then
                        LinkWhere = " WHERE (TransactionTable.TransactionID = '{" & txtTID & "}') "
                    Else
                        If Joint = True Then
                            LinkWhere = " WHERE (TransactionTable.TransactionInvNum = '" & Inv1.Trim.Replace("'", "''") & "' "
                            LinkWhere += " AND (TransactionTable.PayID is Null)) "

                        End If
                    End If

                    SQL = "UPDATE TransactionTable "
                    SQL += "SET TransactionTable.TransactionInvSendBillFlag = 'B' "

                    '#80 Adding custom fields
                    SQL += ",TransactionTable.Other1='" & CType(gridIR.Items(row).FindControl("txtOther1"), TextBox).Text.Trim().Replace("'", "''") & "'"
                    SQL += ",TransactionTable.Other2='" & CType(gridIR.Items(row).FindControl("txtOther2"), TextBox).Text.Trim().Replace("'", "''") & "'"
                    SQL += ",TransactionTable.Other3='" & CType(gridIR.Items(row).FindControl("txtOther3"), TextBox).Text.Trim().Replace("'", "''") & "'"
                    SQL += ",TransactionTable.Other4='" & CType(gridIR.Items(row).FindControl("txtOther4"), TextBox).Text.Trim().Replace("'", "''") & "'"
                    SQL += ",TransactionTable.Other5='" & CType(gridIR.Items(row).FindControl("txtOther5"), TextBox).Text.Trim().Replace("'", "''") & "'"


                    SQL += LinkWhere & ";"

                    ' Rows already flagged 'B' are not updated, and iIsDraft stays 0, so they get
                    ' no PDF or message.
                    If InvSendBill <> "B" Then
                        Post = True
                        ' The return value of gf_ExecuteQuery is kept, and the test for > 0 below
                        ' gates the PDF and the message.
                        iIsDraft = gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), SQL)
                    Else
                        Post = False
                    End If

                Else
                    Dim bCustomDraftInvNum As Boolean = False

                    If CType(gridIR.Items(row).FindControl("chkSelected"), CheckBox).Checked Then
                        ' Cell 40 may hold a user-supplied draft number, and "&nbsp;" counts as
                        ' empty. Missing brackets are added, e.g. D7 becomes <D7>. The number is
                        ' used only if no transaction already carries it.
                        If (gridIR.Items(row).Cells(40).Text.Replace("&nbsp;", "") <> "") Then
                            bDO = gridIR.Items(row).Cells(40).Text
                            If Not bDO.Contains("<") Then bDO = "<" & bDO
                            If Not bDO.Contains(">") Then bDO = bDO & ">"
                            bCustomDraftInvNum = ff_CanUseCustomDraftInvoiceNum(bDO)
                        End If
                    End If

                    ' Without a usable custom number, the next number comes from
                    ' ff_funGetNextInvNo for the project, with its braces stripped.
                    If Not bCustomDraftInvNum Then
                        bDO = ff_funGetNextInvNo(sRow(0).Item("Project ID"))
                        bDO = Replace(Replace(bDO, "{", ""), "}", "")
                    End If

                    Dim ReferenceNumber As String = gf_GETReferenceNum(bDO) & ""
                    Dim RFNumber As String = gf_GetRFNumber(bDO) & ""

                    ' IsDraft is cleared, and rows are matched by the old draft number, so every
                    ' row of a joint draft is renamed together.
                    SQL = "UPDATE TransactionTable SET TransactionInvNum = '" & bDO.Replace("'", "''") & "', IsDraft = 0 "

                    '#80 Adding custom fields
                    If CType(gridIR.Items(row).FindControl("txtOther1"), TextBox).Text.Trim() <> String.Empty Then
                        SQL += ",TransactionTable.Other1='" & CType(gridIR.Items(row).FindControl("txtOther1"), TextBox).Text.Trim().Replace("'", "''") & "'"
                    End If
                    If CType(gridIR.Items(row).FindControl("txtOther2"), TextBox).Text.Trim() <> String.Empty Then
                        SQL += ",TransactionTable.Other2='" & CType(gridIR.Items(row).FindControl("txtOther2"), TextBox).Text.Trim().Replace("'", "''") & "'"
                    End If
                    If CType(gridIR.Items(row).FindControl("txtOther3"), TextBox).Text.Trim() <> String.Empty Then
                        SQL += ",TransactionTable.Other3='" & CType(gridIR.Items(row).FindControl("txtOther3"), TextBox).Text.Trim().Replace("'", "''") & "'"
                    End If
                    If CType(gridIR.Items(row).FindControl("txtOther4"), TextBox).Text.Trim() <> String.Empty Then
                        SQL += ",TransactionTable.Other4='" & CType(gridIR.Items(row).FindControl("txtOther4"), TextBox).Text.Trim().Replace("'", "''") & "'"
                    End If
                    If CType(gridIR.Items(row).FindControl("txtOther5"), TextBox).Text.Trim() <> String.Empty Then
                        SQL += ",TransactionTable.Other5='" & CType(gridIR.Items(row).FindControl("txtOther5"), TextBox).Text.Trim().Replace("'", "''") & "'"
                    End If

                    ' The reference and RF numbers are derived from the new invoice number.
                    SQL += ",ReferenceNum='" & ReferenceNumber.Replace("'", "''") & "', RFNumber='" & RFNumber.Replace("'", "''") & "' WHERE "

                    SQL = SQL & "TransactionInvNum = '" & Inv1.Replace("'", "''") & "';"

                    iIsDraft = gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), SQL)

                    ' Attachments and workflow items of entry type 9 are moved from the draft
                    ' number to the new number so they stay linked to the invoice.
                    SQL = "UPDATE LinkedFiles SET LinkedRecordID=" & gf_GetFileLinkedRecordIDFormat(FileAttachmentEntryType.Invoice, bDO) & " "
                    SQL = SQL & "WHERE LinkedRecordID=" & gf_GetFileLinkedRecordIDFormat(FileAttachmentEntryType.Invoice, Inv1) & "  AND EntryType = 9;"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), SQL)
                    SQL = "UPDATE WorkFlow SET LinkedRecordID = '" & bDO.Replace("'", "''") & "' "
                    SQL = SQL & "WHERE LinkedRecordID = '" & Inv1.Replace("'", "''") & "' AND EntryType = 9;"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), SQL)

                    'showing job id in invoice window for joint invoices instead of "Join Inv" text
                    ' newly updated record contains joint invoice so do something extra
                    If String.Compare(sRow(0).Item("Project ID") & "", "JOINT INV", StringComparison.OrdinalIgnoreCase) = 0 Then
                        Dim dtJointInv As DataTable
                        Dim strSQLJointInv As String = "SELECT TransactionID FROM TransactionTable WHERE TransactionInvNum ='" & bDO.Replace("'", "''") & "' AND PayID IS NULL;"
                        dtJointInv = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strSQLJointInv, True)
                        If dtJointInv.Rows.Count > 0 Then
                            For Each row1 As DataRow In dtJointInv.Rows
                                nslbIR.Add(Convert.ToString(row1.Item("TransactionID")))
                            Next
                        End If

                    Else
                        nslbIR.Add(Convert.ToString(sRow(0).Item("TransactionID") & ""))
                    End If

                End If

                ' IDs are sent to AR in chunks of at most 100. For example, 250 IDs give calls
                ' with 100, 100 and 50. The list is cleared after each call, so InsertRange at 0
                ' always starts empty.
                Dim LinksUpdate As ArrayList = New ArrayList()
                Dim maxList As Integer = 100
                For indexLU As Integer = 0 To nslbIR.Count - 1 Step maxList
                    If indexLU + maxList < nslbIR.Count Then
                        LinksUpdate.InsertRange(0, nslbIR.GetRange(indexLU, maxList))
                    Else
                        LinksUpdate.InsertRange(0, nslbIR.GetRange(indexLU, nslbIR.Count - indexLU))
                    End If
                    gp_InsertInvoicesIntoAR("", False, LinksUpdate)
                    LinksUpdate.Clear()
                Next
                LinksUpdate.Clear()
                LinksUpdate = Nothing
                ' The list is cleared so the next checked row starts with no IDs from this one.
                nslbIR.Clear()

                ' The PDF is created per row, only when the update touched rows, the session mode
                ' is not HOST and the hidden flag is "true".
                If (iIsDraft > 0 AndAlso HttpContext.Current.Session("Mode") & "" <> "HOST") AndAlso Hdn_ConvertToPdfFlag.Value = "true" Then
                    fp_EmailInvoices_OrCreatePDF(True, "No Preview", "PDF")
                End If
                Dim msg As String = String.Empty
                If (iIsDraft > 0) Then
                    If (Post = True) Then
                        msg = "Selected Invoice(s) was successfully posted."

                    End If
                End If

                Dim ssRFLink As String

                ' In HOST mode no alert is shown. Backslashes in the folder path are doubled for
                ' the script string.
                If HttpContext.Current.Session("Mode") & "" <> "HOST" Then
                    If Hdn_ConvertToPdfFlag.Value = "true" Then
                        ssRFLink = gf_GetReportExportsPhysicalFolderPath(False)
                        msg = msg & "\n" & "PDF copy of your posted invoice(s) has been copied to the server location shown below."
                        msg = msg & "\n\n" & ssRFLink.ToString().Replace("\", "\\")
                    End If
                    If (Post = True) Then
                        Alert.Show(msg, "AlertInvoicePosted", False, "", Me.Page.Title)
                    End If
                End If

            End If
        Next

        ' The grid is refreshed once, after every checked row has been processed.
        fp_RetrieveInvoices(False)
        fp_ApplyColorCode()

    End Sub

    ''' <summary>
    ''' Returns True when no transaction already uses the given number. Val turns a nonzero count
    ''' into True, which blocks the number, and an empty result gives 0. An exception is reported
    ''' and the function returns its default, False.
    ''' </summary>
    Private Function ff_CanUseCustomDraftInvoiceNum(ByVal pCustomDraftInvNum As String) As Boolean

        Try

            Dim strSQL As String = "SELECT COUNT(TransactionID) " & _
                                    " FROM TransactionTable WHERE TransactionInvNum='" + pCustomDraftInvNum.Replace("'", "''") + "';"
            If Val(gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection)) & "") Then
                Return False
            End If

            Return True

        Catch ex As Exception

            gp_ExceptionHandler(ex, False, "")

        End Try

    End Function

#End Region


End Class
