' Builds an invoice's transaction history as a DataTable for the print layout. GetDataTable
' creates a four-column table and hands it by reference to fp_FillHistoryGrid. That sub runs one
' UNION query over TransactionTable and Payment, labels each row with its transaction type, and
' swaps in the table the query returns. If the invoice number is empty, or an exception is raised
' before that swap, the caller gets back the empty four-column table. The database connection is
' read from the current web session under the key cnGlobal.
Option Strict Off
Option Explicit On
Imports System.Web
Imports WELLEZA.ServerSide
Public Class clsCollection_DataStore

    ''' <summary>
    ''' The columns added here survive only on the empty path. A successful fill replaces dt with
    ''' the table gf_GetDataTable2 returns, whose columns follow the query aliases, including
    ''' ProjectID and TranID.
    ''' </summary>
    Public Shared Function GetDataTable(pInvNum As String) As DataTable

        Dim dt As DataTable = New DataTable("Names")

        Dim pType As DataColumn = New DataColumn("TranType")
        Dim pDate As DataColumn = New DataColumn("TranDate")
        Dim pNum As DataColumn = New DataColumn("Invoice")
        Dim pAmount As DataColumn = New DataColumn("Amount")

        dt.Columns.AddRange(New DataColumn() {pType, pDate, pNum, pAmount})

        fp_FillHistoryGrid(pInvNum, dt)

        Return dt

    End Function

    ''' <summary>
    ''' dt is ByRef so that the table built from the query reaches GetDataTable. Assigning to it is
    ''' the only way this sub hands back a result.
    ''' </summary>
    Private Shared Sub fp_FillHistoryGrid(ByVal ls_InvNum As String, ByRef dt As DataTable)
        'fills in the payment history on print layout
        Dim ls_SQL As String
        Try

            ' With an empty invoice number no query runs, and dt keeps its bare columns.
            If ls_InvNum = "" Then Exit Sub
            ' Doubles single quotes so the number stays inside the SQL string literal, for example
            ' 12'3 becomes 12''3. Every branch below reuses this value.
            Dim ls_InvNumSql As String = Replace(ls_InvNum, "'", "''")
            ' A row whose join finds no Payment has a null PayMethod, so the PayMethod tests in
            ' this branch and in the Credit, Debit, Writeoff and Retainer Used branches drop that
            ' row.
            ls_SQL = "SELECT 'Payment' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_SQL = ls_SQL & "TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_SQL = ls_SQL & "TransactionTable.PayID AS TranID "
            ls_SQL = ls_SQL & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ' Methods 3, 6, 4 and A are left out here because the Credit, Debit, Writeoff and
            ' Retainer Used branches list them under their own type.
            ls_SQL = ls_SQL & "WHERE (TransactionTable.PayID IS NOT NULL) AND (TransactionTable.TransactionInvNum = '" & ls_InvNumSql & "') AND (Payment.PayMethod<>'3') AND (Payment.PayMethod<>'6') AND (Payment.PayMethod<>'4') AND (Payment.PayMethod<>'A')"

            ' UNION rather than UNION ALL, so rows that are identical in every selected column
            ' appear once.
            ls_SQL = ls_SQL & "UNION "
            ' Retainer Applied rows have no PayID, so they take the invoice date and TransactionID
            ' instead. Only positive retainer amounts are listed, and the amount is negated.
            ls_SQL = ls_SQL & "SELECT 'Retainer Applied' AS TranType, TransactionTable.InvoiceDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_SQL = ls_SQL & "-1*TransactionTable.InvRetainerAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionID AS TranID "
            ls_SQL = ls_SQL & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_SQL = ls_SQL & "WHERE (TransactionTable.InvRetainerAmtApplied>0) AND (TransactionTable.PayID IS NULL) "
            ls_SQL = ls_SQL & "AND (TransactionTable.TransactionInvNum = '" & ls_InvNumSql & "') "

            ls_SQL = ls_SQL & "UNION "
            ' Method A amounts are negated, so 150 applied shows as -150.
            ls_SQL = ls_SQL & "SELECT 'Retainer Used' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_SQL = ls_SQL & "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_SQL = ls_SQL & "TransactionTable.PayID AS TranID "
            ls_SQL = ls_SQL & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_SQL = ls_SQL & "WHERE (Payment.PayMethod = 'A') AND (TransactionTable.PayID IS NOT NULL) "
            ls_SQL = ls_SQL & "AND (TransactionTable.TransactionInvNum = '" & ls_InvNumSql & "') "

            ls_SQL = ls_SQL & "UNION "
            ls_SQL = ls_SQL & "SELECT 'Credit' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_SQL = ls_SQL & "TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_SQL = ls_SQL & "TransactionTable.PayID AS TranID "
            ls_SQL = ls_SQL & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_SQL = ls_SQL & "WHERE (TransactionTable.PayID IS NOT NULL) "
            ls_SQL = ls_SQL & "AND (TransactionTable.TransactionInvNum = '" & ls_InvNumSql & "') AND (Payment.PayMethod='3') "

            ls_SQL = ls_SQL & "UNION "
            ls_SQL = ls_SQL & "SELECT 'Debit' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_SQL = ls_SQL & "TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_SQL = ls_SQL & "TransactionTable.PayID AS TranID "
            ls_SQL = ls_SQL & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_SQL = ls_SQL & "WHERE (TransactionTable.PayID IS NOT NULL) "
            ls_SQL = ls_SQL & "AND (TransactionTable.TransactionInvNum = '" & ls_InvNumSql & "') AND (Payment.PayMethod='6') "

            'writeoffs
            ls_SQL = ls_SQL & "UNION "
            ls_SQL = ls_SQL & "SELECT 'Writeoff' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_SQL = ls_SQL & "TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_SQL = ls_SQL & "TransactionTable.PayID AS TranID "
            ls_SQL = ls_SQL & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_SQL = ls_SQL & "WHERE (TransactionTable.PayID IS NOT NULL) "
            ls_SQL = ls_SQL & "AND (TransactionTable.TransactionInvNum = '" & ls_InvNumSql & "') AND (Payment.PayMethod='4');"

            ' Replaces the caller's table only if this call returns. If it throws, the catch
            ' leaves dt as it was.
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), ls_SQL, True)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

End Class

''' <summary>
''' Four text properties that parallel the TranType, TranDate, Invoice and Amount columns declared
''' in GetDataTable.
''' </summary>
Public Class clsCollection_Names
    Public Property TransType As String
    Public Property TransDate As String
    Public Property TransInvNum As String
    Public Property TransAmount As String
End Class
