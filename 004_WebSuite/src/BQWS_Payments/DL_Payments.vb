Imports System.Data.OleDb
Imports System.Text
Imports System.Web

Namespace BQWS_Payments
''' <summary>
''' Data-access class for payments: it inserts payment, transaction, retainer, archive and
''' disbursement rows through OleDb, taking its input from m_ fields such as m_PayID, m_ProjectID,
''' the amounts, the pay method and the dates. Most connections come from the session key
''' "cnGlobal". Several methods leave results in shared fields (currency settings, invoice client,
''' retainer split) that a later call reads, so call order matters; for example, CheckRetainer must
''' run before Save for pay method 10.
''' </summary>
Public Class DL_Payments : Inherits DL_Payment_Variables

    ''' <summary>
    ''' Last value returned by GetRetainerPaymentApplied; only that method writes it.
    ''' </summary>
    Private m_TransactionPayAmtApplied As Double = 0.0
    ''' <summary>
    ''' Shared SQL buffer that many methods overwrite in turn. GetRetainerPaymentApplied and
    ''' UpdateProjectTableForRetainer reset it when they finish, so no method may rely on a value
    ''' another one left here.
    ''' </summary>
    Private m_Query As String = String.Empty
    ''' <summary>
    ''' Chooses the WHERE clause in GetRetainerPaymentApplied. It starts as Client, which matches
    ''' rows by client ID or by project ID.
    ''' </summary>
    Private m_ViewBy As BQENUMS.BQWS_ViewBY = BQENUMS.BQWS_ViewBY.Client
    ''' <summary>
    ''' Connection used by the data adapters in this class (schema load, copies, payment inserts,
    ''' invoice lookups). The constructor replaces this default instance with the caller's
    ''' connection or with one built from the session.
    ''' </summary>
    Private m_OledbConnection As New OleDbConnection
    ''' <summary>
    ''' Text command bound to the same connection in the constructor. UpdateProjectTableForRetainer
    ''' borrows it as its phase select and clears its text and parameters afterwards, so it carries
    ''' nothing between calls.
    ''' </summary>
    Private m_OledbCommand As OleDbCommand
    Private m_DeletePayment As Boolean = False
    ''' <summary>
    ''' Currency format as symbol, separator and decimal joined by "|", e.g. "$|,|.". GetInvDetails
    ''' or GetCurrencyMultiplier_Format fills it, and it is copied into each new transaction row.
    ''' </summary>
    Private m_CurrencyDataFormat As String = String.Empty
    ''' <summary>
    ''' Currency multiplier copied into new transaction rows. GetInvDetails takes it from the
    ''' invoice row; GetCurrencyMultiplier_Format takes it from the currency table, with 1 as the
    ''' default.
    ''' </summary>
    Private m_CurrentMultiplier As Short = 0

    ''' <summary>
    ''' Zero-row TransactionTable layout loaded in the constructor. Save and
    ''' SaveRetainerTransactionTable add rows here and push them with da_Transaction. After each
    ''' Update the inserted rows are accepted as unchanged, so a later Update does not send them
    ''' again.
    ''' </summary>
    Dim m_dt_Transaction As New DataTable
    Dim da_Transaction As OleDbDataAdapter
    ''' <summary>
    ''' Builder that supplies da_Transaction's INSERT. UpdateProjectTableForRetainer reassigns this
    ''' field to a builder for its own project adapter.
    ''' </summary>
    Dim cb_Transaction As OleDbCommandBuilder
    Private m_ConnStr As String = String.Empty
    ''' <summary>
    ''' Text set by DeleteP after its deletes and exposed through ReturnMessage.
    ''' </summary>
    Private _rtnMessage As String = String.Empty
    ''' <summary>
    ''' Created fresh inside CheckRetainer and UpdateProjectTableForRetainer; CheckRetainer sets it
    ''' back to Nothing when it finishes.
    ''' </summary>
    Private obj_BL_Payment As BQENUMS.BL_Payments
    ''' <summary>
    ''' Client ID of the invoice's original transaction row, loaded by either GetInvDetails
    ''' overload. Save and SaveRetainerTransactionTable use it when no client is set.
    ''' </summary>
    Private _InvClientID As String = String.Empty

    ''' <summary>
    ''' Only GetRetainerPaymentApplied reads this value, so set it before that call.
    ''' </summary>
    Public WriteOnly Property ViewBy() As BQENUMS.BQWS_ViewBY
        Set(ByVal value As BQENUMS.BQWS_ViewBY)
            Me.m_ViewBy = value
        End Set
    End Property

    Public ReadOnly Property ReturnMessage() As String
        Get
            Return _rtnMessage
        End Get
    End Property

    ''' <summary>
    ''' Filled only after Save or SaveRetainerTransactionTable has run an invoice lookup; until then
    ''' it is the empty string.
    ''' </summary>
    Public ReadOnly Property GetInvoiceClientID() As String
        Get
            Return _InvClientID
        End Get
    End Property

    ''' <summary>
    ''' When no connection is passed, a new one is built from the session connection string. The
    ''' constructor also reads the TransactionTable layout from the database, so the connection
    ''' string must work at construction time, and a failure there surfaces from New itself.
    ''' </summary>
    Sub New(ByVal Connection As OleDbConnection, Optional ByVal pGetSchema As Boolean = False)

        If Connection Is Nothing Then
            Connection = New OleDbConnection
            Connection.ConnectionString = HttpContext.Current.Session("gs_ConnectString")
        End If
        Me.m_OledbConnection = Connection
        If Me.m_OledbCommand Is Nothing Then
            Me.m_OledbCommand = New OleDbCommand
        End If

        Me.m_OledbCommand.CommandType = CommandType.Text
        Me.m_OledbCommand.Connection = Connection

        ' Must run here: Save and SaveRetainerTransactionTable call NewRow on m_dt_Transaction and
        ' rely on the columns and INSERT command this call prepares.
        Me.GetTransactionTableSchema()
        If pGetSchema Then
            Me.m_OledbCommand.Connection = Me.m_OledbConnection
        End If

    End Sub

    ''' <summary>
    ''' Reads the amount applied on the previous payment's retainer rows, which are the
    ''' TransactionTable rows with invoice number '0' (the value SaveRetainerTransactionTable
    ''' writes). Project view matches only the project; client view matches either the client or the
    ''' project. IDs pass through gf_CleanString before going into the SQL text, and m_PrevPayID is
    ''' inserted unquoted.
    ''' </summary>
    Public Function GetRetainerPaymentApplied() As Double
        If m_ViewBy = BQENUMS.BQWS_ViewBY.Project Then
            m_Query = "SELECT  (TransactionTable.TransactionPayAmtApplied) " & _
                      "FROM TransactionTable, Payment " & _
                      "WHERE ((TransactionTable.ProjectID='" & gf_CleanString(Me.m_ProjectID) & _
                      "') And(TransactionTable.PayID= " & Me.m_PrevPayID.ToString & ") And (TransactionTable.TransactionInvNum='0'))"
        ElseIf m_ViewBy = BQENUMS.BQWS_ViewBY.Client Then
            m_Query = "SELECT  (TransactionTable.TransactionPayAmtApplied) " & _
                      "FROM TransactionTable, Payment " & _
                      "WHERE (((TransactionTable.ClientID='" & gf_CleanString(Me.m_ClientID) & _
                      "') OR (TransactionTable.ProjectID='" & gf_CleanString(Me.m_ProjectID) & _
                      "')) And (TransactionTable.PayID=" & Me.m_PrevPayID.ToString & ") And (TransactionTable.TransactionInvNum='0'))"
        End If

        ' If the query throws, the handler logs it and the function falls through to its implicit
        ' default, returning 0.
        Try

            m_TransactionPayAmtApplied = gf_ExecuteQueryScalar(m_Query, _
                                    CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "Double")

            Return m_TransactionPayAmtApplied

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        Finally
            ' Clears the shared buffer whether or not the query succeeded.
            m_Query = Nothing

        End Try
    End Function

    ''' <summary>
    ''' IsVoid "0" removes a live payment from Payment and TransactionTable, and "1" removes a
    ''' voided one from PaymentArchive and TransactionArchive. Any other value deletes neither,
    ''' though linked files are still removed when not in edit mode. Edit mode keeps the LinkedFiles
    ''' rows whose record ID equals the pay ID.
    ''' </summary>
    Public Sub DeleteP(Optional ByVal OperationDone As String = "Deleted", Optional ByVal IsVoid As String = "0", Optional ByVal isEditmode As Boolean = False)
        Try
            If IsVoid = "0" Then
                m_Query = "DELETE FROM Payment WHERE Payment.PayID =" & m_PrevPayID
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), m_Query)

                ' Passed to gp_DeleteARTransactionDetails as a query selecting the payment's
                ' transaction IDs. It must therefore run before the TransactionTable rows are
                ' deleted below; afterwards the select would find nothing.
                Dim sqlStr As String = "SELECT TransactionID FROM TransactionTable WHERE " & _
                                        " PayID=" & Me.m_PrevPayID.ToString

                Call gp_DeleteARTransactionDetails(sqlStr)

                m_Query = "DELETE FROM TransactionTable WHERE TransactionTable.PayID =" & m_PrevPayID
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), m_Query)

                ' With the default argument this reads "Payment Deleted successfully.". It is set
                ' before the history record is added.
                _rtnMessage = "Payment " & OperationDone & " successfully."

                ' Logs the payment ID in the change history under table name "Payment"; the
                ' archive branch logs "PaymentArchive" instead.
                gp_ChangeIDHistoryAddRecord(1, "Payment", m_PrevPayID, m_PrevPayID, HttpContext.Current.Session("gs_Userid"))

            ElseIf IsVoid = "1" Then
                m_Query = "DELETE FROM PaymentArchive WHERE PaymentArchive.PayID =" & m_PrevPayID
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), m_Query)

                ' Same ordering rule as the live branch: this select reads TransactionArchive, so
                ' the detail cleanup runs before those rows are deleted.
                Dim sqlStr As String = "SELECT TransactionID FROM TransactionArchive WHERE " & _
                                        "PayID=" & Me.m_PrevPayID.ToString

                Call gp_DeleteARTransactionDetails(sqlStr)

                m_Query = "DELETE FROM TransactionArchive WHERE TransactionArchive.PayID =" & m_PrevPayID
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), m_Query)

                _rtnMessage = "Payment " & OperationDone & " successfully."

                gp_ChangeIDHistoryAddRecord(1, "PaymentArchive", m_PrevPayID, m_PrevPayID, HttpContext.Current.Session("gs_Userid"))

            End If

            If Not isEditmode Then
                m_Query = "DELETE FROM LinkedFiles WHERE LinkedFiles.LinkedRecordID =" & m_PrevPayID
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), m_Query)
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the previous payment's TransactionTable rows into TransactionArchive and its Payment
    ''' row into PaymentArchive. Returns True when both updates finish and False after a handled
    ''' error. The transaction copy is committed before the payment is even read, so a failure in
    ''' the second half leaves the transaction archive rows already written.
    ''' </summary>
    Public Function CopyPayment() As Boolean
        Dim lda_CopyApplication As OleDbDataAdapter = Nothing
        Dim lds_CopyPayment As DataSet = New DataSet
        Dim lda_CopyPayment As OleDbDataAdapter = Nothing
        Dim lcmd_CopyApplication As OleDbCommandBuilder = Nothing
        Dim strCmdText As String
        Try
            ' Loads every transaction row of the payment. Zero rows is allowed and makes the first
            ' Update send nothing.
            strCmdText = "SELECT * FROM TransactionTable WHERE TransactionTable.PayID =" & m_PrevPayID.ToString & ";"
            lda_CopyPayment = New OleDbDataAdapter(strCmdText, m_OledbConnection)
            lda_CopyPayment.Fill(lds_CopyPayment, "TransactionTable")

            'Use the structure of the "TransactionArchive" table as a template.
            strCmdText = "SELECT * FROM TransactionArchive WHERE 1=2"
            ' This zero-row archive select exists only so the command builder can generate an
            ' INSERT for TransactionArchive.
            lda_CopyApplication = New OleDbDataAdapter(strCmdText, m_OledbConnection)
            lcmd_CopyApplication = New OleDbCommandBuilder(lda_CopyApplication)

            'Create a temporary table, TransactionArchive, for use in copying the transactions.
            lda_CopyPayment.Fill(lds_CopyPayment, "TransactionArchive")

            'Copy each row from the TransactionTable table to the TransactionArchive table (into new edit datarow).
            'This DataTable copy will not cause the Update command to fail.
            Dim intCounter As Integer
            Dim values() As Object
            ' Filling through the TransactionTable adapter gives the "TransactionArchive"
            ' DataTable the source's column order, and its rows are loaded as Unchanged. The
            ' ItemArray copies are positional, so each value lands in the matching column. Only
            ' these newly added copies are in the Added state, so only they are inserted by
            ' Update.
            For intCounter = 0 To lds_CopyPayment.Tables("TransactionTable").Rows.Count - 1
                values = lds_CopyPayment.Tables("TransactionTable").Rows(intCounter).ItemArray
                lds_CopyPayment.Tables("TransactionArchive").Rows.Add(values)
            Next
            ' The INSERT is built from TransactionArchive's own columns and takes each value from
            ' the same-named column of the copied rows.
            lda_CopyApplication.Update(lds_CopyPayment, "TransactionArchive")

            ' Clear empties every table in the dataset but keeps the tables, so the transaction
            ' tables stay empty while the payment tables are added.
            lds_CopyPayment.Clear()

            'Use the structure of the "Payment" table as a template for the "PaymentArchive" table.
            strCmdText = "SELECT * FROM Payment WHERE Payment.PayID =" & m_PrevPayID.ToString & ";"
            lda_CopyPayment = New OleDbDataAdapter(strCmdText, m_OledbConnection)
            lda_CopyPayment.Fill(lds_CopyPayment, "Payment")

            strCmdText = "SELECT * FROM PaymentArchive WHERE 1=2"
            lda_CopyApplication = New OleDbDataAdapter(strCmdText, m_OledbConnection)
            lcmd_CopyApplication = New OleDbCommandBuilder(lda_CopyApplication)

            lda_CopyPayment.Fill(lds_CopyPayment, "PaymentArchive")

            ' Same pattern for the Payment row: the filled "PaymentArchive" rows stay Unchanged
            ' and only the added copy is inserted.
            For intCounter = 0 To lds_CopyPayment.Tables("Payment").Rows.Count - 1
                values = lds_CopyPayment.Tables("Payment").Rows(intCounter).ItemArray
                lds_CopyPayment.Tables("PaymentArchive").Rows.Add(values)
            Next
            lda_CopyApplication.Update(lds_CopyPayment, "PaymentArchive")

            Return True

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            Return False
        Finally

            If lda_CopyPayment IsNot Nothing Then
                lda_CopyPayment = Nothing
            End If


            If lda_CopyApplication IsNot Nothing Then
                lda_CopyApplication = Nothing
            End If

            If lcmd_CopyApplication IsNot Nothing Then
                lcmd_CopyApplication = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Records a payment applied to one invoice. It loads the invoice's original row and builds one
    ''' TransactionTable row from the m_ fields. It then inserts that row, hands its TransactionID
    ''' to mdlAP.gp_InsertPaymentsIntoAR and flags the invoice with UpdatePrevInvoice. Returns True
    ''' on success; an exception is handled and the function returns its default, False.
    ''' </summary>
    Public Function Save() As Boolean
        Try
            ' Sets m_CurrencyDataFormat, m_CurrentMultiplier and _InvClientID from the invoice
            ' row. If no row matches, those fields keep their earlier values and the save
            ' continues.
            GetInvDetails()

            If Me.ClientID.Equals(String.Empty) Then
                m_ClientID = Me._InvClientID
            End If
            Dim lNewRow As DataRow = m_dt_Transaction.NewRow
            ' m_PayID links this row to the Payment row that UpdatePaymentTable writes with the
            ' same value.
            lNewRow("PayID") = m_PayID ' Payment ID
            lNewRow("ProjectID") = m_ProjectID
            lNewRow("TransactionDate") = FormatDateTime(Now, DateFormat.ShortDate)
            ' New GUID per row; it is the key passed to the AR step after the insert.
            lNewRow("TransactionID") = System.Guid.NewGuid
            lNewRow("TransactionInvNum") = m_InvoiceNo
            lNewRow("TransactionInvSendBillFlag") = "B"

            ' For pay method 10 the retainer split computed by CheckRetainer is stored, then reset
            ' to 0 so a second Save on this object does not record it again. Without a prior
            ' CheckRetainer both columns store 0.
            If m_payMethod = 10 Then
                lNewRow("InvRetainerAmtApplied") = m_PayAmtApplied
                lNewRow("CRA") = m_CurrentCRA
                lNewRow("PRA") = m_CurrentPRA
                m_CurrentCRA = 0
                m_CurrentPRA = 0
            End If
            lNewRow("TransactionJointInv") = 0
            lNewRow("TransactionManInv") = 0

            ' Pay methods 6 and 11 are stored as negative amounts, e.g. m_PayAmtApplied 150
            ' becomes -150. UpdatePaymentTable applies the same sign rule to PayAmt.
            If m_payMethod = 6 Or _
                m_payMethod = 11 Then
                lNewRow("TransactionPayAmtApplied") = CType(m_PayAmtApplied * -1, Double)
            Else
                lNewRow("TransactionPayAmtApplied") = m_PayAmtApplied
            End If
            ' PaymentDate and InvoiceDate both take m_payInvDate.
            lNewRow("PaymentDate") = m_payInvDate
            lNewRow("PaymentMethod") = m_payMethod
            lNewRow("InvoiceDate") = m_payInvDate
            lNewRow("ClientID") = m_ClientID

            ' Stamped in UTC converted from the local clock; every other insert here uses the same
            ' conversion.
            lNewRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            lNewRow("EmployeeID") = m_PayModifiedBy
            lNewRow("CurrentMultiplier") = m_CurrentMultiplier
            lNewRow("CurrencyDataFormat") = m_CurrencyDataFormat
            lNewRow("RetainagePayAmt") = m_RetainagePayAmt

            lNewRow("IsLateFeeInvoice") = m_IsLateFeeInvoice
            lNewRow("ARAccountID") = m_ARAccountID
            lNewRow("IncomeAccountID") = m_IncomeAccount

            ' ReferenceNum and RFNumber copy the highest existing values for this invoice number.
            ' If either lookup fails, the error is logged and the row is still inserted.
            Try
                lNewRow("ReferenceNum") = gf_ExecuteQueryScalar("SELECT MAX(ReferenceNum) FROM TransactionTable WHERE TransactionInvNum = '" & gf_CleanString(m_InvoiceNo) & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                lNewRow("RFNumber") = gf_ExecuteQueryScalar("SELECT MAX(RFNumber) FROM TransactionTable WHERE TransactionInvNum = '" & gf_CleanString(m_InvoiceNo) & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            End Try

            ' The INSERT comes from the command builder prepared in the constructor.
            m_dt_Transaction.Rows.Add(lNewRow)
            da_Transaction.Update(m_dt_Transaction)

            ' Runs after the insert so the AR step can find the new transaction row by its ID.
            mdlAP.gp_InsertPaymentsIntoAR(lNewRow("TransactionID").ToString, False, False, Nothing)

            UpdatePrevInvoice()

            Return True

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Function


    ''' <summary>
    ''' Records a retainer payment in four steps. It inserts a TransactionTable row with invoice
    ''' number "0" and recomputes the project's retainer total. It then writes a Payment row that
    ''' shares the new PayID and passes the transaction to mdlAP.gp_InsertPaymentsIntoAR. isPureRet
    ''' picks the amount: m_PayAmtApplied when True, m_PayRemainder when False.
    ''' UpdatePaymentTableforRet uses the same flag, so both rows carry the same figure.
    ''' </summary>
    Public Function SaveRetainerTransactionTable(ByVal isPureRet As Boolean) As Boolean
        Try

            Dim lNewRow As DataRow = m_dt_Transaction.NewRow

            ' A fresh PayID is generated and copied to the PayID property, so after the call the
            ' object refers to this retainer payment.
            lNewRow("PayID") = System.Guid.NewGuid
            Me.PayID = lNewRow("PayID")

            ' With no project, the row is filed under the fixed project value "{CLIENT RETAINER}".
            If Me.m_ProjectID = String.Empty Then
                lNewRow("ProjectID") = "{CLIENT RETAINER}"
            Else
                lNewRow("ProjectID") = Me.m_ProjectID.Trim
            End If
            lNewRow("TransactionDate") = Now.Date.ToShortDateString
            lNewRow("TransactionID") = System.Guid.NewGuid
            ' Invoice number "0" marks a retainer row; GetRetainerPaymentApplied selects on this
            ' value.
            lNewRow("TransactionInvNum") = "0"
            lNewRow("TransactionInvSendBillFlag") = "B"
            lNewRow("TransactionJointInv") = 0
            lNewRow("TransactionManInv") = 0

            If isPureRet Then
                lNewRow("TransactionPayAmtApplied") = CType(m_PayAmtApplied, Double)

                ' Runs after ProjectID was written above. A project taken from the invoice
                ' therefore affects the later currency, liability-account and project-total
                ' lookups, but not this row's ProjectID column.
                If Not (m_InvoiceNo.Trim.Equals(String.Empty)) Then
                    GetInvDetails(True)
                End If

                If Me.ClientID.Equals(String.Empty) Then
                    m_ClientID = Me._InvClientID
                End If

            Else
                lNewRow("TransactionPayAmtApplied") = CType(m_PayRemainder, Double)
            End If

            lNewRow("PaymentDate") = m_payInvDate
            lNewRow("PaymentMethod") = m_payMethod
            lNewRow("ClientID") = m_ClientID
            lNewRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            lNewRow("EmployeeID") = m_PayModifiedBy

            ' Currency comes from the project, or from the client when there is no project.
            ' Defaults of 1 and "$|,|." apply when no currency row exists.
            GetCurrencyMultiplier_Format(GetCurrencyID)
            lNewRow("CurrentMultiplier") = m_CurrentMultiplier
            lNewRow("CurrencyDataFormat") = m_CurrencyDataFormat

            ' The project's liability account is stored as IncomeAccountID, falling back to
            ' cDefaultRetainerLiabilityAccount when it is null. When no project row matches,
            ' neither IncomeAccountID nor ClassID is set.
            Dim rslt_LiabiltyAcct As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "SELECT LiabilityAccountID,ClassID FROM PROJECT WHERE ProjectID='" & gf_CleanString(m_ProjectID) & "';", True)

            If Not (rslt_LiabiltyAcct Is Nothing) Then
                If rslt_LiabiltyAcct.Rows.Count > 0 Then

                    If Not (IsDBNull(rslt_LiabiltyAcct.Rows(0)("LiabilityAccountID"))) Then
                        lNewRow("IncomeAccountID") = rslt_LiabiltyAcct.Rows(0)("LiabilityAccountID")
                    Else
                        lNewRow("IncomeAccountID") = cDefaultRetainerLiabilityAccount
                    End If

                    If Not (IsDBNull(rslt_LiabiltyAcct.Rows(0)("ClassID"))) Then
                        lNewRow("ClassID") = rslt_LiabiltyAcct.Rows(0)("ClassID")
                    End If

                    rslt_LiabiltyAcct = Nothing
                End If
            End If

            m_dt_Transaction.Rows.Add(lNewRow)
            da_Transaction.Update(m_dt_Transaction)

            ' Order matters: the transaction row is inserted before the project total is
            ' recomputed, and the Payment row reuses this row's PayID.
            UpdateProjectTableForRetainer()

            UpdatePaymentTableforRet(lNewRow("PayID"), isPureRet)

            mdlAP.gp_InsertPaymentsIntoAR(lNewRow("TransactionID").ToString, False, False, Nothing)

            Return True

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Function

    ''' <summary>
    ''' Inserts one Payment row for m_PayID through a command builder on a zero-row select. Pay
    ''' method 10 is stored as "A", and methods 6 and 11 store a negated m_TotalPaid. PayRetainer 0
    ''' sets these rows apart from retainer payments, which UpdatePaymentTableforRet writes with -1.
    ''' Returns True, or False after a handled error.
    ''' </summary>
    Public Function UpdatePaymentTable() As Boolean
        Dim da_Payment As OleDbDataAdapter
        Dim cb_Payment As OleDbCommandBuilder

        Dim dt_PaymentTable As DataTable
        dt_PaymentTable = New DataTable

        ' The adapter and builder are created before the Try, so a failure building them is not
        ' caught here.
        da_Payment = New OleDbDataAdapter("SELECT * FROM Payment WHERE 1=2;", Me.m_OledbConnection)
        cb_Payment = New OleDbCommandBuilder(da_Payment)

        Try
            da_Payment.Fill(dt_PaymentTable)

            Dim lNewRow As DataRow = dt_PaymentTable.NewRow
            lNewRow("PayID") = m_PayID
            lNewRow("PayDate") = PayDate
            If m_payMethod = 10 Then
                lNewRow("PayMethod") = "A"
            Else
                lNewRow("PayMethod") = m_payMethod
            End If

            If m_payMethod = 6 Or _
                m_payMethod = 11 Then
                lNewRow("PayAmt") = CType(m_TotalPaid * -1, Double)

            Else
                lNewRow("PayAmt") = m_TotalPaid
            End If

            lNewRow("PayRef") = m_PayRef
            lNewRow("PayMemo") = m_PayMemo
            lNewRow("PayRetainer") = 0
            ' Client ID set to support a change of client
            lNewRow("ClientID") = m_ClientID
            ' PayLastModifiedOn holds only the short local date, while LastUpdated holds the full
            ' UTC time.
            lNewRow("PayLastModifiedOn") = FormatDateTime(Now, DateFormat.ShortDate)
            lNewRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            dt_PaymentTable.Rows.Add(lNewRow)
            da_Payment.Update(dt_PaymentTable)

            Return True
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            If dt_PaymentTable IsNot Nothing Then
                dt_PaymentTable = Nothing
            End If
            If da_Payment IsNot Nothing Then
                da_Payment = Nothing
            End If
            If cb_Payment IsNot Nothing Then
                cb_Payment = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Checks m_PayAmtApplied against the retainer still available and splits it into project and
    ''' client parts. Available = client paid + project paid - project applied - client applied.
    ''' Above that, m_PayAmtApplied is lowered to the available amount and False is returned.
    ''' Otherwise the project retainer is used first. With project paid 300 and applied 100 (200
    ''' left), a request of 250 gives m_CurrentPRA 200 and m_CurrentCRA 50, while 150 gives 150 and
    ''' 0. Save reads these two fields for pay method 10.
    ''' </summary>
    Public Function CheckRetainer() As Boolean
        'Check that the payment amount applied is not greater than the available retainer
        'Split payment amount applied to project and client

        obj_BL_Payment = New BQENUMS.BL_Payments(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), False)

        Try
            Dim ldbl_ClientRetainerApplied As Double
            Dim ldbl_ClientRetainerPaid As Double
            Dim ldbl_ProjectRetainerApplied As Double
            Dim ldbl_ProjectRetainerPaid As Double
            Dim pmAppliedRetCF As String
            Dim ldbl_Available_RetAMT As Double

            ' The amount is tested as text in the condition below. When that condition is false,
            ' or an error is handled, the function returns False and leaves the split fields
            ' unchanged.
            pmAppliedRetCF = m_PayAmtApplied

            If Not (pmAppliedRetCF = "") Or CDbl(pmAppliedRetCF) > 0 Then

                ' ProjectID is assigned before the project totals are read, and ClientID before
                ' the client totals.
                obj_BL_Payment.ProjectID = m_ProjectID

                ldbl_ProjectRetainerPaid = obj_BL_Payment.ProjectRetainerPaid
                obj_BL_Payment.ClientID = m_ClientID
                ldbl_ClientRetainerPaid = obj_BL_Payment.ClientRetainerPaid

                ldbl_ProjectRetainerApplied = obj_BL_Payment.ProjectRetainerApplied
                ldbl_ClientRetainerApplied = obj_BL_Payment.ClientRetainerApplied

                ldbl_Available_RetAMT = CType(ldbl_ClientRetainerPaid, Double) + CType(ldbl_ProjectRetainerPaid, Double) - CType(ldbl_ProjectRetainerApplied, Double) - CType(ldbl_ClientRetainerApplied, Double)
                If Me.m_PayAmtApplied > ldbl_Available_RetAMT Then
                    ' Clamping changes the caller's amount, so a caller that retries after False
                    ' retries with the available maximum.
                    m_PayAmtApplied = ldbl_Available_RetAMT
                    Return False

                Else
                    If (m_PayAmtApplied > (ldbl_ProjectRetainerPaid - ldbl_ProjectRetainerApplied)) Then

                        m_CurrentPRA = ldbl_ProjectRetainerPaid - ldbl_ProjectRetainerApplied

                        m_CurrentCRA = m_PayAmtApplied - m_CurrentPRA

                    Else

                        m_CurrentPRA = m_PayAmtApplied
                        m_CurrentCRA = 0
                    End If
                    Return True
                End If
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            obj_BL_Payment = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Appends the billable time and expense entries of one invoice and project to fdt_PayDetails
    ''' and returns that same table. An empty invoice number returns Nothing. When rows for the
    ''' invoice and project are already present, the table is returned untouched, so repeated calls
    ''' do not duplicate entries. Paid, Balance, AmountApplied and Apply start at zero for
    ''' UpdatePaidColumn and the caller to fill.
    ''' </summary>
    Public Function GetTEandELDetails(ByRef fdt_PayDetails As DataTable, ByVal pInvNo As String, ByVal pProjectId As String) As DataTable

        If pInvNo = "" Then
            Return Nothing
        End If

        If fdt_PayDetails.Select("[Inv #] = '" & gf_CleanString(pInvNo.Trim) & "' AND [ProjectID] = '" & gf_CleanString(pProjectId) & "'").Length = 0 Then

            Dim SqlQry As String
            Dim dt_timeExp As DataTable
            Dim lsInvNo As String = gf_CleanString(pInvNo)
            Dim lsProjectId As String = gf_CleanString(pProjectId)

            SqlQry = ""


            ' The provider setting picks the SQL dialect. "SQL" uses CAST and ROUND to
            ' gs_DecimalPlacesForAmounts places; any other value uses cdbl and leaves Amount
            ' unrounded.
            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                SqlQry = "SELECT TimeEntry.TEID AS ID, TimeEntry.TEDate AS [Date], TimeEntry.EmployeeID, " & _
                        " TimeEntry.ProjectID, TimeEntry.ActivityID AS ActExpID, TimeEntry.TEDescription AS Description,"
                ' Amount is rate × hours × WUD, plus that same product times the sum of the three
                ' tax percentages over 100. E.g. rate 100, hours 2, WUD 1 and taxes 5, 0, 0 give
                ' 200 + 10 = 210.
                SqlQry = SqlQry & "ROUND(CAST(((TEBillRate*TEHours*WUD )+"
                SqlQry = SqlQry & "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "

                SqlQry = SqlQry & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))) AS DECIMAL(14,4))," & gs_DecimalPlacesForAmounts & ") AS Amount "

                ' Type "1" marks time rows and expense rows use "0"; SaveTEAndELDisbursements
                ' later stores this value as EntryType.
                SqlQry = SqlQry & ",'1' AS Type" & _
                                  ",CAST( 0.0 AS DECIMAL(14,2)) AS Paid" & _
                                  ",CAST( 0.0 AS DECIMAL(14,2)) AS Balance" & _
                                  ",CAST( 0.0 AS DECIMAL(14,2)) AS AmountApplied" & _
                                  ",CAST( 0 AS int) AS  Apply,'" & lsInvNo & "' AS [Inv #] "
                SqlQry = SqlQry & " FROM TimeEntry "
                ' Only entries tied to this invoice's transactions for this project, and flagged
                ' billable (-1), are returned.
                SqlQry = SqlQry & " WHERE TimeEntry.TransactionID IN(SELECT TransactionID From TransactionTable Where " & _
                    "TransactionTable.TransactionInvNum='" & lsInvNo & "' AND TransactionTable.ProjectID='" & lsProjectId & "') AND TEBill=-1"

            Else
                SqlQry = "SELECT TimeEntry.TEID AS ID, TimeEntry.TEDate AS [Date], TimeEntry.EmployeeID, " & _
                        " TimeEntry.ProjectID, TimeEntry.ActivityID AS ActExpID, TimeEntry.TEDescription AS Description,"
                SqlQry = SqlQry & "(((TEBillRate*TEHours*WUD) + "
                SqlQry = SqlQry & "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                SqlQry = SqlQry & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100))))) AS Amount "
                SqlQry = SqlQry & ",'1' AS Type" & _
                                  ",cdbl(0.00) AS Paid" & _
                                  ",cdbl(0.00) AS Balance" & _
                                  ",cdbl(0.00) AS AmountApplied" & _
                                  ",cdbl(0) AS Apply,'" & lsInvNo & "' AS [Inv #] "
                SqlQry = SqlQry & " FROM TimeEntry "
                SqlQry = SqlQry & " WHERE TimeEntry.TransactionID IN(SELECT TransactionID From TransactionTable Where " & _
                    "TransactionTable.TransactionInvNum='" & lsInvNo & "' AND TransactionTable.ProjectID='" & lsProjectId & "') AND TEBill=-1"
            End If
            ' With UNION ALL the result takes its column names from the time select. The expense
            ' select must therefore keep the same column order and count as those aliases (ID,
            ' Date, …, Inv #).
            SqlQry = SqlQry & " UNION ALL "


            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then

                SqlQry = SqlQry & " SELECT ExpenseLog.ELID, ExpenseLog.ELDate, ExpenseLog.EmployeeID, " & _
                          " ExpenseLog.ProjectID, ExpenseLog.ExpID, ExpenseLog.ELDescription, " & _
                          "  ExpenseLog.ELChgAmt,'0' AS Type" & _
                                               ",CAST( 0.0 AS DECIMAL(14,2)) AS Paid" & _
                                               ",CAST( 0.0 AS DECIMAL(14,2)) AS Balance" & _
                                               ",CAST( 0.0 AS DECIMAL(14,2)) AS  AmountApplied" & _
                                               ",CAST( 0 AS int) AS  Apply,'" & lsInvNo & "' AS [Inv #]  " & _
                        " FROM ExpenseLog"
                SqlQry = SqlQry & " WHERE ExpenseLog.TransactionID IN(SELECT TransactionID From TransactionTable Where " & _
                    "TransactionTable.TransactionInvNum='" & lsInvNo & "' AND TransactionTable.ProjectID='" & lsProjectId & "') AND ELBillable=-1 ;"

            Else
                SqlQry = SqlQry & " SELECT ExpenseLog.ELID, ExpenseLog.ELDate, ExpenseLog.EmployeeID, " & _
                          " ExpenseLog.ProjectID, ExpenseLog.ExpID, ExpenseLog.ELDescription, " & _
                          "  ExpenseLog.ELChgAmt,'0' AS Type" & _
                                               ",cdbl(0.00) AS Paid" & _
                                               ",cdbl(0.00) AS Balance" & _
                                               ",cdbl(0.00) AS AmountApplied" & _
                                               ",cdbl(0) AS Apply,'" & lsInvNo & "' AS [Inv #]  " & _
                        " FROM ExpenseLog"
                SqlQry = SqlQry & " WHERE ExpenseLog.TransactionID IN(SELECT TransactionID From TransactionTable Where " & _
                    "TransactionTable.TransactionInvNum='" & lsInvNo & "' AND TransactionTable.ProjectID='" & lsProjectId & "') AND ELBillable=-1 ;"
            End If

            Try
                dt_timeExp = gf_GetDataTable2(DirectCast(HttpContext.Current.Session("CnGlobal"), OleDbConnection), SqlQry, True)
                If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then

                    ' On "SQL", columns the target lacks are dropped; otherwise Merge adds any new
                    ' columns to fdt_PayDetails. A failed query is logged and the table is
                    ' returned unchanged.
                    fdt_PayDetails.Merge(dt_timeExp, False, MissingSchemaAction.Ignore)
                Else

                    fdt_PayDetails.Merge(dt_timeExp)

                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            End Try

        End If


        Return fdt_PayDetails

    End Function

    ''' <summary>
    ''' Builds a fresh table of the invoice's billable time and expense entries, with an extra
    ''' PreviousApplied column. It then runs UpdatePaidColumn in already-paid mode with pPaid and
    ''' pNetBill to spread the payment over the rows. When no entries exist, an alert is shown and
    ''' Nothing is returned.
    ''' </summary>
    Public Function GetTEandELDetailsOFPaidInvoice(ByVal pInvoiceNo As String, _
                                                   ByVal pProjectID As String, _
                                                   ByVal pPaid As Double, _
                                                   ByVal pNetBill As Double) As DataTable
        Dim SqlQry As String = ""
        Dim dt_PayDetails As DataTable = Nothing
        Dim lsInvoiceNo As String = gf_CleanString(pInvoiceNo)
        Dim lsProjectID As String = gf_CleanString(pProjectID)

        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            SqlQry = "SELECT TimeEntry.TEID AS ID, TimeEntry.TEDate AS [Date], TimeEntry.EmployeeID, " & _
                    " TimeEntry.ProjectID, TimeEntry.ActivityID AS ActExpID, TimeEntry.TEDescription AS Description,"
            SqlQry = SqlQry & "ROUND(CAST(((TEBillRate*TEHours*WUD )+"
            SqlQry = SqlQry & "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
            SqlQry = SqlQry & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))) AS DECIMAL(14,4))," & gs_DecimalPlacesForAmounts & ") AS Amount "
            SqlQry = SqlQry & ",'1' AS Type" & _
                              ",ROUND(CAST( 0.0 AS DECIMAL(14,2)),"
            SqlQry = SqlQry & gs_DecimalPlacesForAmounts
            SqlQry = SqlQry & ") AS Paid" & _
                              ",CAST( 0.0 AS DECIMAL(14,2)) AS Balance" & _
                              ",CAST( 0.0 AS DECIMAL(14,2)) AS AmountApplied" & _
                              ",CAST( 0 AS int) AS  Apply,'" & lsInvoiceNo & "' AS [Inv #],CAST( 0.0 AS DECIMAL(14,2)) AS PreviousApplied "
            SqlQry = SqlQry & " FROM TimeEntry "
            SqlQry = SqlQry & " WHERE TimeEntry.TransactionID IN(SELECT TransactionID From TransactionTable Where " & _
                "TransactionTable.TransactionInvNum='" & lsInvoiceNo & "' AND TransactionTable.ProjectID='" & lsProjectID & "') "
            SqlQry = SqlQry & " AND TEBill=-1 "

        Else
            SqlQry = "SELECT TimeEntry.TEID AS ID, TimeEntry.TEDate AS [Date], TimeEntry.EmployeeID, " & _
                    " TimeEntry.ProjectID, TimeEntry.ActivityID AS ActExpID, TimeEntry.TEDescription AS Description,"
            SqlQry = SqlQry & "(((TEBillRate*TEHours*WUD) + "
            SqlQry = SqlQry & "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
            SqlQry = SqlQry & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100))))) AS Amount, '1' AS Type, "
            SqlQry = SqlQry & "cdbl(0.00) AS Paid,cdbl(0.00) AS Balance,cdbl(0.00) AS AmountApplied,cdbl(0) AS Apply,'" & lsInvoiceNo & "' AS [Inv #],cdbl(0.00) AS PreviousApplied "
            SqlQry = SqlQry & " FROM TimeEntry "
            SqlQry = SqlQry & " WHERE TimeEntry.TransactionID IN(SELECT TransactionID From TransactionTable Where " & _
                "TransactionTable.TransactionInvNum='" & lsInvoiceNo & "' AND TransactionTable.ProjectID='" & lsProjectID & "') "
            SqlQry = SqlQry & " AND TEBill=-1 "

        End If

        SqlQry = SqlQry & " UNION ALL "


        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then

            SqlQry = SqlQry & " SELECT ExpenseLog.ELID, ExpenseLog.ELDate, ExpenseLog.EmployeeID, " & _
                      " ExpenseLog.ProjectID, ExpenseLog.ExpID, ExpenseLog.ELDescription, " & _
                      "  ExpenseLog.ELChgAmt,'0' AS Type" & _
                      ",CAST( 0.0 AS DECIMAL(14,2)) AS Paid" & _
                      ",CAST( 0.0 AS DECIMAL(14,2)) AS Balance" & _
                      ",CAST( 0.0 AS DECIMAL(14,2)) AS  AmountApplied" & _
                      ",CAST( 0 AS int) AS  Apply,'" & lsInvoiceNo & "' AS [Inv #],CAST( 0.0 AS DECIMAL(14,2)) AS PreviousApplied  " & _
                        " FROM ExpenseLog"
            SqlQry = SqlQry & " WHERE ExpenseLog.TransactionID IN(SELECT TransactionID From TransactionTable Where " & _
                "TransactionTable.TransactionInvNum='" & lsInvoiceNo & "' AND TransactionTable.ProjectID='" & lsProjectID & "') "

            SqlQry = SqlQry & " AND ELBillable=-1 "

        Else
            SqlQry = SqlQry & " SELECT ExpenseLog.ELID, ExpenseLog.ELDate, ExpenseLog.EmployeeID, " & _
                      " ExpenseLog.ProjectID, ExpenseLog.ExpID, ExpenseLog.ELDescription, " & _
                      "  ExpenseLog.ELChgAmt,'0' AS Type" & _
                                             ",cdbl(0.00) AS Paid" & _
                                             ",cdbl(0.00) AS Balance" & _
                                             ",cdbl(0.00) AS AmountApplied" & _
                                             ",cdbl(0) AS Apply,'" & lsInvoiceNo & "' AS [Inv #],cdbl(0.00) AS PreviousApplied  " & _
                        " FROM ExpenseLog"
            SqlQry = SqlQry & " WHERE ExpenseLog.TransactionID IN(SELECT TransactionID From TransactionTable Where " & _
                "TransactionTable.TransactionInvNum='" & lsInvoiceNo & "' AND TransactionTable.ProjectID='" & lsProjectID & "') "

            SqlQry = SqlQry & " AND ELBillable=-1 "

        End If

        dt_PayDetails = gf_GetDataTable2(DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection), SqlQry, True)

        ' The same table is passed both as the target and as dtTemp; in already-paid mode only
        ' dtTemp is processed and returned.
        dt_PayDetails = UpdatePaidColumn(dt_PayDetails, pPaid, pNetBill, dt_PayDetails, True)

        If dt_PayDetails.Rows.Count <= 0 Then
            Alert.Show("No Time/Expense entries are associated with the current selected payment.", "", False, "", "Alert Panel")
            Return Nothing
        End If


        Return dt_PayDetails

    End Function

    ''' <summary>
    ''' Fills Paid and Balance for payment-detail rows from earlier disbursements, then spreads the
    ''' remaining payment over the remaining balances by one ratio. With isAlreadyPAid, every row of
    ''' dtTemp is processed and dtTemp is returned. Otherwise only rows of fdt_Paydetails matching
    ''' pInvNo and pProjectID are processed. Their Amount is first scaled by tax surcharge
    ''' multipliers, and the session totals ServiceBalance and ExpenseBalance are built. Both
    ''' session totals are reset to 0 on every call.
    ''' </summary>
    Public Function UpdatePaidColumn(ByRef fdt_Paydetails As DataTable, ByVal pPaid As Double, ByVal pNetBill As Double, ByVal dtTemp As DataTable, Optional ByVal isAlreadyPAid As Boolean = False, Optional ByVal pInvRetainerAmtApplied As Double = 0.0, Optional ByVal pDiscount As Double = 0.0, Optional ByVal pInvNo As String = "", Optional ByVal pProjectID As String = "") As DataTable
        Dim lintRecno As Integer
        Dim balanceUsed As Decimal = 0.00
        Dim ls_PaidAmount As String

        If isAlreadyPAid Then
            HttpContext.Current.Session("ServiceBalance") = 0
            HttpContext.Current.Session("ExpenseBalance") = 0

            If Not (dtTemp Is Nothing) AndAlso dtTemp.Rows.Count > 0 Then

                For lintRecno = 0 To dtTemp.Rows.Count - 1

                    Try

                        ' Earlier disbursements are summed per entry from PaymentDisbursement,
                        ' with EntryType 1 for time and 0 for expenses. "JET" needs a GUID
                        ' literal; other providers need a braced string.
                        If dtTemp.Rows(lintRecno)("Type") = "1" Then
                            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                ls_PaidAmount = gf_ExecuteQueryScalar("SELECT SUM(Amount) FROM PaymentDisbursement WHERE EntryType=1 AND TEELID = {guid {" & dtTemp.Rows(lintRecno)("ID").ToString & "}};", DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                            Else
                                ls_PaidAmount = gf_ExecuteQueryScalar("SELECT SUM(Amount) FROM PaymentDisbursement WHERE EntryType=1 AND TEELID = '" & "{" & dtTemp.Rows(lintRecno)("ID").ToString & "}" & "';", DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                            End If
                        Else
                            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                ls_PaidAmount = gf_ExecuteQueryScalar("SELECT SUM(Amount) FROM PaymentDisbursement WHERE EntryType=0 AND TEELID = {guid {" & dtTemp.Rows(lintRecno)("ID").ToString & "}};", DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                            Else
                                ls_PaidAmount = gf_ExecuteQueryScalar("SELECT SUM(Amount) FROM PaymentDisbursement WHERE EntryType=0 AND TEELID = '" & "{" & dtTemp.Rows(lintRecno)("ID").ToString & "}" & "';", DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                            End If
                        End If

                        ' An empty result means nothing was paid before. Such rows get Paid and
                        ' PreviousApplied of 0 and add nothing to balanceUsed.
                        If Not (ls_PaidAmount = "") Then
                            dtTemp.Rows(lintRecno).BeginEdit()

                            dtTemp.Rows(lintRecno)("Paid") = ls_PaidAmount
                            dtTemp.Rows(lintRecno)("PreviousApplied") = ls_PaidAmount
                            balanceUsed = balanceUsed + CDec(ls_PaidAmount)

                        Else
                            dtTemp.Rows(lintRecno)("Paid") = 0
                            dtTemp.Rows(lintRecno)("PreviousApplied") = 0

                        End If
                        dtTemp.Rows(lintRecno)("Balance") = dtTemp.Rows(lintRecno)("Amount") - dtTemp.Rows(lintRecno)("Paid")

                        dtTemp.Rows(lintRecno).EndEdit()

                    Catch ex As Exception
                        gp_ExceptionHandler(ex, False, "")
                    End Try

                Next lintRecno

                dtTemp.AcceptChanges()

                Dim ldcmConst As Double

                ' The ratio is (payment - earlier disbursements) / (net bill - earlier
                ' disbursements), or 1 when both are zero. Example: two rows of 100 each, nothing
                ' disbursed, pNetBill 200 and pPaid 100 give 0.5, so each row ends with Paid 50
                ' and Balance 50.
                If (pNetBill - balanceUsed) = 0 AndAlso (pPaid - balanceUsed) = 0 Then
                    ldcmConst = 1
                Else
                    ldcmConst = (pPaid - balanceUsed) / (pNetBill - balanceUsed)
                End If

                For lintRecno = 0 To dtTemp.Rows.Count - 1

                    ' Rows whose balance is already 0 keep their Paid value.
                    If dtTemp.Rows(lintRecno)("Balance") <> 0 Then
                        dtTemp.BeginInit()
                        dtTemp.Rows(lintRecno)("Paid") = dtTemp.Rows(lintRecno)("Paid") + (dtTemp.Rows(lintRecno)("Balance") * ldcmConst)
                        dtTemp.Rows(lintRecno)("Balance") = dtTemp.Rows(lintRecno)("Amount") - dtTemp.Rows(lintRecno)("Paid")
                        dtTemp.EndInit()
                    End If

                Next lintRecno
                dtTemp.AcceptChanges()


            End If
            Return dtTemp
        End If
        HttpContext.Current.Session("ServiceBalance") = 0
        HttpContext.Current.Session("ExpenseBalance") = 0

        Dim serviceSurchargeMultiplier As Decimal = New Decimal(1.00)
        Dim expSurchargeMultiplier As Decimal = New Decimal(1.00)

        'Tax distribution
        Dim sSQL As String = ""
        ' Reads the invoice's original transaction row (PayID null) for the totals used to spread
        ' a header-level tax over the entries.
        sSQL = "SELECT ServiceAmt, ServiceTaxAmt, MainServiceTaxAmt, ExpAmt, ExpTaxAmt, MainExpenseTaxAmt FROM TransactionTable "
        sSQL = sSQL & "WHERE (TransactionInvNum = '" & gf_CleanString(pInvNo) & "') "
        sSQL = sSQL & "AND (ProjectID = '" & gf_CleanString(pProjectID) & "') "
        sSQL = sSQL & " AND (PayID IS NULL);"
        Dim dtMainTotals As DataTable = gf_GetDataTable2(DirectCast(HttpContext.Current.Session("cnGlobal"), _
                                                                    OleDbConnection), sSQL, True)
        Dim expAmount As Decimal = Nothing
        Dim expTaxAmount As Decimal = Nothing
        Dim mainExpenseAmount As Decimal = Nothing
        Dim serviceAmount As Decimal = Nothing
        Dim serviceTaxAmount As Decimal = Nothing
        Dim mainServiceTax As Decimal = Nothing
        If Not (dtMainTotals Is Nothing) AndAlso dtMainTotals.Rows.Count > 0 Then
            If Not IsDBNull(dtMainTotals.Rows(0)("MainServiceTaxAmt")) Then mainServiceTax = dtMainTotals.Rows(0)("MainServiceTaxAmt")
            If Not IsDBNull(dtMainTotals.Rows(0)("MainExpenseTaxAmt")) Then mainExpenseAmount = dtMainTotals.Rows(0)("MainExpenseTaxAmt")
            If Not IsDBNull(dtMainTotals.Rows(0)("ServiceAmt")) Then serviceAmount = dtMainTotals.Rows(0)("ServiceAmt")
            If Not IsDBNull(dtMainTotals.Rows(0)("ServiceTaxAmt")) Then serviceTaxAmount = dtMainTotals.Rows(0)("ServiceTaxAmt")
            If Not IsDBNull(dtMainTotals.Rows(0)("ExpAmt")) Then expAmount = dtMainTotals.Rows(0)("ExpAmt")
            If Not IsDBNull(dtMainTotals.Rows(0)("ExpTaxAmt")) Then expTaxAmount = dtMainTotals.Rows(0)("ExpTaxAmt")
            ' The service multiplier is 1 + main service tax / (service amount + service tax).
            ' E.g. 1000 and 50 with a main tax of 105 give 1 + 105/1050 = 1.1. A zero main tax
            ' keeps 1, and a computed 0 is reset to 1.
            If Not (mainServiceTax = 0) Then
                serviceSurchargeMultiplier = 1 + (mainServiceTax / (serviceAmount + serviceTaxAmount))
                If serviceSurchargeMultiplier = 0 Then serviceSurchargeMultiplier = 1
            End If
            ' The expense multiplier follows the same formula with the expense columns.
            If Not (mainExpenseAmount = 0) Then
                expSurchargeMultiplier = 1 + (mainExpenseAmount / (expAmount + expTaxAmount))
                If expSurchargeMultiplier = 0 Then expSurchargeMultiplier = 1
            End If

        End If

        If Not (fdt_Paydetails Is Nothing) AndAlso fdt_Paydetails.Rows.Count > 0 Then

            For lintRecno = 0 To fdt_Paydetails.Rows.Count - 1
                ' Rows for other invoices or projects are skipped in both passes, so the table can
                ' hold several invoices at once.
                If Not (fdt_Paydetails.Rows(lintRecno)("Inv #") <> pInvNo) AndAlso _
                        Not (fdt_Paydetails.Rows(lintRecno)("ProjectID") <> pProjectID) Then
                    Try
                        If fdt_Paydetails.Rows(lintRecno)("Type") = "1" Then    'T
                            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                ls_PaidAmount = gf_ExecuteQueryScalar("SELECT SUM(Amount) FROM PaymentDisbursement WHERE EntryType=1 AND TEELID = {guid {" & fdt_Paydetails.Rows(lintRecno)("ID").ToString & "}};", DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                            Else
                                ls_PaidAmount = gf_ExecuteQueryScalar("SELECT SUM(Amount) FROM PaymentDisbursement WHERE EntryType=1 AND TEELID = '" & "{" & fdt_Paydetails.Rows(lintRecno)("ID").ToString & "}" & "';", DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                            End If
                            ' Amount is overwritten in place with the scaled value before Balance
                            ' is computed from it.
                            fdt_Paydetails.Rows(lintRecno)("Amount") = fdt_Paydetails.Rows(lintRecno)("Amount") * serviceSurchargeMultiplier
                        Else    'E
                            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                ls_PaidAmount = gf_ExecuteQueryScalar("SELECT SUM(Amount) FROM PaymentDisbursement WHERE EntryType=0 AND TEELID = {guid {" & fdt_Paydetails.Rows(lintRecno)("ID").ToString & "}};", DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                            Else
                                ls_PaidAmount = gf_ExecuteQueryScalar("SELECT SUM(Amount) FROM PaymentDisbursement WHERE EntryType=0 AND TEELID = '" & "{" & fdt_Paydetails.Rows(lintRecno)("ID").ToString & "}" & "';", DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                            End If
                            fdt_Paydetails.Rows(lintRecno)("Amount") = fdt_Paydetails.Rows(lintRecno)("Amount") * expSurchargeMultiplier
                        End If

                        If Not (ls_PaidAmount = "") Then
                            fdt_Paydetails.Rows(lintRecno).BeginEdit()


                            fdt_Paydetails.Rows(lintRecno)("Paid") = ls_PaidAmount
                            fdt_Paydetails.Rows(lintRecno)("PreviousApplied") = ls_PaidAmount
                            balanceUsed = balanceUsed + CDec(ls_PaidAmount)

                        Else
                            fdt_Paydetails.Rows(lintRecno)("Paid") = 0
                            fdt_Paydetails.Rows(lintRecno)("PreviousApplied") = 0
                        End If
                        fdt_Paydetails.Rows(lintRecno)("Balance") = fdt_Paydetails.Rows(lintRecno)("Amount") - fdt_Paydetails.Rows(lintRecno)("Paid")

                        fdt_Paydetails.Rows(lintRecno).EndEdit()
                    Catch ex As Exception
                        gp_ExceptionHandler(ex, False, "")

                    End Try
                End If

            Next lintRecno
            fdt_Paydetails.AcceptChanges()


            ' Discount and retainer applied are added to both the payment and the net bill, so the
            ' ratio measures the share of the invoice covered by all three. Example: pPaid 80,
            ' discount 10, retainer 10 and pNetBill 180, with nothing disbursed, give
            ' (80+10+10)/(180+10+10) = 0.5.
            Dim invoiceAmount As Decimal = New Decimal(pPaid)
            invoiceAmount = invoiceAmount + pDiscount
            invoiceAmount = invoiceAmount + pInvRetainerAmtApplied
            Dim netAmountDue As Decimal = New Decimal(pNetBill)
            netAmountDue = netAmountDue + pDiscount
            netAmountDue = netAmountDue + pInvRetainerAmtApplied

            Dim ldcmConst As Double

            ' Only the denominator is tested here, unlike the already-paid branch, which tests
            ' both.
            If (netAmountDue - balanceUsed) = 0 Then
                ldcmConst = 1
            Else
                ldcmConst = (invoiceAmount - balanceUsed) / (netAmountDue - balanceUsed)
            End If

            For lintRecno = 0 To fdt_Paydetails.Rows.Count - 1

                If Not (fdt_Paydetails.Rows(lintRecno)("Inv #") <> pInvNo) AndAlso _
                        Not fdt_Paydetails.Rows(lintRecno)("ProjectID") <> pProjectID Then

                    If fdt_Paydetails.Rows(lintRecno)("Balance") <> 0 Then

                        fdt_Paydetails.BeginInit()
                        fdt_Paydetails.Rows(lintRecno)("Paid") = fdt_Paydetails.Rows(lintRecno)("Paid") + _
                                (fdt_Paydetails.Rows(lintRecno)("Balance") * ldcmConst)
                        fdt_Paydetails.Rows(lintRecno)("Balance") = fdt_Paydetails.Rows(lintRecno)("Amount") - _
                                fdt_Paydetails.Rows(lintRecno)("Paid")
                        fdt_Paydetails.EndInit()
                        ' For NSF and Debit the session totals sum the Paid amounts; for every
                        ' other method they sum the remaining Balance. Either way the totals are
                        ' split by Type into service and expense.
                        If PayMethod = BQENUMS.BQWS_PayMethod.NSF OrElse PayMethod = BQENUMS.BQWS_PayMethod.Debit Then
                            If fdt_Paydetails.Rows(lintRecno)("Type") = "1" Then
                                HttpContext.Current.Session("ServiceBalance") += fdt_Paydetails.Rows(lintRecno)("Paid")
                            Else
                                HttpContext.Current.Session("ExpenseBalance") += fdt_Paydetails.Rows(lintRecno)("Paid")
                            End If

                        Else

                            If fdt_Paydetails.Rows(lintRecno)("Type") = "1" Then
                                HttpContext.Current.Session("ServiceBalance") += fdt_Paydetails.Rows(lintRecno)("Balance")
                            Else
                                HttpContext.Current.Session("ExpenseBalance") += fdt_Paydetails.Rows(lintRecno)("Balance")
                            End If
                        End If
                    End If
                End If
            Next lintRecno
            fdt_Paydetails.AcceptChanges()


        End If
        Return fdt_Paydetails
    End Function

    ''' <summary>
    ''' Writes one PaymentDisbursement row for each applied detail row (Apply not 0) that belongs to
    ''' one of the payment's transactions, matched by project and invoice number. AmountApplied
    ''' becomes Amount and Type becomes EntryType; UpdatePaidColumn later sums these rows.
    ''' fdt_PayDetails is emptied after a run that reaches the end, even when nothing was written;
    ''' an error leaves it intact.
    ''' </summary>
    Public Sub SaveTEAndELDisbursements(ByRef fdt_PayDetails As DataTable, ByVal PayID As String)
        Dim dma_PayDetail As OleDbDataAdapter
        Dim dmb_PayDetail As OleDbCommandBuilder

        Dim dm_PayDetail As DataTable

        Dim SqlQry As String
        Dim InvNo As String
        Dim projectID As String
        Dim dr_TimExp() As DataRow
        Dim dt_TrID As DataTable
        Dim lintRecord As Integer
        Try
            If fdt_PayDetails.Rows.Count > 0 Then

                SqlQry = "SELECT * FROM PaymentDisbursement WHERE 1=2"

                dma_PayDetail = Nothing
                dmb_PayDetail = Nothing

                dma_PayDetail = New OleDbDataAdapter(SqlQry, DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

                ' The zero-row query yields only the column layout; the adapter's builder supplies
                ' the INSERT.
                dm_PayDetail = gf_GetDataTable2(DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection), SqlQry, True)
                dma_PayDetail.Fill(dm_PayDetail)

                dmb_PayDetail = New OleDbCommandBuilder(dma_PayDetail)

                ' PayID formatting follows the provider: quoted text for "SQL", a GUID literal
                ' otherwise.
                If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then

                    SqlQry = "SELECT TransactionInvNum, ProjectID FROM TransactionTable WHERE PayID = '" & PayID & "';"
                Else
                    SqlQry = "SELECT TransactionInvNum, ProjectID FROM TransactionTable WHERE PayID = {guid {" & PayID & "}};"

                End If

                dt_TrID = gf_GetDataTable(DirectCast(HttpContext.Current.Session("CnGlobal"), OleDbConnection), SqlQry, 1, 100, 1000, True)

                If Not (dt_TrID Is Nothing) AndAlso dt_TrID.Rows.Count > 0 Then
                    For lintRecord = 0 To dt_TrID.Rows.Count - 1

                        projectID = dt_TrID.Rows(lintRecord)("ProjectID") & ""
                        InvNo = dt_TrID.Rows(lintRecord)("TransactionInvNum") & ""


                        dr_TimExp = fdt_PayDetails.Select("ProjectID = '" & gf_CleanString(projectID) & _
                                "' AND [Inv #] = '" & gf_CleanString(InvNo) & "' AND Apply <> 0")

                        If Not (dr_TimExp Is Nothing) AndAlso dr_TimExp.Length > 0 Then
                            Dim newRow As DataRow
                            Dim lintInnerLoop As Integer
                            For lintInnerLoop = 0 To dr_TimExp.Length - 1
                                newRow = dm_PayDetail.NewRow
                                newRow("PaymentDisbursementID") = System.Guid.NewGuid.ToString
                                newRow("PayID") = PayID
                                newRow("TEELID") = dr_TimExp(lintInnerLoop)("ID")
                                newRow("Amount") = dr_TimExp(lintInnerLoop)("AmountApplied")
                                newRow("EntryType") = dr_TimExp(lintInnerLoop)("Type")
                                newRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                                dm_PayDetail.Rows.Add(newRow)
                                ' Update runs after every added row. Rows inserted earlier are
                                ' already accepted, so each call sends only the new one.
                                dma_PayDetail.Update(dm_PayDetail)

                            Next lintInnerLoop
                        End If

                    Next lintRecord

                End If
            End If
            fdt_PayDetails.Rows.Clear()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every disbursement row of one payment. The PayID is wrapped in braces for both
    ''' providers: as a GUID literal when the provider is not "SQL", as a quoted string when it is.
    ''' </summary>
    Public Sub DeletePaymentDisbursement(ByVal ls_PayID As Object)
        Try
            Dim ls_Query As String = ""

            ls_Query = "DELETE FROM PaymentDisbursement WHERE "

            If HttpContext.Current.Session("gs_DataProvider").ToUpper.ToUpper <> "SQL" Then

                ls_Query += "PayID={guid {" & ls_PayID & "}};"

            Else
                ls_Query += "PayID='{" & ls_PayID & "}';"

            End If
            gf_ExecuteQuery(DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection), ls_Query)


        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Resets AmountApplied and Apply on the invoice's rows, then removes every row from
    ''' fdt_PayDetails whatever its invoice.
    ''' </summary>
    Public Sub RevertPaymentDisbursements(ByRef fdt_PayDetails As DataTable, ByVal pInvNo As String)
        Dim lintLoop As Integer

        For lintLoop = 0 To fdt_PayDetails.Rows.Count - 1
            If fdt_PayDetails.Rows(lintLoop)("Inv #") = pInvNo Then
                fdt_PayDetails.Rows(lintLoop)("AmountApplied") = 0
                fdt_PayDetails.Rows(lintLoop)("Apply") = 0
            End If

        Next lintLoop

        fdt_PayDetails.Rows.Clear()
    End Sub

#Region " PRIVATE METHODS "

    ''' <summary>
    ''' Recomputes the project's retainer total. ProjectRetainerPaid from the business object is
    ''' written to the project's ProjectConRetainer. Each phase project (ProjectIsPhase -1 under
    ''' this parent) then gets its PhasePercent share: with a total of 1000, a phase at 25 percent
    ''' gets 250, and a null percent gives 0. Errors are logged, not raised.
    ''' </summary>
    Private Sub UpdateProjectTableForRetainer()
        Dim dt_ProjectTable As DataSet
        Dim da_ProjectTable As OleDbDataAdapter
        Dim i As Integer
        Dim projectStatus As String = "Active"

        Dim ldbl_ProjectRetainerPaid As Double = 0.0

        dt_ProjectTable = New DataSet
        da_ProjectTable = Nothing

        Try

            obj_BL_Payment = New BQENUMS.BL_Payments(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), False)
            ldbl_ProjectRetainerPaid = obj_BL_Payment.ProjectRetainerPaid

            ' OleDb binds "?" parameters by position, so the name given to AddWithValue does not
            ' matter. Appending "" turns Nothing into an empty string.
            m_Query = "SELECT * FROM Project WHERE ProjectID = ?;"
            da_ProjectTable = New OleDbDataAdapter(m_Query, Me.m_OledbConnection)
            da_ProjectTable.SelectCommand.Parameters.AddWithValue("@ProjectID", Me.m_ProjectID & "")

            cb_Transaction = New OleDbCommandBuilder(da_ProjectTable)

            da_ProjectTable.Fill(dt_ProjectTable, "Project")
            With dt_ProjectTable.Tables("Project")
                If .Rows.Count > 0 Then

                    ' The adapter never sends this in-memory change, because only the phase table
                    ' is updated below; the explicit UPDATE statement writes the value.
                    .Rows(0)("ProjectConRetainer") = ldbl_ProjectRetainerPaid
                    projectStatus = .Rows(0)("ProjectStatus")
                    'updating the project table to account for the new retainer total
                    m_Query = "UPDATE Project SET ProjectConRetainer=" & ldbl_ProjectRetainerPaid & " WHERE ProjectID = '" & gf_CleanString(.Rows(0)("ProjectID").ToString) & "'"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), m_Query)
                End If
            End With
            'Update Project Phases  (If Exist)
            m_Query = "SELECT * FROM Project WHERE ProjectIsPhase = -1 AND  ParentProjectID = ?"
            ' The shared command replaces the adapter's select, so the phase rows land in a second
            ' table of the same DataSet.
            m_OledbCommand.CommandText = m_Query
            m_OledbCommand.Parameters.Clear()
            m_OledbCommand.Parameters.AddWithValue("@ParentProjectID", m_ProjectID & "")
            da_ProjectTable.SelectCommand = m_OledbCommand
            da_ProjectTable.Fill(dt_ProjectTable, "PhaseProjectTable")

            With dt_ProjectTable.Tables("PhaseProjectTable")
                Dim str_phasePercent As String
                If .Rows.Count > 0 Then
                    For i = 0 To .Rows.Count - 1
                        'Get Phase Retainer Percent  If AVailable
                        If IsDBNull(.Rows(i)("PhasePercent")) Then
                            str_phasePercent = 0
                        Else
                            str_phasePercent = .Rows(i)("PhasePercent")
                        End If
                        .Rows(i)("ProjectConRetainer") = ldbl_ProjectRetainerPaid * (CDbl(str_phasePercent) / 100)

                    Next i
                    ' Sends the changed phase rows through the command builder attached to this
                    ' adapter.
                    da_ProjectTable.Update(dt_ProjectTable, "PhaseProjectTable")
                End If
            End With

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            If dt_ProjectTable IsNot Nothing Then
                dt_ProjectTable = Nothing
            End If

            If da_ProjectTable IsNot Nothing Then
                da_ProjectTable = Nothing
            End If

            ' Resets the shared command and buffer even after an error, so the next user of
            ' m_OledbCommand starts with no text or parameters.
            m_Query = String.Empty
            m_OledbCommand.CommandText = Nothing
            m_OledbCommand.Parameters.Clear()

        End Try

    End Sub

    ''' <summary>
    ''' Looks up the client's currency when no project is set, otherwise the project's. Only a GUID
    ''' in hyphenated "D" form (no braces) parses; anything else, including no result, gives
    ''' Guid.Empty.
    ''' </summary>
    Private Function GetCurrencyID() As System.Guid
        If m_ProjectID.Trim = String.Empty Then
            m_Query = "SELECT CurrencyID FROM Client WHERE ClientID='" & gf_CleanString(m_ClientID.Trim) & "';"
        Else
            m_Query = "SELECT CurrencyID FROM Project WHERE ProjectID='" & gf_CleanString(m_ProjectID.Trim) & "';"
        End If

        Dim ls_CurID As Object
        ls_CurID = gf_ExecuteQueryScalar(m_Query, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

        Dim lguidCurID As System.Guid
        If System.Guid.TryParseExact(ls_CurID, "D", lguidCurID) Then
            Return lguidCurID
        Else
            Return System.Guid.Empty
        End If
    End Function

    ''' <summary>
    ''' Loads currency format, multiplier and client ID from the invoice's original transaction row
    ''' (PayID null) for the current invoice and project. The parameters bind by position, so their
    ''' order must follow the "?" marks. With no matching row, Rows(0) throws, the handler logs it
    ''' and the fields keep their previous values.
    ''' </summary>
    Private Sub GetInvDetails()
        Dim dt_Invoice As DataTable
        Dim da_Invoice As OleDbDataAdapter = Nothing
        Dim sqlstr As New StringBuilder

        dt_Invoice = New DataTable

        Try
            sqlstr.Append("Select ProjectID,ClientID,CurrentMultiplier,CurrencyDataFormat from TransactionTable Where ")
            sqlstr.Append("TransactionTable.TransactionInvNum=? AND TransactionTable.ProjectID=? ")
            sqlstr.Append("AND  TransactionTable.PayID IS NULL;")
            da_Invoice = New OleDbDataAdapter(sqlstr.ToString, m_OledbConnection)
            da_Invoice.SelectCommand.Parameters.AddWithValue("@TransactionInvNum", m_InvoiceNo & "")
            da_Invoice.SelectCommand.Parameters.AddWithValue("@ProjectID", m_ProjectID & "")
            da_Invoice.Fill(dt_Invoice)

            ' Only the first row is read when several match.
            Me.m_CurrencyDataFormat = dt_Invoice.Rows(0)("CurrencyDataFormat")
            Me.m_CurrentMultiplier = dt_Invoice.Rows(0)("CurrentMultiplier")
            Me._InvClientID = dt_Invoice.Rows(0)("ClientID")

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        Finally
            If dt_Invoice IsNot Nothing Then
                dt_Invoice = Nothing
            End If

            If da_Invoice IsNot Nothing Then
                da_Invoice = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Same lookup by invoice number alone; it also replaces m_ProjectID with the first row's
    ''' project. SaveRetainerTransactionTable calls it for pure retainers that name an invoice.
    ''' </summary>
    Private Sub GetInvDetails(ByVal retrieveProject As Boolean)

        Dim dt_Invoice As DataTable
        Dim da_Invoice As OleDbDataAdapter = Nothing
        Dim sqlstr As New StringBuilder

        dt_Invoice = New DataTable

        Try
            sqlstr.Append("Select ProjectID,ClientID,CurrentMultiplier,CurrencyDataFormat from TransactionTable Where ")
            sqlstr.Append("TransactionTable.TransactionInvNum=? ")
            sqlstr.Append("AND TransactionTable.PayID IS NULL;")
            da_Invoice = New OleDbDataAdapter(sqlstr.ToString, m_OledbConnection)
            da_Invoice.SelectCommand.Parameters.AddWithValue("@TransactionInvNum", m_InvoiceNo & "")
            da_Invoice.Fill(dt_Invoice)

            Me.m_CurrencyDataFormat = dt_Invoice.Rows(0)("CurrencyDataFormat")
            Me.m_CurrentMultiplier = dt_Invoice.Rows(0)("CurrentMultiplier")
            Me.m_ProjectID = CStr(dt_Invoice.Rows(0)("ProjectID"))
            Me._InvClientID = dt_Invoice.Rows(0)("ClientID")

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        Finally
            If dt_Invoice IsNot Nothing Then
                dt_Invoice = Nothing
            End If

            If da_Invoice IsNot Nothing Then
                da_Invoice = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Sets m_CurrentMultiplier to 1 and m_CurrencyDataFormat to "$|,|." first, so those defaults
    ''' stand when no currency row exists; otherwise the last row read wins. Each blank part is
    ''' replaced by its default, e.g. symbol "€" with blank separator and decimal gives "€|,|.".
    ''' </summary>
    Private Sub GetCurrencyMultiplier_Format(ByVal strCurID As System.Guid)
        m_Query = "SELECT CurrentMultiplier, CurrencySymbol, SeparatorChar, DecimalChar FROM CurrencyMultiplier WHERE CurrencyID = '" & strCurID.ToString & "'"
        Dim rsTable As IDataReader

        m_CurrentMultiplier = 1
        m_CurrencyDataFormat = "$|,|."
        rsTable = gf_ExecuteReader(m_Query, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        Try
            Dim s As String = ""
            Do While rsTable.Read()
                m_CurrentMultiplier = IIf(IsDBNull(rsTable("CurrentMultiplier")), 1, rsTable("CurrentMultiplier"))
                s = IIf(rsTable("CurrencySymbol") & "" = "", "$", rsTable("CurrencySymbol")) & "|"
                s = s & IIf(rsTable("SeparatorChar") & "" = "", ",", rsTable("SeparatorChar")) & "|"
                s = s & IIf(rsTable("DecimalChar") & "" = "", ".", rsTable("DecimalChar"))
                m_CurrencyDataFormat = s
            Loop
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' The reader is closed even after a handled error.
            gp_CloseReader(rsTable)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the invoice's original rows for this project with send-bill flag "B", the same flag
    ''' Save puts on the new payment row.
    ''' </summary>
    Private Sub UpdatePrevInvoice()
        Dim strSQL As New StringBuilder
        strSQL.Append("UPDATE TransactionTable SET TransactionInvSendBillFlag='B' WHERE TransactionInvNum='" & gf_CleanString(m_InvoiceNo) & "' ")
        strSQL.Append("AND TransactionTable.ProjectID='" & gf_CleanString(m_ProjectID) & "' AND PayID IS NULL;")
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), strSQL.ToString)
        strSQL = Nothing

    End Sub

    ''' <summary>
    ''' WHERE 1=2 returns no rows, so Fill yields only the columns. The builder then supplies the
    ''' INSERT used by da_Transaction.Update.
    ''' </summary>
    Private Sub GetTransactionTableSchema()

        da_Transaction = New OleDbDataAdapter("SELECT * FROM TransactionTable WHERE 1=2", Me.m_OledbConnection)
        da_Transaction.Fill(m_dt_Transaction)
        cb_Transaction = New OleDbCommandBuilder(da_Transaction)

    End Sub

    ''' <summary>
    ''' Inserts the Payment row for a retainer, with PayRetainer -1 and the PayID shared by the
    ''' retainer transaction row. isWholeRet chooses m_PayAmtApplied or m_PayRemainder, matching the
    ''' amount SaveRetainerTransactionTable stored. Pay method 10 is stored as "A", as in
    ''' UpdatePaymentTable. Errors are logged and nothing is returned.
    ''' </summary>
    Private Sub UpdatePaymentTableforRet(ByVal id As System.Guid, ByVal isWholeRet As Boolean)

        Dim da_Payment As OleDbDataAdapter
        Dim cb_Payment As OleDbCommandBuilder

        Dim dt_PaymentTable As DataTable
        dt_PaymentTable = New DataTable

        da_Payment = New OleDbDataAdapter("SELECT * FROM Payment WHERE 1=2;", Me.m_OledbConnection)
        cb_Payment = New OleDbCommandBuilder(da_Payment)

        Try
            da_Payment.Fill(dt_PaymentTable)
            Dim lNewRow As DataRow = dt_PaymentTable.NewRow
            lNewRow("PayID") = id
            lNewRow("PayDate") = m_PayDate.ToShortDateString
            If isWholeRet Then
                lNewRow("PayAmt") = CType(m_PayAmtApplied, Double)
            Else
                lNewRow("PayAmt") = CType(m_PayRemainder, Double)
            End If


            If m_payMethod = 10 Then
                lNewRow("PayMethod") = "A"
            Else
                lNewRow("PayMethod") = m_payMethod
            End If

            lNewRow("PayRef") = m_PayRef
            lNewRow("PayMemo") = m_PayMemo
            lNewRow("PayRetainer") = -1
            lNewRow("ClientID") = m_ClientID
            lNewRow("PayLastModifiedOn") = Now.Date.ToShortDateString
            lNewRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            dt_PaymentTable.Rows.Add(lNewRow)
            da_Payment.Update(dt_PaymentTable)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            If dt_PaymentTable IsNot Nothing Then
                dt_PaymentTable = Nothing
            End If
            If da_Payment IsNot Nothing Then
                da_Payment = Nothing
            End If
        End Try
    End Sub

#End Region

End Class
End Namespace
