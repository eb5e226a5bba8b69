Option Explicit On

Imports WebSuite.WebGlobal
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Exception
Imports System.Math
Imports BQTimeLock2015Netx64

Partial Public Class br
    Inherits BasePage


#Region "Form Object Declarations"

#End Region  'Form Object Declarations

#Region "Local Function ff_IsDuplicateInvoice - Checks to See if the Invoice has been Entered Already"

    ''' <summary>
    ''' True when a non-joint transaction already has this invoice number after trimming. Quotes are
    ''' doubled for the SQL literal.
    ''' </summary>
    Private Function ff_IsDuplicateInvoice(ByVal strInvNum As String) As Boolean

        Try

            Dim strSQL As String
            Dim dgridCnt As Integer

            strSQL = "SELECT COUNT(*) FROM TransactionTable "
            strSQL = strSQL & " WHERE TransactionInvNum = '" & Replace(Trim(strInvNum), "'", "''") & "' AND TransactionJointInv <> -1;"
            dgridCnt = CInt(gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection), "Number"))

            If dgridCnt > 0 Then
                Return True
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally

        End Try

        ' A failed count is reported through the handler and treated as not a duplicate.
        Return False

    End Function

#End Region  'Local Function ff_IsDuplicateInvoice - END


#Region "sub fp_CalcInvTotals  Calculates Invoice Totals on Save"

    'NOTES: fp_CalcInvTotals updates both the Transaction Table and the memory resident datatable
    Private Sub fp_CalcInvTotals( _
        ByRef transaction As Guid, _
        ByRef project As String, _
        ByRef rsTrans2 As DataTable)

        Dim daTrans As OleDbDataAdapter                           'Data Adapter Object
        Dim dsEmp As New DataSet                                        'Dataset Object
        Dim rowArray() As DataRow                                       'Datarow Array (Payment)
        Dim rowArrayTrans() As DataRow                                  'Datarow Array (Transaction)
        Dim int_cols As Integer                                         'Counter Variables
        Dim strSQL As String                                            'String Variable
        Dim dblAmountBillabletoDate As Double                           'Holds Temporary calculated value in the loop
        Dim dblAmountPaidtoDate As Double                               'Holds Temporary calculated value in the loop
        Dim dblAmountCreditedtoDate As Double                           'Holds Temporary calculated value in the loop
        Dim dblAmountWrittenOfftoDate As Double                         'Holds Temporary calculated value in the loop
        Dim dblAmountOwedtoDate As Double                               'Holds Temporary calculated value in the loop
        Dim dblAmountBillableCalc As Double                             'Holds Temporary calc
        Dim dblTotAppliedByRet As Double                                'Holds Temporary calc
        Dim dblHoursWorked As Double                                    'Holds Temporary calc
        Dim strLastBillDate As String                                   'Holds Temporary calc
        Dim dblLastBillAmt As Double                                    'Holds Temporary calc
        Dim dblLastBillPayAmt As Double                                 'Holds Temporary calc
        Dim strLastBillPayDate As String                                'Holds Temporary calc
        Dim z_PayID_Temp As Guid                                        'Holds Temporary Value
        Dim int_CheckTransPayAmtApplied As Integer                      'Holds Temporary Value
        Dim strPayMeth As String                                        'Holds Temporary Value
        Dim strPayDate As String                                        'Holds Temporary Value
        Dim strTransPayAmtApplied As String                             'Holds Temporary Value
        Dim strInvBillAmt As String                                     'Holds Temporary Value
        Dim HoldTransInvDate As String                                  'Holds Temporary Value
        Dim strLastInvDate As String                                    'Holds Temporary Value
        Dim strPayID As String                                          'Holds Temporary Value
        Dim strDataProvider As String

        ' strDataProvider is the session number format with commas changed to dots. It is the
        ' FORMAT pattern for the Access query below.
        strDataProvider = CStr(Session("NumberFormat")).Replace(",", ".")

        Try

            'Initialize the variables and objects for the calculations
            dblAmountBillabletoDate = 0
            dblAmountPaidtoDate = 0
            dblAmountCreditedtoDate = 0
            dblAmountWrittenOfftoDate = 0
            dblAmountOwedtoDate = 0
            dblHoursWorked = 0

            'Used in calcs for each bill
            'Holds Last Bill's Amount and Last Bill's Payment Amount
            dblLastBillAmt = 0
            dblLastBillPayAmt = 0
            strLastBillDate = CStr(0)
            dblTotAppliedByRet = 0
            dblAmountBillableCalc = 0

            strLastInvDate = CStr(0)
            int_CheckTransPayAmtApplied = -1

            'Holds Most Recent Pay Method for Invoice
            strPayMeth = "5"

            'Holds the last invoice number received in this transaction
            strLastInvDate = CStr(0)
            ' 1800 is earlier than any real date, so the first row compared always wins.
            strLastBillPayDate = "1/1/1800"
            HoldTransInvDate = "1/1/1800"
            strLastBillDate = ""

            Dim strSQLPayment As String
            Dim cnTran As OleDbConnection
            Dim rsTemp As DataTable
            Dim rsPayment As DataTable

            'OPEN UP CONNECTION
            cnTran = CType(Session("cnGlobal"), OleDbConnection)

            ' The whole Payment table is read once and searched in memory for each payment row.
            strSQLPayment = "SELECT PayID, PayMethod, PayDate FROM Payment;"

            daTrans = New OleDbDataAdapter(strSQLPayment, cnTran)
            daTrans.Fill(dsEmp, "Payment")

            rsPayment = dsEmp.Tables("Payment")

            'Make strSQL equal to Select statement
            strSQL = "SELECT * FROM TransactionTable"
            strSQL = strSQL & " WHERE ProjectID = '" & Replace(project, "'", "''") & "' And "
            ' The transaction being saved is left out, as are rows whose invoice number is '0'.
            strSQL = strSQL & "(TransactionID <> '{" & transaction.ToString & "}') And TransactionInvNum <> '0';"

            ' The same adapter now fills the project's transactions into a second table.
            daTrans.SelectCommand.CommandText = strSQL

            'Open Table Trans and Fill it with info
            daTrans.Fill(dsEmp, "Trans")

            'Sets rsTemp = to the Temporary DataTable Trans
            rsTemp = dsEmp.Tables("Trans")

            'Start of the For Loop through the Temporary Table

            For int_cols = 0 To dsEmp.Tables("Trans").Rows.Count - 1

                ' A row with no PayID is an invoice line. Any other row is a payment applied to an
                ' invoice.
                If IsDBNull(rsTemp.Rows(int_cols).Item("PayID")) Then
                    strPayID = ""
                Else
                    Dim tmpGUID3 As System.Guid = CType(rsTemp.Rows(int_cols).Item("PayID"), System.Guid)
                    strPayID = tmpGUID3.ToString
                End If

                'Start of the Select Case
                Select Case strPayID

                    'If the Temporary Table PayID does not contain a value then...
                    Case "", "0"

                        'Holds the Invoice Billed Amount from the Current Record
                        'This line may have to change to allow for a null amount from the
                        'Temporary Table (check this if errors occur)
                        strInvBillAmt = CStr(rsTemp.Rows(int_cols).Item("TransactionInvBillAmt") & "")
                        ' Empty bill amounts count as zero.
                        If strInvBillAmt = "" Then strInvBillAmt = "0"

                        'Sets dblAmountBillabletoDate = to itself plus the value of strInvBillAMt
                        dblAmountBillabletoDate = dblAmountBillabletoDate + CDbl(strInvBillAmt)

                        'Checks to see if the Invoice Date of the Record is later than the Last Invoice Date or if the
                        'Invoice Dates are the same and the Invoice Number is not smaller than the last, then...
                        If CDate(HoldTransInvDate) < dsEmp.Tables("Trans").Rows(int_cols).Item("InvoiceDate") Or _
                            (HoldTransInvDate = CStr(dsEmp.Tables("Trans").Rows(int_cols).Item("InvoiceDate")) And _
                                UCase(strLastInvDate) <= UCase(dsEmp.Tables("Trans").Rows(int_cols).Item("TransactionInvNum"))) Then

                            ' This row becomes the last bill when its date is later, or on the
                            ' same date when its invoice number sorts at or after the last one.
                            ' That is a string comparison, so "10" sorts before "9".
                            strLastInvDate = CStr(rsTemp.Rows(int_cols).Item("TransactionInvNum"))
                            HoldTransInvDate = CStr(rsTemp.Rows(int_cols).Item("InvoiceDate"))
                            strInvBillAmt = CStr(rsTemp.Rows(int_cols).Item("TransactionInvBillAmt") & "")
                            If strInvBillAmt = "" Then strInvBillAmt = "0"
                            dblLastBillAmt = CDbl(strInvBillAmt)
                            strLastBillDate = HoldTransInvDate

                        End If

                        'This is the end of the record for the criteria above for unpaid invoices

                    Case Else  'This is the other criteria when there is a value in PayID

                        ' The retainer amount counts for every payment row, whatever the payment
                        ' method.
                        strTransPayAmtApplied = CStr(rsTemp.Rows(int_cols).Item("InvRetainerAmtApplied") & "")
                        If strTransPayAmtApplied = "" Then strTransPayAmtApplied = "0"
                        dblTotAppliedByRet = dblTotAppliedByRet + CDbl(strTransPayAmtApplied)

                        'Checks the value from the current record against the value of z_PayID_Temp
                        If z_PayID_Temp.Equals(rsTemp.Rows(int_cols).Item("PayID")) = False Then

                            ' The Payment lookup runs only when the PayID differs from the one
                            ' held. Rows for the same payment reuse its method and date, and a
                            ' PayID missing from Payment keeps the previous method and date.
                            Dim tmpGUID4 As System.Guid = CType(rsTemp.Rows(int_cols).Item("PayID"), System.Guid)
                            z_PayID_Temp = tmpGUID4

                            rowArray = rsPayment.Select("PayID = '" & z_PayID_Temp.ToString & "'")

                            If rowArray.Length > 0 Then

                                'This was added to correct errors in the Payment table where the PayMethod is not filled in correctly
                                strPayMeth = CStr(rowArray(0).Item("PayMethod") & "")
                                If strPayMeth = "" Then strPayMeth = "5"
                                strPayDate = CStr(rowArray(0).Item("PayDate"))

                            End If

                        End If

                        'Checks to see if the PayDate of the current payment is on or after the Last Bill Pay Date
                        If strPayDate <> "" AndAlso CDate(strLastBillPayDate) <= CDate(strPayDate) Then

                            ' Dates that tie still replace the held payment, so the last row read
                            ' with the latest date sets the last payment amount.
                            strLastBillPayDate = strPayDate
                            Dim tmpGUID5 As System.Guid = CType(rsTemp.Rows(int_cols).Item("PayID"), System.Guid)
                            z_PayID_Temp = tmpGUID5
                            dblLastBillPayAmt = CDbl(rsTemp.Rows(int_cols).Item("TransactionPayAmtApplied"))
                        End If

                        strTransPayAmtApplied = CStr(rsTemp.Rows(int_cols).Item("TransactionPayAmtApplied") & "")
                        'End of sub if above

                        If strTransPayAmtApplied = "" Then strTransPayAmtApplied = "0"

                        'Start of the SelectCase statemnt for calculation of the amounts by Pay Method
                        Select Case strPayMeth

                            'CheckMethod case statement for strPayMeth values of 1, 2, 5, 7, 8, 9, A, 12, 13, 14
                            '(this case statement will correctly calculate the Amount Paid to Date)
                            Case "1", "2", "5", "7", "8", "9", "A", "12", "13", "14"
                                ' Codes 6 and 11 also add to the amount paid. A code in none of
                                ' these lists adds to no total, though its retainer amount was
                                ' already counted above.
                                dblAmountPaidtoDate = dblAmountPaidtoDate + CDbl(strTransPayAmtApplied)

                            Case "3" 'CheckMethod case statement for strPayMeth values of 3 (sets Amount Credited)
                                dblAmountCreditedtoDate = dblAmountCreditedtoDate + CDbl(strTransPayAmtApplied)

                            Case "4" 'CheckMethod case statement for strPayMeth values of 4 (sets Amount Written Off)
                                dblAmountWrittenOfftoDate = dblAmountWrittenOfftoDate + CDbl(strTransPayAmtApplied)

                            Case "6", "11" 'CheckMethod case statement for strPayMeth values of 6 and 11 (Pay Type is Retainer)
                                dblAmountPaidtoDate = dblAmountPaidtoDate + CDbl(strTransPayAmtApplied)

                        End Select

                End Select

            Next
            ''End of the For Loop

            'Calculation for Amount Owed to Date by the unpaid invoice
            rsTemp = Nothing
            'Sets the Amount Owed to be equal to the Amount Billed minus the sum of Amount Paid, Amount Credited
            'and the Amount Written off
            dblAmountOwedtoDate = dblAmountBillabletoDate - (dblAmountPaidtoDate + dblAmountCreditedtoDate + dblAmountWrittenOfftoDate)

            'Initializes variables for the calculation of the Hours Worked
            strSQL = "SELECT Sum(TimeEntry.TEHours) AS SumOfTEHours "
            strSQL = strSQL & "From Timeentry "
            strSQL = strSQL & "WHERE (((TimeEntry.TransactionID)= '" & transaction.ToString & "') AND "
            strSQL = strSQL & "((TimeEntry.TEBillStatus)='P'));"

            Dim dblFieldValueBT As Double

            'Stores the query result into the double variable dblFieldValueBT
            dblFieldValueBT = gf_ExecuteQueryScalar(strSQL, CType(Session("CnGlobal"), OleDbConnection), "Double")

            dblHoursWorked = 0
            If Not IsDBNull(dblFieldValueBT) Then
                dblHoursWorked = dblFieldValueBT
            Else
                dblHoursWorked = 0
            End If

            ' SQL Server rounds each entry to 2 places before adding them. Three entries of 0.334
            ' then sum to 0.99, not the 1.00 from rounding the sum.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                'Did this to round before the sum is taken, format option in SQL was not rounding correctly
                'And on calculating the sum in Access from the web did not correctly round the sum
                strSQL = "SELECT SUM(ROUND(CAST((TimeEntry.WUD)*TEHours*TEBillRate AS Decimal(14,4)),2)) AS AmtBillabletoDate "
            Else
                strSQL = "SELECT SUM(FORMAT((TimeEntry.WUD)*TEHours*TEBillRate,'" & strDataProvider & "')) AS AmtBillabletoDate "
            End If

            strSQL = strSQL & "FROM TimeEntry "
            strSQL = strSQL & "WHERE (((TimeEntry.TransactionID)= '" & transaction.ToString & "') AND "
            strSQL = strSQL & "((TimeEntry.TEBillStatus)='P'));"

            'Stores the query result into the double variable dblFieldValueBT
            dblFieldValueBT = 0
            dblFieldValueBT = gf_ExecuteQueryScalar(strSQL, CType(Session("CnGlobal"), OleDbConnection), "Double")

            ' The hours-times-rate total is rounded to gs_DecimalPlacesForAmounts places.
            dblFieldValueBT = FormatNumber(dblFieldValueBT, gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

            dblAmountBillableCalc = dblFieldValueBT


            strSQL = "SELECT SUM(ELChgAmt) AS AmtBillabletoDate "
            strSQL = strSQL & "From ExpenseLog "
            strSQL = strSQL & "WHERE (((ExpenseLog.TransactionID)= '" & transaction.ToString & "') AND "
            strSQL = strSQL & "((ExpenseLog.ElBilled)='P'));"

            dblFieldValueBT = 0
            dblFieldValueBT = gf_ExecuteQueryScalar(strSQL, CType(Session("CnGlobal"), OleDbConnection), "Double")

            dblAmountBillableCalc = dblAmountBillableCalc + dblFieldValueBT


            ' Only the first matching row is updated. The change goes into rsTrans2 and, through
            ' f_daTransaction, into the database.
            rowArrayTrans = rsTrans2.Select("TransactionID = '" & transaction.ToString & "'")

            If rowArrayTrans IsNot Nothing Then
                If rowArrayTrans.Length > 0 Then

                    rowArrayTrans(0).Item("calcAmtBilledtoDate") = dblAmountBillabletoDate
                    rowArrayTrans(0).Item("calcAmtPaidtoDate") = dblAmountPaidtoDate
                    rowArrayTrans(0).Item("calcAmtCreditedtoDate") = dblAmountCreditedtoDate
                    rowArrayTrans(0).Item("calcAmtWriteOfftoDate") = dblAmountWrittenOfftoDate
                    ' This first update sends the four running totals. The second update below
                    ' sends the remaining fields.
                    f_daTransaction.Update(rsTrans2)

                    rowArrayTrans(0).Item("calcAmtOwedToDate") = dblAmountOwedtoDate
                    rowArrayTrans(0).Item("calcHoursWorked") = dblHoursWorked
                    rowArrayTrans(0).Item("calcLastBillAmt") = dblLastBillAmt
                    rowArrayTrans(0).Item("calcLastBillPayAmt") = dblLastBillPayAmt
                    ' The last bill date is written only when an unpaid invoice row was found.
                    ' Otherwise the stored date is left alone.
                    If strLastBillDate <> "" Then rowArrayTrans(0).Item("calcLastBillDate") = CDate(strLastBillDate)
                    rowArrayTrans(0).Item("calcTotRetAmtApplied") = dblTotAppliedByRet
                    ' This holds the invoice number of the last bill chosen in the loop.
                    rowArrayTrans(0).Item("calcLastBillInvNum") = strLastInvDate

                    f_daTransaction.Update(rsTrans2)

                End If
            End If


        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            rowArray = Nothing
            rowArrayTrans = Nothing
            dsEmp.Dispose()
            daTrans.Dispose()
        End Try

    End Sub
#End Region


#Region "Local Sub - Updates the Number for Non-Numerical Invoice Numbering"
    Private Sub subUpdateLastInvNum(ByVal strInv() As String)

        Dim strAlpha As String
        Dim strNumMemory As String
        Dim strCurInv As String
        Dim IsAlpha As Boolean
        Dim intAsc As Integer
        Dim NumArray() As Long = New Long(strInv.GetUpperBound(0)) {}
        Dim Max As Long
        Dim int_i As Integer
        Dim int_j As Integer
        Dim BeginNum As Integer
        Dim int_NumLen As Integer
        Dim strZeros As String
        Dim int_k As Integer
        Dim int_l As Integer
        Dim int_n As Integer
        Dim int_z As Short
        Dim intZeroCount As Short
        Dim intOpenBracketLoc As Integer
        Dim intClosedBracketLoc As Integer
        Dim strFrontLockStep As String

        Dim int_x As Integer

        'Procedure:

        Try

            For int_i = 0 To strInv.GetUpperBound(0)
                IsAlpha = False

                'Designed to segregate number string from alpha string.
                'Searches for alpha characters eventually moving out of
                'loop once first alpha value is found

                For int_j = 0 To strInv(int_i).Length - 1
                    ' Character codes 48 to 57 are '0' to '9'. Anything else marks the entry as
                    ' mixed.
                    intAsc = Asc(strInv(int_i).Substring(int_j, 1))
                    If ((intAsc < 48) Or (intAsc > 57)) Then
                        IsAlpha = True
                        Exit For
                    End If
                Next int_j

                'If value in strInv() is all numeric then place value
                'of the array into the corresponding value of the NumArray()
                If Not IsAlpha Then
                    ' An empty entry passes the digit test and fails here, and the outer handler
                    ' then ends the procedure without saving.
                    NumArray(int_i) = Convert.ToInt64(strInv(int_i).Trim)

                Else

                    'If the value in strInv() is numeric with an
                    'alpha then seperate the value of string
                    'seperating the alpha characters and numeric characters

                    BeginNum = CInt((strInv(int_i).Length - 1) / 2)


                    ' Scan back from the middle for the nearest non-digit. CInt on a .5 value
                    ' rounds to even, so length 4 gives a middle of 2 and length 6 gives 2. Worked
                    ' example "INV123A": the middle is 3, and 'V' at index 2 is found, so the
                    ' digits start at 3.
                    int_x = -1
                    For int_k = BeginNum To 0 Step -1
                        intAsc = Asc(strInv(int_i).Substring(int_k, 1))

                        'If value in strInv() is alpha then remember
                        'the position of the last alpha character
                        If ((intAsc < 48) Or (intAsc > 57)) Then
                            int_x = int_k
                            Exit For
                        End If
                    Next int_k

                    int_NumLen = 0
                    ' Scan forward from the start of the digits for the first non-digit. int_NumLen holds its
                    ' index, an end position rather than a length. For "INV123A" it stops at 'A'
                    ' (index 6), so Substring(3, 3) gives "123".
                    For int_l = int_x + 1 To strInv(int_i).Length - 1
                        intAsc = Asc(strInv(int_i).Substring(int_l, 1))
                        If intAsc < 48 Or intAsc > 57 Then
                            int_NumLen = int_l
                            Exit For
                        End If
                    Next

                    int_x = int_x + 1

                    ' No non-digit after the middle means the digits run to the end. For "AB12":
                    ' start 2, end 4, value 12.
                    If int_NumLen < int_x Then
                        int_NumLen = strInv(int_i).Length
                    End If

                    If int_NumLen < int_x Then
                        NumArray(int_i) = 0
                    Else
                        Try
                            NumArray(int_i) = Convert.ToInt64(strInv(int_i).Substring(int_x, int_NumLen - int_x))
                        Catch ex As Exception

                            ' An empty or non-digit slice, or a value too large for Int64, scores
                            ' 0 for this entry instead of ending the whole procedure.
                            NumArray(int_i) = 0
                        End Try
                    End If


                End If
            Next int_i

            'Sets Max to the first numeric value within the NumArray()
            Max = NumArray(0)

            'Checks the value of Max to the rest of the values in the NumArray()
            'and sets Max to the Maximum value of the rest of the NumArray()
            For int_n = 0 To NumArray.GetUpperBound(0)
                ' Max is seeded from the first entry. An empty array raises on that read, so
                ' nothing is saved.
                If Max < NumArray(int_n) Then Max = NumArray(int_n)
            Next int_n


            'If the prev invoice contains a bracketed Number, e.g. 5-P{001}
            'then seperate the bracketed part
            intOpenBracketLoc = Session("LastInvNum").ToString.IndexOf("{")

            ' Split the last invoice number around the braces. "5-P{001}" gives front "5-P",
            ' counter "001" and an empty tail.
            If intOpenBracketLoc >= 0 Then

                intClosedBracketLoc = Session("LastInvNum").ToString.IndexOf("}", intOpenBracketLoc)

                If intClosedBracketLoc > 0 And intClosedBracketLoc > intOpenBracketLoc Then
                    strFrontLockStep = Session("LastInvNum").ToString.Substring(0, intOpenBracketLoc)
                    strNumMemory = Session("LastInvNum").ToString.Substring(intOpenBracketLoc + 1, intClosedBracketLoc - intOpenBracketLoc - 1)
                    strAlpha = Session("LastInvNum").ToString.Substring(intClosedBracketLoc + 1)
                End If

            End If

            'If the MAX variable is greater than the strNumMemory then
            'begin to build the string variable for the next invoice number by
            'starting with the front part then adding the difference
            'between the length of the MAX value and the string memory value
            'resulting in a number with sufficient zeros
            'followed by the alpha characters after the bracket
            If Max > CType(strNumMemory, Int64) Then
                strZeros = ""
                ' The counter keeps the width of the bracketed part. "{001}" with Max 7 gives two
                ' zeros and "{007}". With Max 1234 the count is negative, the loop does not run,
                ' and the width grows to "{1234}".
                intZeroCount = CShort(strNumMemory.Length - Convert.ToString(Max).Length)
                For int_z = 0 To intZeroCount - 1
                    strZeros = strZeros & "0"
                Next int_z
                strCurInv = strFrontLockStep & "{" & strZeros & CStr(Max) & "}" & strAlpha
            Else
                ' When no entry beats the stored counter, the previous counter is saved unchanged,
                ' so the counter never goes down.
                strCurInv = strFrontLockStep & "{" & strNumMemory & "}" & strAlpha
            End If

            ' The result is stored under the "INV" key.
            Call gp_UpdateInvoiceNum(Session, "INV", strCurInv)

            Exit Sub

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally

        End Try
    End Sub
#End Region

#Region "Local Sub - Update Project Percentages"

    Private Sub UpdateProjectPercentages()

        'Purpose: Updates the Percent Complete of the Projects submitted on the web form
        'Arguments:

        Dim strSQL As String

        Dim m_Int As Short

        Try

            strSQL = ""

            If fs_ProjID Is Nothing Then

                Exit Sub

            End If

            ' At most 2001 projects are processed. The loop stops at the end of fs_ProjID or at
            ' the first blank ID, and later entries are ignored.
            For m_Int = 0 To 2000

                If fs_ProjID.Length <= m_Int Then
                    Exit Sub
                End If

                If Trim(fs_ProjID(m_Int)) = "" Then
                    Exit For
                End If

                ' fs_PercentComplete needs an entry for every ID before the first blank one, or
                ' the index raises and the rest are skipped.
                strSQL = "UPDATE PROJECT SET PercentComplete = " & gf_ConvertNumToUSDecimal(fs_PercentComplete(m_Int)) & " WHERE "
                strSQL = strSQL & "ProjectID = '" & Replace(fs_ProjID(m_Int), "'", "''") & "';"

                ' Each project is updated by its own statement, so an error leaves the earlier
                ' updates in place.
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)

            Next m_Int

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

#End Region

End Class
