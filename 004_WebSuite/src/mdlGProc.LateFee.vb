' Computes and records a late fee for one invoice transaction. It reads the invoice's dates,
' number, project and accounts. It stops for invoices that are themselves late-fee invoices or
' still inside the grace period. It then measures days late from the invoice date, or from the
' newest late-fee invoice already linked to it, and charges balance × rate% × days/30. Finally it
' picks an unused "-LF" invoice number, inserts a header row into TransactionTable and one
' ManInvDetail line, and passes the new transaction to gp_InsertInvoicesIntoAR. It returns "0"
' when no fee applies, text starting "Error:" on failure, or the fee amount as a string.
Imports System.Data.OleDb
Imports System.Web

Partial Public Module mdlGProc
    ''' <summary>
    ''' pTransactionID is GUID text without braces, because the queries wrap it in braces
    ''' themselves. pIRate is a percent charged per 30 days. Every query runs on the session's
    ''' cnGlobal connection, and its form depends on the session's gs_DataProvider.
    ''' </summary>
    Function gf_CalculateLateFee(ByVal pTransactionID As String, ByVal pDateAsOf As Date, ByVal pGraceDays As Integer, ByVal pIRate As Decimal, ByVal pBalance As Decimal) As String

        Dim lDaysLate As Integer
        Dim lDaysPastDue As Integer
        Dim lGlobalDate As Date = CDate("01/01/1900")
        Dim lSQLString As String
        Dim lDestClientID As String
        Dim lDestClientCon As String
        Dim lDestCurrency As String
        Dim lPrevDate As Date
        Dim lGlobalLastLateFee As String = ""
        Dim lGlobalTransInvNum As String = ""
        Dim lNum As String
        Dim lNewTransInvNum As String
        Dim lNewDetailID As String
        Dim lRecordSet As DataTable
        Dim lITotal As Decimal
        Dim ldRecResult As String
        Dim lProjectID As String = ""
        Dim lDepRate_Rec As Single
        Dim lDepAmt_For As String = ""
        Dim lIsLateFeeInv As String = ""
        Dim lClassID As String
        Dim lIncomeAccountID As String
        Dim lARAccountID As String
        Dim lNewARTransactionID As String

        ' A zero rate returns "0" before any database work is done.
        If pIRate = 0 Then Return "0"
        lARAccountID = ""
        lIncomeAccountID = ""
        lClassID = ""
        lSQLString = "SELECT InvoiceDate, TransactionDate,TransactionInvNum, ProjectID, IsLateFeeInvoice,ClassID,ARAccountID,IncomeAccountID " &
                     "FROM TransactionTable "
        ' The SQL provider takes a quoted, braced GUID literal, and any other provider takes the
        ' {guid {...}} form. Every later GUID filter in this function follows the same split.
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            lSQLString = lSQLString & "WHERE (TransactionID = '{" & gf_CleanString(pTransactionID) & "}');"
        Else
            lSQLString = lSQLString & "WHERE (TransactionID = {guid {" & gf_CleanString(pTransactionID) & "}});"
        End If

        lRecordSet = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), lSQLString, True)
        If Not lRecordSet Is Nothing Then
            If lRecordSet.Rows.Count > 0 Then
                If Not IsDBNull(lRecordSet.Rows(0).Item("InvoiceDate")) Then
                    lGlobalDate = lRecordSet.Rows(0).Item("InvoiceDate")
                ElseIf Not IsDBNull(lRecordSet.Rows(0).Item("TransactionDate")) Then
                    lGlobalDate = lRecordSet.Rows(0).Item("TransactionDate")
                End If
                lGlobalTransInvNum = lRecordSet.Rows(0).Item("TransactionInvNum") & ""
                lProjectID = lRecordSet.Rows(0).Item("ProjectID") & ""
                If Not IsDBNull(lRecordSet.Rows(0).Item("IsLateFeeInvoice")) Then
                    lIsLateFeeInv = lRecordSet.Rows(0).Item("IsLateFeeInvoice")
                Else
                    lIsLateFeeInv = "0"
                End If
                If Not IsDBNull(lRecordSet.Rows(0).Item("ClassID")) Then
                    lClassID = lRecordSet.Rows(0).Item("ClassID").ToString
                End If
                ' A blank or null account on the invoice falls back to the module-level defaults
                ' ccARAccount and ccDefaultIncomeAccount.
                If Not String.IsNullOrWhiteSpace(lRecordSet.Rows(0).Item("ARAccountID").ToString) Then
                    lARAccountID = lRecordSet.Rows(0).Item("ARAccountID")
                Else
                    lARAccountID = ccARAccount
                End If
                If Not String.IsNullOrWhiteSpace(lRecordSet.Rows(0).Item("IncomeAccountID").ToString) Then
                    lIncomeAccountID = lRecordSet.Rows(0).Item("IncomeAccountID")
                Else
                    lIncomeAccountID = ccDefaultIncomeAccount
                End If
            End If
        End If
        lRecordSet = Nothing
        ' This also returns "0" when no transaction row was found, because lIsLateFeeInv then
        ' keeps its initial "" value. Any flag other than "0" means the row is itself a late-fee
        ' invoice, so no fee is charged on it.
        If lIsLateFeeInv <> "0" Then Return "0"

        If lGlobalDate = CDate("01/01/1900") Or lGlobalTransInvNum = "" Or lProjectID = "" Then Return "Error: Missing Invoice Date or Invoice Number or ProjectID for transactionid = " & pTransactionID
        ' For example, an invoice dated 1 March checked as of 10 April is 40 days past due. With
        ' 30 grace days it continues, but with 40 grace days it returns "0", since the test is <=.
        lDaysPastDue = DateDiff(DateInterval.Day, lGlobalDate, pDateAsOf)
        If lDaysPastDue <= pGraceDays Then Return "0"

        ' Finds the newest late-fee invoice linked to this transaction. An empty result means no
        ' fee has been charged yet.
        lSQLString = "SELECT Max(InvoiceDate) FROM TransactionTable WHERE (IsLateFeeInvoice = -1) "
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            lSQLString = lSQLString & "AND linkedTransactionID = '{" & gf_CleanString(pTransactionID) & "}';"
        Else
            lSQLString = lSQLString & "AND linkedTransactionID = {guid {" & gf_CleanString(pTransactionID) & "}};"
        End If
        lGlobalLastLateFee = gf_ExecuteQueryScalar(lSQLString, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

        ' Each new fee covers only the days since the previous fee, or since the invoice date for
        ' the first one. lPrevDate becomes the new invoice's TransactionInvDateFrom.
        If lGlobalLastLateFee = "" Then
            lDaysLate = DateDiff(DateInterval.Day, lGlobalDate, pDateAsOf)
            lPrevDate = lGlobalDate
        Else
            lDaysLate = DateDiff(DateInterval.Day, CDate(lGlobalLastLateFee), pDateAsOf)
            lPrevDate = CDate(lGlobalLastLateFee)
        End If
        ' An as-of date on or before the start date returns "0", so a second run on the same day
        ' adds nothing.
        If lDaysLate <= 0 Then Return "0"

        ' The "/" operator divides as floating point, so partial months count. For example, a
        ' balance of 1000 at 1.5 over 45 days gives 1000 × 0.015 × 1.5 = 22.50. The amount is not
        ' rounded here.
        lITotal = pBalance * (pIRate / 100) * (lDaysLate / 30)

        lDestClientID = ""
        lDestClientCon = ""
        lDestCurrency = ""

        ' The project supplies the client, contact and currency that the new invoice is billed
        ' under.
        lSQLString = "SELECT ClientID, CliConID, CurrencyID FROM Project WHERE ProjectID = '" & gf_CleanString(lProjectID) & "';"
        lRecordSet = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), lSQLString, True)
        If Not lRecordSet Is Nothing Then
            If lRecordSet.Rows.Count > 0 Then
                lDestClientID = lRecordSet.Rows(0).Item("ClientID") & ""
                lDestClientCon = lRecordSet.Rows(0).Item("CliConID") & ""
                lDestCurrency = lRecordSet.Rows(0).Item("CurrencyID").ToString & ""
            End If
        End If
        lRecordSet = Nothing

        If lDestClientID = "" Then Return "Error: Project not in Project table"

        lDepAmt_For = ""
        ' The two later arguments are filled by this call and then written to CurrentMultiplier
        ' and CurrencyDataFormat.
        gp_subGetCurMF(lDestCurrency, lDepRate_Rec, lDepAmt_For)

        Dim i As Integer = 0
        ' Numbers are tried in order as "-LF", then "-LF1", "-LF2" and so on, until no row has
        ' that number. The original number is shortened so each try fits in 95 characters.
        lNewTransInvNum = lGlobalTransInvNum & "-LF"
        Do While True
            If lNewTransInvNum.Length > 95 Then
                lNewTransInvNum = lGlobalTransInvNum.Substring(0, 95 - (lNewTransInvNum.Length - lGlobalTransInvNum.Length)) & lNewTransInvNum.Substring(lGlobalTransInvNum.Length)
            End If

            lSQLString = "SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum = '" & gf_CleanString(lNewTransInvNum) & "';"
            lNum = gf_ExecuteQueryScalar(lSQLString, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            ' An empty result means no existing row uses this number, so it is taken.
            If lNum = "" Then Exit Do
            i += 1
            lNewTransInvNum = lGlobalTransInvNum & "-LF" & CStr(i)
        Loop

        ' This GUID is the new invoice's TransactionID. It is also the detail row's TransactionID
        ' and the key handed to gp_InsertInvoicesIntoAR.
        lNewARTransactionID = System.Guid.NewGuid.ToString

        ' The values below must follow this exact column order, with LinkedTransactionID pointing
        ' back to the original invoice.
        lSQLString = "INSERT INTO TransactionTable(TransactionID,LinkedTransactionID,TransactionDate, TransactionInvDateFrom, TransactionInvDateTo,"

        lSQLString = lSQLString & "InvoiceDate, LastUpdated, ProjectID, TransactionInvBillAmt, TransactionInvNum, TransactionInvSendBillFlag,TransactionJointInv,"

        lSQLString = lSQLString & "TransactionManInv,ClientID,CliConID,EmployeeID,IsDraft,CurrentMultiplier,CurrencyDataFormat,IsLateFeeInvoice, ClassID, IncomeAccountID, ARAccountID) "
        lSQLString = lSQLString & "VALUES("

        lSQLString = lSQLString & gf_AppendSQLInsertString(lNewARTransactionID, "GUID", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString(pTransactionID, "GUID", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        ' On SQL, TransactionDate and LastUpdated are written as quoted UTC timestamps. The date
        ' range runs from lPrevDate to pDateAsOf, and InvoiceDate is pDateAsOf. The other branch
        ' formats TransactionDate from local Now instead.
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            lSQLString = lSQLString & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "',"
            lSQLString = lSQLString & "'" & MakeUSDATE(lPrevDate, False) & "',"
            lSQLString = lSQLString & "'" & MakeUSDATE(pDateAsOf, False) & "',"
            lSQLString = lSQLString & "'" & MakeUSDATE(pDateAsOf, False) & "',"
            lSQLString = lSQLString & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "',"
        Else
            lSQLString = lSQLString & gf_AppendSQLInsertString(MakeUSDATE(Now(), False), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            lSQLString = lSQLString & gf_AppendSQLInsertString(MakeUSDATE(lPrevDate, False), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            lSQLString = lSQLString & gf_AppendSQLInsertString(MakeUSDATE(pDateAsOf, False), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            lSQLString = lSQLString & gf_AppendSQLInsertString(MakeUSDATE(pDateAsOf, False), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            lSQLString = lSQLString & gf_AppendSQLInsertString(MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        End If
        ' String values are always quoted with the "JET" style, whatever the provider.
        lSQLString = lSQLString & gf_AppendSQLInsertString(lProjectID, "String", "JET") & ","
        lSQLString = lSQLString & gf_ConvertNumToUSDecimal(lITotal) & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString(lNewTransInvNum, "String", "JET") & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString("P", "String", "JET") & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString("0", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        ' TransactionManInv is -1, after TransactionInvSendBillFlag "P" and TransactionJointInv 0.
        lSQLString = lSQLString & gf_AppendSQLInsertString("-1", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString(lDestClientID, "String", "JET") & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString(lDestClientCon, "String", "JET") & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString(HttpContext.Current.Session("gs_UserID").ToString, "String", "JET") & ","
        ' IsDraft is 0, so the new invoice is not a draft.
        lSQLString = lSQLString & gf_AppendSQLInsertString("0", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString(CStr(lDepRate_Rec), "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString(lDepAmt_For, "String", "JET") & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString("-1", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString(lClassID, "GUID", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString(lIncomeAccountID, "String", "JET") & "," 'IncomeAccountID,
        lSQLString = lSQLString & gf_AppendSQLInsertString(lARAccountID, "String", "JET") 'ARAccountID
        lSQLString = lSQLString & ");"

        ' Only a scalar result of "-1" counts as failure.
        ldRecResult = gf_ExecuteQueryScalar(lSQLString, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        If ldRecResult = "-1" Then
            Return ("Error: Problem creating Late Fee Invoice")
        End If

        lNewDetailID = System.Guid.NewGuid.ToString
        ' Adds one manual detail line, in which amount, total and rate all equal the fee.
        lSQLString = "INSERT INTO ManInvDetail(ManInvDetailID,TransactionID,ManInvDetailDesc,ManInvDetailAmt,ManInvDetailTot,ExpFlag,LastUpdated,"
        lSQLString = lSQLString & "ManInvLineNum,ManInvItemType,IsVoid,ItemUnits,ItemRate,ClassID,IncomeAccountID "
        lSQLString = lSQLString & ")VALUES("

        lSQLString = lSQLString & gf_AppendSQLInsertString(lNewDetailID, "GUID", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString(lNewARTransactionID, "GUID", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString("Late Fee for Invoice Number " & lGlobalTransInvNum, "String", "JET") & ","
        lSQLString = lSQLString & gf_ConvertNumToUSDecimal(lITotal) & ","
        lSQLString = lSQLString & gf_ConvertNumToUSDecimal(lITotal) & ","
        ' ExpFlag is 0.
        lSQLString = lSQLString & gf_AppendSQLInsertString("0", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            lSQLString = lSQLString & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "',"
        Else
            lSQLString = lSQLString & gf_AppendSQLInsertString(MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        End If
        ' The values are line number 1, item type 1, IsVoid 0 and one unit. One unit at a rate
        ' equal to the fee keeps units × rate equal to the line total.
        lSQLString = lSQLString & gf_AppendSQLInsertString("1", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString("1", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString("0", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString("1", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        lSQLString = lSQLString & gf_ConvertNumToUSDecimal(lITotal) & ","
        lSQLString = lSQLString & gf_AppendSQLInsertString(lClassID, "GUID", UCase(HttpContext.Current.Session("gs_DataProvider"))) & "," 'ClassID
        lSQLString = lSQLString & gf_AppendSQLInsertString(lIncomeAccountID, "String", "JET") 'IncomeAccountID
        lSQLString = lSQLString & ");"

        ldRecResult = gf_ExecuteQueryScalar(lSQLString, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        If ldRecResult = "-1" Then
            Return ("Error: Problem creating Late Fee Invoice detail")
        End If

        ' Posts the new invoice to accounts receivable. No result from this call is checked.
        gp_InsertInvoicesIntoAR(lNewARTransactionID, False, Nothing)

        ' The Decimal is converted implicitly to String using the current culture's number format.
        Return lITotal
    End Function

End Module
