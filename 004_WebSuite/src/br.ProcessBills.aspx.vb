' Turns the projects selected on the billing review grid into saved invoice transactions and ties
' the review session's time and expense entries to them. fp_ProcessBills reads the per-row arrays
' prepared before the loop, picks an invoice number for each selected row, builds a row in the
' Transaction table of f_dsTransaction and saves it through f_daTransaction. Once the save
' succeeds, the row's ExpenseLog, TimeEntry and BillingScheduleDetail records are linked to the
' new TransactionID. The invoice is then added to the print arrays, and non-drafts are queued for
' gp_InsertInvoicesIntoAR in batches of 100 after the loop. Joint rows share one invoice number
' per group and client through the fs_Group arrays, and all SQL runs on the connection held in
' Session("cnGlobal").
Option Explicit On

Imports System
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Resources
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.Exchange.WebServices.Data
Imports System.Web.Mail.MailMessage
Imports System.Net.Mail
Imports System.Drawing.Color
Imports System.Math
Imports System.Data
Imports System.Collections
Imports System.Configuration.ConfigurationManager
Imports System.Web.HttpContext

Partial Public Class br
    Inherits BasePage

#Region "BillingRev_Process"

    ''' <summary>
    ''' Handles every row whose fs_Bill entry is "-1" and skips the others. The On Error GoTo below
    ''' sends any error not caught elsewhere to Err_Renamed, whose Resume Next carries on with the
    ''' statement after the one that failed. A failed conversion or query therefore does not stop
    ''' the remaining steps or rows.
    ''' </summary>
    Private Sub fp_ProcessBills()
        ' Collects the invoice numbers of non-draft rows from projects that do not use custom
        ' numbering, growing one slot at a time. It stays Nothing when no such row is saved, which
        ' the check after the loop relies on.
        Dim ls_Invoices() As String
        On Error GoTo Err_Renamed
        ' Both setup calls run before any row is read, because the loop reads fi_Rows and the fs_
        ' arrays and saves through f_daTransaction.
        fp_InitializeDataAdapter()
        fp_ReFillArrays()
        ' Makes sure the "mark as Completed" confirmation is registered only once per run, even
        ' when several projects reach their contract amount.
        Dim lb_Completed As Boolean = False
        ' Holds only the BillSched table. It is reused for every row and cleared before each fill.
        Dim ds As New DataSet
        Dim li_InvNum As Integer = 0

        ' Whatever gp_subGetCurMF leaves in these two variables is stored as the row's
        ' CurrentMultiplier and CurrencyDataFormat.
        Dim ls_CurID As Single
        Dim ls_CurFormat As String

        Dim NewGuid As Guid
        Dim TransactionGuid As Guid

        Dim cmd As New OleDbCommand
        ' Starts at "0" and keeps its last value between rows. It is refreshed only for rows with
        ' a billing schedule, and only those rows store it as TransactionInvPPNum.
        Dim ls_BillSchedID As String = "0"
        Dim ls_SkipSched As Boolean = False

        Dim ls_SQLcmd As String
        ' Go to each selected project on the grid in the PWBills datagrid and represents a invoice to be created
        With cmd
            .Connection = CType(Session("cnGlobal"), OleDbConnection)
        End With
        ' ReDim n gives indices 0 to n, so each group array has one slot more than the grid has
        ' rows. Because fi_GroupCount is incremented before storing, the first joint group lands
        ' at index 1. For example, with 3 grid rows the arrays span 0 to 3 and index 0 stays
        ' empty.
        fs_GroupID = Nothing
        fs_GroupInv = Nothing
        fi_GroupCount = 0
        fs_GroupCLient = Nothing
        ReDim fs_GroupID(gridBR.Rows.Count)
        ReDim fs_GroupInv(gridBR.Rows.Count)
        ReDim fs_GroupCLient(gridBR.Rows.Count)
        ' The print arrays are filled at index fi_PrintCount, which is then incremented. After the
        ' loop, entries 0 to fi_PrintCount - 1 describe the invoices that were saved.
        fs_PrintInvoiceNum = Nothing
        fs_PrintContractType = Nothing
        fl_PrintTransactionID = Nothing
        fi_PrintCount = 0
        ReDim fs_PrintInvoiceNum(gridBR.Rows.Count)
        ReDim fs_PrintContractType(gridBR.Rows.Count)
        ReDim fl_PrintTransactionID(gridBR.Rows.Count)
        ' Becomes True as soon as any selected row is found, even if saving that row fails later.
        fb_validProcess = False
        ' Receives the TransactionID string of each saved non-draft invoice, for the receivables
        ' step after the loop.
        Dim TranIDList As New ArrayList
        Dim i As Short
        Dim ls_InvNum As String
        Dim ls_CustomInvNum As String
        Dim drProject As DataRow

        For i = 0 To fi_Rows - 1
            'Found project row that was selected
            If Me.fs_Bill(i) = "-1" Then
                fb_validProcess = True
                ' Single quotes in the project ID are doubled so it can sit inside the SQL
                ' literal. drProject later decides the numbering path and supplies the prefix and
                ' postfix to strip when storing the project's InvNum.
                ls_SQLcmd = "SELECT UseCustomInvNum,InvPrefix,InvPostFix, InvNum FROM Project Where ProjectID='" & Replace(fs_ProjID(i), "'", "''") & "';"
                drProject = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQLcmd, 1, 10, CInt(Session("MaximumRecords")), True).Rows(0)

                'Get invoice number
                If Not fs_Joint(i) = "" Then
                    If Me.fs_Joint(i) = CBool(True) Then
                        Dim j As Short
                        ' Looks for an earlier group with the same fs_Grp and client. On a match,
                        ' its number is reused and the jump to Already skips number generation, so
                        ' every joint row of that group and client is billed under one invoice
                        ' number.
                        For j = 0 To Me.fi_GroupCount
                            If fs_GroupID(j) = fs_Grp(i) And Me.fs_GroupCLient(j) = Me.fs_ClientID(i) Then
                                ls_CustomInvNum = fs_GroupInv(j)
                                GoTo Already
                            End If
                        Next
                        ' Opens a new group slot. The count is raised before storing, so slots 1
                        ' to fi_GroupCount hold the groups.
                        fi_GroupCount = fi_GroupCount + 1
                        fs_GroupID(fi_GroupCount) = Me.fs_Grp(i)
                        ' Drafts take a "DRAFT" series number. Non-drafts take fp_GetNextInvNo
                        ' when the project's UseCustomInvNum is -1, and the "INV" series
                        ' otherwise.
                        If fb_DraftInvoice Then
                            ls_InvNum = gf_AutoIncrement(Session, Session("LastInvNum"), "LastInvNum", False, "DRAFT")
                        Else
                            If drProject("UseCustomInvNum") = -1 Then
                                ls_InvNum = fp_GetNextInvNo(fs_ProjID(i))
                            Else
                                ls_InvNum = gf_AutoIncrement(Session, Session("LastInvNum"), "LastInvNum", False, "INV")
                            End If
                        End If
                        ' Braces are stripped and the result is cut to its first 95 characters.
                        ' For example, a 100-character number keeps characters 1 to 95.
                        ls_InvNum = ls_InvNum.Replace("{", "")
                        ls_InvNum = ls_InvNum.Replace("}", "")
                        If ls_InvNum.Length > 95 Then
                            ls_CustomInvNum = ls_InvNum.Substring(0, 95)
                        Else
                            ls_CustomInvNum = ls_InvNum
                        End If

                        ' Caching the number and client here is what lets later rows of the same
                        ' group find it in the search above.
                        fs_GroupInv(fi_GroupCount) = ls_CustomInvNum
                        fs_GroupCLient(fi_GroupCount) = fs_ClientID(i)
                    Else
                        If fb_DraftInvoice Then
                            ls_InvNum = gf_AutoIncrement(Session, Session("LastInvNum"), "LastInvNum", False, "DRAFT")
                        Else
                            If drProject("UseCustomInvNum") = -1 Then
                                ls_InvNum = fp_GetNextInvNo(fs_ProjID(i))
                            Else
                                ls_InvNum = gf_AutoIncrement(Session, Session("LastInvNum"), "LastInvNum", False, "INV")
                            End If
                        End If
                        ls_InvNum = ls_InvNum.Replace("{", "")
                        ls_InvNum = ls_InvNum.Replace("}", "")
                        If ls_InvNum.Length > 95 Then
                            ls_CustomInvNum = ls_InvNum.Substring(0, 95)
                        Else
                            ls_CustomInvNum = ls_InvNum
                        End If
                    End If
                Else
                    ls_InvNum = gf_AutoIncrement(Session, Session("LastInvNum"), "LastInvNum", False, "INV")
                    ls_InvNum = ls_InvNum.Replace("{", "")
                    ls_InvNum = ls_InvNum.Replace("}", "")
                    If ls_InvNum.Length > 95 Then
                        ls_CustomInvNum = ls_InvNum.Substring(0, 95)
                    Else
                        ls_CustomInvNum = ls_InvNum
                    End If
                End If
' Every numbering path meets here. VB's And does not short-circuit, so ff_IsDuplicateInvoice is
' called for drafts as well, but only a non-draft duplicate skips the row. A skipped row saves no
' transaction and links no entries.
Already:
                If fb_DraftInvoice = False And ff_IsDuplicateInvoice(ls_CustomInvNum) = True Then
                    ls_SkipSched = True
                Else
                    'get billing sched
                    If fs_BillSched(i) = True Then
                        ' The schedule detail is looked up by the row's BSDCounter, passed as a
                        ' plain string parameter.
                        ls_SQLcmd = "SELECT BillingScheduleDetail.* FROM BillingScheduleDetail "
                        ls_SQLcmd = ls_SQLcmd & " WHERE BSDCounter = ?;"
                        Dim cmdSchedule As New OleDbCommand(ls_SQLcmd, CType(Session("cnGlobal"), OleDbConnection))
                        cmdSchedule.Parameters.AddWithValue("?", Me.fs_BSDCounter(i).ToString)
                        Dim daSchedule As New OleDbDataAdapter(cmdSchedule)
                        Dim Schedcmd As OleDbCommandBuilder = New OleDbCommandBuilder(daSchedule)
                        ' ds is shared by every row of the loop, so the BillSched table is cleared
                        ' before each Fill and holds only this project's rows; the schedule
                        ' number is taken from the last row.
                        If ds.Tables.Contains("BillSched") Then ds.Tables("BillSched").Clear()
                        daSchedule.Fill(ds, "BillSched")
                        With ds.Tables("BillSched")
                            If .Rows.Count = 0 Then
                                ls_BillSchedID = "0"
                            Else
                                'In cases where the user changes the Bill Sched for the same day the BSDBillSched can get an unexpected value,
                                'it should be ZERO (BSDBillNum is an integer and should never be empty).
                                ls_BillSchedID = .Rows(.Rows.Count - 1).Item("BSDBillNum") & ""
                                If ls_BillSchedID = "" Then
                                    ls_BillSchedID = "0"
                                End If
                            End If
                        End With
                    End If
                    ' Creates a new TransactionRow
                    Dim tmpRow As DataRow
                    ' NewRow only takes the table's schema. The row is not part of the table until
                    ' Rows.Add below, and only then does the adapter's Update see it.
                    tmpRow = f_dsTransaction.Tables("Transaction").NewRow

                    ' NewGuid is also passed to gp_AttachTEELToInvoices later. The linking queries
                    ' use TransactionGuid, which is read back from the table after the save.
                    NewGuid = System.Guid.NewGuid()
                    tmpRow.Item("TransactionID") = NewGuid

                    tmpRow.Item("TransactionDate") = FormatDateTime(Now(), DateFormat.GeneralDate)
                    tmpRow.Item("ProjectID") = fs_ProjID(i)

                    tmpRow.Item("TransactionInvBillAmt") = CDec(fs_AmtNextDue(i))
                    ' This Session value is overwritten for each row, so after the loop it holds
                    ' the amount of the last row processed. TransactionInvNumForMI works the same
                    ' way.
                    Session.Item("TransactionInvBillAmtForMI") = tmpRow.Item("TransactionInvBillAmt")
                    tmpRow.Item("TransactionInvSendBillFlag") = "Y"
                    tmpRow.Item("InvSendStatementFlag") = "Y"
                    tmpRow.Item("ProjectPO") = fs_PONum(i)
                    ' Each optional array may be Nothing, and the fallbacks differ. ClassID
                    ' becomes DBNull. ARAccountID becomes ccARAccount when the array is missing
                    ' but DBNull when the entry is empty. IncomeAccountID uses
                    ' ccDefaultIncomeAccount in both cases.
                    If Not fs_ClassID Is Nothing Then
                        tmpRow.Item("ClassID") = If(Not fs_ClassID(i) = "", fs_ClassID(i), DBNull.Value)
                    Else
                        tmpRow.Item("ClassID") = DBNull.Value
                    End If
                    If Not fs_ARAccountID Is Nothing Then
                        tmpRow.Item("ARAccountID") = If(Not fs_ARAccountID(i) = "", fs_ARAccountID(i), DBNull.Value)
                    Else
                        tmpRow.Item("ARAccountID") = ccARAccount
                    End If
                    If Not fs_IncomeAccountID Is Nothing Then
                        tmpRow.Item("IncomeAccountID") = If(fs_IncomeAccountID(i) = "", ccDefaultIncomeAccount, fs_IncomeAccountID(i))
                    Else
                        tmpRow.Item("IncomeAccountID") = ccDefaultIncomeAccount
                    End If
                    If Not fs_ConAmt Is Nothing Then
                        tmpRow("ProjectConAmt") = CDec(fs_ConAmt(i))
                    Else
                        tmpRow("ProjectConAmt") = DBNull.Value
                    End If


                    ' MessageOnInvoice is written only when the project's message is non-empty.
                    ' Otherwise the column keeps whatever NewRow gave it.
                    ls_SQLcmd = "SELECT MessageOnInvoice FROM Project Where ProjectID='" & Replace(fs_ProjID(i), "'", "''") & "';"
                    Dim ls_ExecuteQueryScalar As String = gf_ExecuteQueryScalar(ls_SQLcmd, CType(Session("cnGlobal"), OleDbConnection))
                    If ls_ExecuteQueryScalar <> "" Then
                        tmpRow.Item("MessageOnInvoice") = gf_ExecuteQueryScalar(ls_SQLcmd, CType(Session("cnGlobal"), OleDbConnection))
                    End If

                    ' The flag uses VB's True value of -1 for drafts and 0 otherwise. A draft
                    ' keeps its plain number in CustomInvoiceNumber while TransactionInvNum gets
                    ' angle brackets, so draft number X is saved and printed as "<X>".
                    tmpRow.Item("IsDraft") = 0
                    If fb_DraftInvoice Then
                        tmpRow.Item("IsDraft") = -1
                        tmpRow.Item("CustomInvoiceNumber") = ls_CustomInvNum
                        ls_CustomInvNum = "<" & ls_CustomInvNum & ">"
                    Else
                        ' Only projects without custom numbering feed ls_Invoices, which goes to
                        ' subUpdateLastInvNum. Custom-numbered projects instead write back to
                        ' Project.InvNum further down. A joint number shared by several rows is
                        ' added once per row.
                        If drProject("UseCustomInvNum") <> -1 Then
                            tmpRow.Item("IsDraft") = 0
                            ls_CustomInvNum = ls_CustomInvNum
                            ReDim Preserve ls_Invoices(li_InvNum)
                            ls_Invoices(li_InvNum) = ls_CustomInvNum
                            li_InvNum = li_InvNum + 1
                        End If

                    End If
                    ' Records the final number for the row, including the angle brackets for
                    ' drafts.
                    fs_InvNum(i) = ls_CustomInvNum

                    tmpRow.Item("TransactionInvNum") = ls_CustomInvNum
                    Session.Item("TransactionInvNumForMI") = ls_CustomInvNum
                    tmpRow.Item("ReferenceNum") = gf_GETReferenceNum(ls_CustomInvNum)
                    tmpRow.Item("RFNumber") = gf_GetRFNumber(ls_CustomInvNum)
                    tmpRow.Item("calcHoursWorked") = CDbl(fs_Hrs(i))
                    If Not fs_Memo(i) Is Nothing Then
                        If fs_Memo(i).Trim <> "" Then
                            tmpRow.Item("TransactionMemo") = fs_Memo(i)
                        End If
                    End If
                    If Not fs_Memo2(i) Is Nothing Then
                        If fs_Memo2(i).Trim <> "" Then
                            tmpRow.Item("TransactionMemo2") = fs_Memo2(i)
                        End If
                    End If
                    tmpRow.Item("InvRetainerAmtApplied") = CDec(fs_Retainer(i))
                    tmpRow.Item("CRA") = CDec(fs_ClientRetApplied(i))
                    ' PRA is the retainer applied minus the client retainer applied. For example,
                    ' a retainer of 500 with CRA 200 gives PRA 300.
                    tmpRow.Item("PRA") = CDec(fs_Retainer(i)) - CDec(fs_ClientRetApplied(i))
                    tmpRow.Item("TransactionInvDiscount") = CDec(fs_Discount(i))
                    ' The invoice period comes from the page's date boxes, so text that CDate
                    ' cannot parse raises an error for that row.
                    tmpRow.Item("TransactionInvDateFrom") = CDate(txtDateFrom.Text)
                    tmpRow.Item("TransactionInvDateTo") = CDate(txtDateTo.Text)
                    ' TransactionInvPPNum is set only for schedule rows, from the bill number
                    ' found above, converted with CShort.
                    If fs_BillSched(i) <> "" Then
                        If fs_BillSched(i) = True Then tmpRow.Item("TransactionInvPPNum") = CShort(ls_BillSchedID)
                    End If
                    ' The joint flag mirrors the numbering path: -1 only when fs_Joint converts to
                    ' True, and 0 when it is empty or False.
                    If fs_Joint(i) <> "" Then
                        If Me.fs_Joint(i) = CBool(True) Then
                            tmpRow.Item("TransactionJointInv") = -1
                        Else
                            tmpRow.Item("TransactionJointInv") = 0
                        End If
                    Else
                        tmpRow.Item("TransactionJointInv") = 0
                    End If
                    tmpRow.Item("TransactionManInv") = False
                    tmpRow.Item("ExtraAmount") = CDec(fs_ExtraAmount(i))


                    tmpRow.Item("ServiceAmt") = CDec(fs_ServiceAmt(i))
                    tmpRow.Item("ServiceTaxAmt") = CDec(fs_ServiceTaxAmt(i))
                    tmpRow.Item("ExpAmt") = CDec(fs_ExpAmt(i))
                    tmpRow.Item("ExpTaxAmt") = CDec(fs_ExpTaxAmt(i))

                    tmpRow.Item("VendorServiceAmt") = Convert.ToDecimal(fs_VenServiceAmt(i))
                    tmpRow.Item("VendorServiceTaxAmt") = Convert.ToDecimal(fs_VenServiceTaxAmt(i))
                    tmpRow.Item("VendorExpenseAmt") = Convert.ToDecimal(fs_VenExpAmt(i))
                    tmpRow.Item("VendorExpenseTaxAmt") = Convert.ToDecimal(fs_VenExpTaxAmt(i))

                    ' Appending "" handles a Nothing entry. A non-empty value must be a valid GUID
                    ' string, or New Guid raises an error.
                    If (fs_TermID(i) & "") = "" Then
                        tmpRow.Item("TermID") = DBNull.Value
                    Else
                        tmpRow.Item("TermID") = New Guid(fs_TermID(i))
                    End If
                    Call gp_subGetCurMF(fs_CurID(i), ls_CurID, ls_CurFormat)
                    tmpRow.Item("CurrentMultiplier") = ls_CurID
                    tmpRow.Item("CurrencyDataFormat") = ls_CurFormat
                    tmpRow.Item("MainServiceTaxAmt") = CDec(fs_MainServiceTaxAmt(i))
                    tmpRow.Item("MainExpenseTaxAmt") = CDec(fs_MainExpenseTaxAmt(i))


                    tmpRow.Item("InvoiceDate") = CDate(fs_InvDate(i))
                    tmpRow.Item("ClientID") = fs_ClientID(i)
                    If Trim(fs_CliConID(i)) <> "" Then tmpRow.Item("CliConID") = fs_CliConID(i)
                    tmpRow.Item("PercentComplete") = CSng(fs_PercentComplete(i))
                    Dim dblTemp As Decimal
                    ' The billable-to-date total adds billable amount, expenses and both main
                    ' taxes. For example, 1000 + 200 + 50 + 10 = 1260.
                    dblTemp = CDec(fs_AmtBillable(i)) + CDec(fs_Exp(i))
                    dblTemp = dblTemp + CDec(fs_MainServiceTaxAmt(i)) + CDec(fs_MainExpenseTaxAmt(i))
                    tmpRow.Item("calcAmtBillabletoDate") = dblTemp
                    tmpRow.Item("EmployeeID") = Session("gs_UserID")
                    ' LastUpdated is stored in UTC, while TransactionDate above uses local time.
                    tmpRow.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                    'IT 3358
                    tmpRow.Item("calcServiceAmtBilledtoDate") = CDec(fs_ServiceAmtBilledtoDate(i))
                    'IT 3358
                    tmpRow.Item("calcExpAmtBilledtoDate") = CDec(fs_ExpAmtBilledtoDate(i))

                    tmpRow.Item("calcExtraAmountBilledtoDate") = CDec(fs_ExtraAmountBilledToDate(i))
                    tmpRow.Item("calcExtraTaxAmtBilledtoDate") = CDec(fs_ExtraTaxAmtBilledToDate(i))
                    tmpRow.Item("calcExtraExpAmountBilledtoDate") = CDec(fs_ExtraExpAmountBilledToDate(i))
                    tmpRow.Item("calcExtraExpTaxAmtBilledtoDate") = CDec(fs_ExtraExpTaxAmtBilledToDate(i))

                    tmpRow.Item("calcServiceTaxAmtBilledtoDate") = CDec(fs_ServiceTaxAmtBilledtoDate(i))
                    tmpRow.Item("calcMSTBilledtoDate") = CDec(fs_MSTBilledToDate(i))
                    tmpRow.Item("calcMETBilledtoDate") = CDec(fs_METBilledToDate(i))
                    'IT 3216
                    tmpRow.Item("calcExpTaxAmtBilledToDate") = CDec(fs_ExpTaxAmtBilledToDate(i))
                    ' An empty fs_USEDWUD entry stores 0 instead of failing CInt.
                    If fs_USEDWUD(i) <> "" Then
                        tmpRow.Item("UsedWUD") = CInt(fs_USEDWUD(i))
                    Else
                        tmpRow.Item("UsedWUD") = 0
                    End If

                    tmpRow.Item("RetainageAmount") = CDec(fs_RetainageAmt(i))
                    tmpRow.Item("FixedFee") = CDec(fs_fixedFee(i))
                    tmpRow.Item("CalcRetainageAmtToDate") = CDec(fs_retainageTillDate(i))
                    tmpRow.Item("CalcRetainagePayAmtToDate") = CDec(fs_RetainagePayAmtToDate(i))
                    tmpRow.Item("ExtraTaxAmount") = CDec(fs_ExtraTaxAmount(i))
                    tmpRow.Item("ExtraExpAmount") = CDec(fs_ExtraExpAmount(i))
                    tmpRow.Item("ExtraExpTaxAmount") = CDec(fs_ExtraExpTaxAmount(i))
                    tmpRow.Item("calcExtraTaxAmtBilledToDate") = CDec(fs_ExtraTaxAmtBilledToDate(i))
                    tmpRow.Item("calcExtraExpAmountBilledToDate") = CDec(fs_ExtraExpAmountBilledToDate(i))
                    tmpRow.Item("calcExtraExpTaxAmtBilledToDate") = CDec(fs_ExtraExpTaxAmtBilledToDate(i))
                    Dim dt As DataTable
                    dt = f_dsTransaction.Tables("Transaction")
                    'Add row to passed in transaction table to set information
                    dt.Rows.Add(tmpRow)
                    ' Err is cleared so the check after Update reflects only the save.
                    Err.Clear()

                    'Update the database using the data adapter and command builder
                    On Error Resume Next
                    ' If saving the invoice fails, the error is reported and nothing after it runs for
                    ' this row: entries are not linked and the invoice is not added to the print or
                    ' receivables lists.
                    f_daTransaction.Update(f_dsTransaction.Tables("Transaction"))
                    ' The exception is taken before the On Error statement, because executing On
                    ' Error resets the Err object.
                    If Err.Number <> 0 Then
                        Dim ex_Save As Exception = Err.GetException()
                        On Error GoTo Err_Renamed
                        gp_ExceptionHandler(ex_Save, False, "")
                    Else
                        ' Logs the saved invoice number under the current user.
                        WriteToEventLogFile(Session("gs_UserID"), "Billing Review", "Bill", ls_CustomInvNum)
                        'Get auto generated transactionid from transaction dataset
                        On Error GoTo Err_Renamed
                        ' Read back from the last row of the table, which is the row added for
                        ' this project just before the save.
                        TransactionGuid = dt.Rows(dt.Rows.Count - 1).Item("TransactionID")

                        dt = Nothing

                        ' Only invoices that saved successfully reach the print arrays, in
                        ' processing order.
                        fs_PrintInvoiceNum(fi_PrintCount) = ls_CustomInvNum
                        fs_PrintContractType(fi_PrintCount) = Me.fs_ConType(i)
                        fl_PrintTransactionID(fi_PrintCount) = TransactionGuid
                        fi_PrintCount = fi_PrintCount + 1

                        Dim ls_BillingDate As String
                        Dim ls_TrDate As String
                        Dim ls_PostDate As String
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ls_BillingDate = "'" & fs_InvDate(i) & "'"
                            ls_TrDate = "'" & FormatDateTime(Now(), DateFormat.GeneralDate) & "'"
                            ls_PostDate = "'" & TimeZone.CurrentTimeZone.ToUniversalTime(Now()) & "'"

                        Else
                            ls_BillingDate = "#" & fs_InvDate(i) & "#"
                            ls_TrDate = "#" & FormatDateTime(Now(), DateFormat.GeneralDate) & "#"
                            ls_PostDate = "#" & TimeZone.CurrentTimeZone.ToUniversalTime(Now()) & "#"

                        End If

                        ' A missing or negative markup factor is treated as "1", which leaves
                        ' ELMarkup unchanged. For example, -0.5 becomes 1.
                        If fs_ExpMarkup(i) Is Nothing Then
                            fs_ExpMarkup(i) = "1"
                        End If
                        If Convert.ToDouble(fs_ExpMarkup(i)) < 0 Then
                            fs_ExpMarkup(i) = "1"
                        End If

                        ' Rows with edited expenses are kept in a pipe-delimited Session string.
                        ' Replacing "|row|" with "|" marks the row as handled, so "|3|5|" becomes
                        ' "|5|" once row 3 is billed. The Session value must not be Nothing,
                        ' because ToString is called on it.
                        If Session("RowsWithModifiedExp").ToString.Contains("|" & fs_Row(i) & "|") Then
                            Session("RowsWithModifiedExp") = Session("RowsWithModifiedExp").ToString.Replace("|" & fs_Row(i) & "|", "|")

                            ' Builds the new markup as ((1 + m/100) * f - 1) * 100. For m = 10 and
                            ' f = 1.2 that gives 32. Only entries with ELBilled 'L', this
                            ' session's BRID, this project and ELPosted -1 or 1 are changed; they
                            ' become 'P' and receive the TransactionID.
                            ls_SQLcmd = "UPDATE ExpenseLog SET ExpenseLog.ELBilled = 'P', ExpenseLog.ELMarkup=(((1+(ExpenseLog.ELMarkup/100)) * " & gf_CleanNumber(CDec(fs_ExpMarkup(i))) & ")-1) *100,"
                            ls_SQLcmd = ls_SQLcmd & "ExpenseLog.TransactionID = '" & TransactionGuid.ToString & "'"
                            ls_SQLcmd = ls_SQLcmd & " WHERE ExpenseLog.ELBilled='L' AND "

                            Select Case UCase(Session("gs_DataProvider"))
                                ' The GUID literal depends on the provider: JET uses {guid {...}},
                                ' and others compare to a quoted braced string.
                                Case "JET" : ls_SQLcmd = ls_SQLcmd & " ((ExpenseLog.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND "
                                Case Else : ls_SQLcmd = ls_SQLcmd & " ((ExpenseLog.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND "
                            End Select

                            ls_SQLcmd = ls_SQLcmd & "ExpenseLog.ProjectID= '" & Replace(fs_ProjID(i), "'", "''") & "' AND (ExpenseLog.ELPosted=-1 or ExpenseLog.ELPosted = 1)"

                            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_SQLcmd)

                            ' Recomputes ELChgAmt for every entry now on this transaction: cost
                            ' times units without purchase tax, times markup, times the three
                            ' taxes. For example, cost 100, units 2, no purchase tax, markup 32
                            ' and taxes of 5 give 200 * 1.32 * 1.05 = 277.2. It must run after the
                            ' update above, which sets the TransactionID it filters on.
                            ls_SQLcmd = "UPDATE ExpenseLog SET ExpenseLog.ELChgAmt=((ExpenseLog.ELCost*ExpenseLog.ELUnits/(1+ExpenseLog.PurchaseTaxRate/100)) * (1+ExpenseLog.ELMarkup/100) * (1+(ExpenseLog.ELTax1+ExpenseLog.ELTax2+ExpenseLog.ELTax3)/100))"
                            ls_SQLcmd = ls_SQLcmd & " WHERE "
                            Select Case UCase(Session("gs_DataProvider"))
                                Case "JET" : ls_SQLcmd = ls_SQLcmd & " ((ExpenseLog.TransactionID)= {guid {" & TransactionGuid.ToString & "}}) ;"
                                Case Else : ls_SQLcmd = ls_SQLcmd & " ((ExpenseLog.TransactionID)= '{" & TransactionGuid.ToString & "}') ;"
                            End Select
                            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_SQLcmd)
                        Else
                            ' Without edited expenses, entries are only marked 'P' and linked, and
                            ' their markup is left as it is.
                            ls_SQLcmd = "UPDATE ExpenseLog SET ExpenseLog.ELBilled = 'P',ExpenseLog.TransactionID = '" & TransactionGuid.ToString & "'"
                            ls_SQLcmd = ls_SQLcmd & " WHERE ExpenseLog.ELBilled='L' AND "

                            Select Case UCase(Session("gs_DataProvider"))
                                Case "JET" : ls_SQLcmd = ls_SQLcmd & " ((ExpenseLog.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND "
                                Case Else : ls_SQLcmd = ls_SQLcmd & " ((ExpenseLog.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND "
                            End Select
                            ls_SQLcmd = ls_SQLcmd & "ExpenseLog.ProjectID= '" & Replace(fs_ProjID(i), "'", "''") & "' AND (ExpenseLog.ELPosted=-1 or ExpenseLog.ELPosted = 1)"
                            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_SQLcmd)
                        End If


                        ' A negative WUD factor is reset to 0, which makes the matching entries'
                        ' WUD 0.
                        If Convert.ToDouble(fs_WUD(i)) < 0 Then
                            fs_WUD(i) = "0"
                        End If
                        'IT 3134 : check for exclude overtime from bilable amount and xtr labor rate . and set xtra rate <> 0.
                        ls_SQLcmd = "UPDATE TimeEntry SET TimeEntry.TEBillStatus = 'P', "
                        'If this is a okay to bill, this project is flaged to skip WUD xtra on TE
                        If Me.ViewState("skipWUDXtraTE") = True Then
                            Select Case UCase(Session("gs_DataProvider"))
                                Case "SQL"
                                    ls_SQLcmd = ls_SQLcmd & "  TimeEntry.WUD = CASE WHEN TEXtraWork=0 THEN (TimeEntry.WUD * " & _
                                                gf_CleanNumber(CDec(fs_WUD(i))) & ") ELSE TimeEntry.WUD END, "
                                Case Else
                                    ls_SQLcmd = ls_SQLcmd & "  TimeEntry.WUD = IIF ( TEXtraWork=0 , (TimeEntry.WUD * " & _
                                      gf_CleanNumber(CDec(fs_WUD(i))) & ") , TimeEntry.WUD ), "
                            End Select


                        Else
                            ls_SQLcmd = ls_SQLcmd & "  TimeEntry.WUD = TimeEntry.WUD * " & gf_CleanNumber(CDec(fs_WUD(i))) & ", "
                        End If
                        ls_SQLcmd = ls_SQLcmd & "TimeEntry.TransactionID = '" & TransactionGuid.ToString & "'"
                        ' Uses the same filter as the expense update: status 'L', this session's
                        ' BRID, this project, and posted entries only.
                        ls_SQLcmd = ls_SQLcmd & " WHERE (((TimeEntry.TEBillStatus)='L') AND "



                        Select Case UCase(Session("gs_DataProvider"))
                            Case "JET" : ls_SQLcmd = ls_SQLcmd & " ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND "
                            Case Else : ls_SQLcmd = ls_SQLcmd & " ((TimeEntry.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND "
                        End Select

                        ls_SQLcmd = ls_SQLcmd & "((TimeEntry.ProjectID)= '" & Replace(fs_ProjID(i), "'", "''") & "') AND ((TimeEntry.TEPosted)= -1 or TimeEntry.TEPosted = 1));"
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_SQLcmd)
                        'update teid field with running #
                        Dim tbTE As New DataTable, li_row As Integer
                        ' Renumbers LineNumber from 1 in TEDate, then CreatedOn, order for the
                        ' entries just linked. It has to run after the link update, since it
                        ' selects by TransactionID. Here the provider test keys on "SQL", so every
                        ' other provider gets the {guid} literal.
                        ls_SQLcmd = "SELECT TEID,TEDate,LineNumber,CreatedOn FROM TimeEntry"

                        Select Case UCase(Session("gs_DataProvider"))
                            Case "SQL" : ls_SQLcmd = ls_SQLcmd & " WHERE TransactionID = '{" & TransactionGuid.ToString & "}'"
                            Case Else : ls_SQLcmd = ls_SQLcmd & " WHERE TransactionID = {guid {" & TransactionGuid.ToString & "}}"
                        End Select

                        ls_SQLcmd = ls_SQLcmd & " ORDER BY TEDate,CreatedOn;"
                        Dim cmdTE As OleDbCommand = New OleDbCommand(ls_SQLcmd, CType(Session("cnGlobal"), OleDbConnection))
                        Dim [daTE] As OleDbDataAdapter = New OleDbDataAdapter(cmdTE)
                        Dim ocbTE As OleDbCommandBuilder = New OleDbCommandBuilder([daTE])

                        [daTE].Fill(tbTE)
                        'Modified for IT 2011
                        If tbTE Is Nothing = False Then
                            For li_row = 0 To tbTE.Rows.Count - 1
                                tbTE.Rows(li_row)("LineNumber") = li_row + 1
                            Next
                        End If
                        ' Writes the new LineNumber values back through the commands that ocbTE
                        ' generates for daTE.
                        [daTE].Update(tbTE)
                        [daTE].Dispose()
                        cmdTE.Dispose()
                        tbTE.Dispose()

                        'update elid with running #
                        Dim tbEx As New DataTable
                        ' Renumbers expense lines the same way, in ELDate then CreatedOn order.
                        ls_SQLcmd = "SELECT ELID,ELDate,LineNumber,CreatedOn FROM ExpenseLog"

                        Select Case UCase(Session("gs_DataProvider"))
                            Case "SQL" : ls_SQLcmd = ls_SQLcmd & " WHERE TransactionID = '{" & TransactionGuid.ToString & "}'"
                            Case Else : ls_SQLcmd = ls_SQLcmd & " WHERE TransactionID = {guid {" & TransactionGuid.ToString & "}}"
                        End Select
                        ls_SQLcmd = ls_SQLcmd & " ORDER BY ELDate,CreatedOn;"
                        Dim cmdEx As OleDbCommand = New OleDbCommand(ls_SQLcmd, CType(Session("cnGlobal"), OleDbConnection))
                        Dim daEx As OleDbDataAdapter = New OleDbDataAdapter(cmdEx)
                        Dim ocbEx As OleDbCommandBuilder = New OleDbCommandBuilder(daEx)

                        daEx.Fill(tbEx)
                        'Modified for IT 2011
                        If tbEx Is Nothing = False Then
                            For li_row = 0 To tbEx.Rows.Count - 1
                                tbEx.Rows(li_row)("LineNumber") = li_row + 1
                            Next
                        End If
                        daEx.Update(tbEx)
                        daEx.Dispose()
                        cmdEx.Dispose()
                        tbEx.Dispose()

                        ' BillSched was filled earlier for this same row, so the table exists
                        ' here. The shared connection is opened only if it is closed, and closed
                        ' only if it was opened here, which leaves its state as it was found.
                        If fs_BillSched(i) = True Then
                            If ds.Tables("BillSched").Rows.Count <> 0 Then
                                ls_SQLcmd = "UPDATE BillingScheduleDetail "
                                ls_SQLcmd = ls_SQLcmd & "SET TransactionID = '{" & TransactionGuid.ToString & "}', "
                                ls_SQLcmd = ls_SQLcmd & "BSDStatus = 'P' "
                                ls_SQLcmd = ls_SQLcmd & "WHERE BSDCounter = ?;"
                                Dim cnSchedUpdate As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
                                Dim lb_OpenedSched As Boolean = False
                                If cnSchedUpdate.State <> ConnectionState.Open Then
                                    cnSchedUpdate.Open()
                                    lb_OpenedSched = True
                                End If
                                Dim cmdSchedUpdate As New OleDbCommand(ls_SQLcmd, cnSchedUpdate)
                                ' Unlike the select above, the counter is passed wrapped in
                                ' braces.
                                cmdSchedUpdate.Parameters.AddWithValue("?", "{" & Me.fs_BSDCounter(i).ToString & "}")
                                cmdSchedUpdate.ExecuteNonQuery()
                                cmdSchedUpdate.Dispose()
                                If lb_OpenedSched Then
                                    cnSchedUpdate.Close()
                                End If
                            End If
                        End If
                        'IT 3216 - To update invoice level totals after processing 
                        fp_CalcInvTotals(TransactionGuid, fs_ProjID(i), f_dsTransaction.Tables("Transaction"))
                        'Attach invoice level files
                        gp_AttachTEELToInvoices(NewGuid.ToString, ls_CustomInvNum, gs_LinkELAttachments(i), gs_LinkTEAttachments(i))
                        ' With auto-complete on ("-1"), a project not already Completed that has a
                        ' contract amount above 0 is checked. Billed-to-date plus this invoice is
                        ' compared with the contract amount, and expenses and their tax count only
                        ' when fs_ExpensesPartOfContract is "1". For example, contract 10000,
                        ' services billed 9000 and this service 1000 reach 10000, so the project
                        ' is flagged.
                        If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTO_COMPLETED", "0", False, "") = "-1" Then
                            Dim strproStatus As String = gf_ExecuteQueryScalar("SELECT ProjectStatus FROM Project WHERE ProjectID ='" & Replace(fs_ProjID(i), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                            If strproStatus <> "Completed" Then
                                Dim dblcontractamount As Double
                                If CBool(fs_ConAmt(i) > 0) Then

                                    If fs_ExpensesPartOfContract(i) = "1" Then
                                        dblcontractamount = CDec(fs_ServiceAmtBilledtoDate(i)) + CDec(fs_ExpAmtBilledtoDate(i)) + CDec(fs_ServiceTaxAmtBilledtoDate(i)) + CDec(fs_ExpTaxAmtBilledtoDate(i) + CDec(fs_ServiceAmt(i)) + CDec(fs_ExpAmt(i)) + CDec(fs_ServiceTaxAmt(i)) + CDec(fs_ExpTaxAmt(i)))
                                    Else
                                        dblcontractamount = CDec(fs_ServiceAmtBilledtoDate(i)) + CDec(fs_ServiceTaxAmtBilledtoDate(i) + CDec(fs_ServiceAmt(i)) + CDec(fs_ServiceTaxAmt(i)))
                                    End If
                                    If dblcontractamount >= CDec(fs_ConAmt(i)) Then
                                        If Not lb_Completed Then
                                            Dim ls_MarkCompletedConfirmation As String = "One or more of your " & Session("gs_Project_CusLabels_0") & "(s) have been billed 100% of the Contract Amount." & vbCrLf
                                            ls_MarkCompletedConfirmation = ls_MarkCompletedConfirmation & "Would you like to change the status of such " & Session("gs_Project_CusLabels_0") & "(s) to 'Completed'?"
                                            ' The confirmation text is encoded for JavaScript
                                            ' before it is registered, and the answer goes to
                                            ' "hid_f".
                                            BQJavaScriptGlobalLib.Confirm(HttpUtility.JavaScriptStringEncode(ls_MarkCompletedConfirmation), "hid_f")
                                            lb_Completed = True
                                        End If
                                        ' Collects flagged projects as a quoted, comma-terminated
                                        ' list. For example, 'P1','P2', is built up across rows
                                        ' and kept in ViewState.
                                        Me.ViewState("MarkProjectsCompleted") = Me.ViewState("MarkProjectsCompleted") & "'" & Me.fs_ProjID(i) & "'" & ","
                                    End If

                                End If
                            End If
                        End If
                        If fb_DraftInvoice = False Then
                            ' Custom-numbered non-draft projects store the number back without
                            ' prefix and postfix, unless fs_SkipCustomInvoiceUpdate is "-1". For
                            ' example, prefix "AB-" and number "AB-0042" store "0042". Replace
                            ' removes each occurrence of the text anywhere in the number.
                            If drProject("UseCustomInvNum") = -1 And String.Concat(Me.fs_SkipCustomInvoiceUpdate(i), "") <> "-1" Then
                                Dim strPrefix As String = drProject("InvPrefix") & ""
                                Dim strPostfix As String = drProject("InvPostFix") & ""
                                Dim strInvToStore As String
                                If strPrefix <> "" Then
                                    strInvToStore = ls_CustomInvNum.Replace(strPrefix, "")
                                Else
                                    strInvToStore = ls_CustomInvNum
                                End If
                                If strPostfix <> "" Then
                                    strInvToStore = strInvToStore.Replace(strPostfix, "")
                                End If
                                ls_SQLcmd = "UPDATE PROJECT SET InvNum = '" & Replace(strInvToStore, "'", "''") & "' where ProjectID ='" & Replace(Me.fs_ProjID(i), "'", "''") & "'"
                                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_SQLcmd)
                            End If
                        End If

                        ' Drafts are never queued for the receivables step.
                        If fb_DraftInvoice = False Then
                            TranIDList.Add(TransactionGuid.ToString)
                        End If
                    End If
                End If

            End If

        Next i
        'Update transactionaccounting table by transaction id
        If fb_DraftInvoice = False Then
            Dim tmpArrayList As ArrayList
            tmpArrayList = New ArrayList
            ' IDs go to gp_InsertInvoicesIntoAR in slices of at most 100. For example, 250 IDs
            ' give slices of 100, 100 and 50. The list is empty before each InsertRange and
            ' cleared after each call, so every call receives exactly one slice.
            Dim intCount As Integer = 100
            Dim li_Start As Integer
            For li_Start = 0 To TranIDList.Count - 1 Step intCount
                If li_Start + intCount < TranIDList.Count Then
                    tmpArrayList.InsertRange(0, TranIDList.GetRange(li_Start, intCount))
                Else
                    tmpArrayList.InsertRange(0, TranIDList.GetRange(li_Start, TranIDList.Count - (li_Start)))
                End If

                gp_InsertInvoicesIntoAR("", False, tmpArrayList)
                tmpArrayList.Clear()
            Next
            tmpArrayList.Clear()
            tmpArrayList = Nothing
        End If


        ' subUpdateLastInvNum runs only when at least one number was collected, since the array
        ' stays Nothing otherwise.
        If ((ls_Invoices Is Nothing) = False) Then
            If ls_Invoices.GetUpperBound(0) >= 0 Then 'Check for return other than -1
                subUpdateLastInvNum(ls_Invoices)
            End If
        End If

        ' Errors during cleanup are ignored, and Exit Sub keeps normal completion from falling
        ' into the handler.
        On Error Resume Next
        cmd.Dispose()
        Exit Sub
' Resume Next sends execution back to the statement after the one that failed, so processing
' continues from there.
Err_Renamed:
        Resume Next
        cmd.Dispose()
    End Sub

#End Region

End Class
