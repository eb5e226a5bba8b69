' Turns the invoices ticked in the review grid into Crystal Reports record-selection formulas, one
' per report template, and on print hands each formula to the routine that prepares that template.
' fp_PreviewPrint reads each checked row's data from the DataTable held in Session("dtIR"). It
' sorts the invoice into a contract-type, void or custom-template group and appends it to that
' group's filter text. In print mode it also stamps LastPrintedOn for each checked invoice. After
' the loop it calls fp_PrintBillsActual once per non-empty group, and that routine sets the draft
' formula, records the last void template in Session and appends the filter to ViewState.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Collections
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
#End Region
Partial Public Class InvReview
    Inherits BasePage

#Region "General Routines"
    
#Region "Event Routines"
    
#Region "Report Routines"
    
    ''' <summary>
    ''' PreviewOrPrint is compared only with "PRINT". Any other value still walks the grid and
    ''' builds every filter, but makes no database update and no report call.
    ''' </summary>
    Private Sub fp_PreviewPrint(ByVal PreviewOrPrint As String)
        ' Holds the result of DataTable.Select for the current grid row. Only the first element is
        ' read.
        Dim ldr_Row As DataRow()

        Dim lintCount2 As Integer
        Dim lintOpen As Integer
        Dim lintSendFlag As Integer
        Dim lblnEmailFlag As Boolean

        ' Distinct templates of custom invoices, kept in slots 1 to 200 in the order first seen.
        ' Slot 0 is never written. Index n here pairs with lstrCustomFilter(n).
        Dim lstrFileName(200) As String
        Dim lstrLastfile As String
        Dim ls_SQL1 As String

        ' Each group string collects a Crystal formula over TransactionTable. The "Archive"
        ' strings and lstrVoidFilter use TransactionArchive. An empty string means that group had
        ' no selected invoice, and the print step skips it.
        Dim lstrFixedFilter As String = ""
        Dim lstrHourlyFilter As String = ""
        Dim lstrHNTEFilter As String = ""
        Dim lstrCostPlusFilter As String = ""
        Dim lstrPercentageFilter As String = ""
        Dim lstrRecurringFilter As String = ""
        Dim lstrRNTEFilter As String = ""
        Dim lstrMarketingFilter As String = ""
        Dim lstrOverheadFilter As String = ""
        Dim lstrJointFilter As String = ""
        Dim lstrVoidFilter As String = ""
        Dim lstrVoidFilterArchive As String = ""
        Dim lstrFixedFilterArchive As String = ""
        Dim lstrHourlyFilterArchive As String = ""
        Dim lstrCostPlusFilterArchive As String = ""
        Dim lstrJointFilterArchive As String = ""
        ' Per-template selection formulas for custom invoices. They are filled contiguously from
        ' index 1 because a new template always takes the first empty slot of lstrFileName.
        Dim lstrCustomFilter(200) As String
        ' SQL-style WHERE text with one "TransactionInvNum = '...'" term per invoice that reached
        ' the STANDARD or CUSTOM branches, joined by " or ".
        Dim lstrUnionSQL As String = ""
        Dim lstrVoidInvoiceFile As String = ""

        Dim lstrProjectNumber As String = ""
        Dim lstrProjectConType As String = ""
        Dim lstrInvType As String = ""
        Dim lstrTransactionJointInv As String = ""
        Dim lstrProjectInvoiceFile As String = ""
        Dim lstrIsManualInv As String = ""
        Dim lstrTransactionPAyid As String = ""
        Dim lstrIsVoid As String = ""
        Dim lstrIsLateFeeInvoice As String = ""
        Dim lstrEmailFlag As String = ""
        Dim lstrTransactionInvSendBill As String = ""

        Dim llngIRCount As Integer = 0
        ' Only rows whose chkSelected box is ticked are processed. The rest of the grid is
        ' ignored.
        For llngIRCount = 0 To gridIR.Items.Count - 1 Step 1
            Dim chkSelected As CheckBox = gridIR.Items(llngIRCount).FindControl("chkSelected")
            If chkSelected.Checked = True Then
                Dim lintRealRow As Integer

                lintRealRow = DirectCast(gridIR.Items(llngIRCount), DataGridItem).ItemIndex


                ' Cell 27 of the grid row carries the value of the DataTable's Row column, and the
                ' lookup goes through the session table rather than the grid cells. If Select
                ' finds no match, ldr_Row(0) throws and the whole method stops.
                ldr_Row = CType(Session("dtIR"), DataTable).Select("Row=" & gridIR.Items(llngIRCount).Cells(27).Text)
                lstrTransactionPAyid = ldr_Row(0).Item("TransactionID")
                lstrTransactionJointInv = ldr_Row(0).Item("TransactionJointInv")
                lstrProjectConType = ldr_Row(0).Item("ProjectConType")
                lstrInvType = ldr_Row(0).Item("InvType")
                lstrEmailFlag = ldr_Row(0).Item("EmailFlag")
                ' Single quotes are doubled so the number can sit inside the single-quoted
                ' literals of both the Crystal formulas and the SQL update. For example, AB'12
                ' becomes AB''12.
                lstrProjectNumber = Replace(ldr_Row(0).Item("Inv#"), "'", "''")
                lstrIsManualInv = ldr_Row(0).Item("IsManualInv")
                lstrIsLateFeeInvoice = ldr_Row(0).Item("IsLateFeeInvoice")
                lstrProjectInvoiceFile = ldr_Row(0).Item("InvFile")
                lstrEmailFlag = ldr_Row(0).Item("EmailFlag")
                lstrTransactionInvSendBill = ldr_Row(0).Item("TransactionInvSendBill")


                'Set Send flag for email

                If lstrTransactionInvSendBill = "Y" Then
                    ' A send-bill value of "Y" marks the invoice for sending.
                    lintSendFlag = -1
                End If
                ' A late-fee invoice (IsLateFeeInvoice -1) is also marked unless its send-bill
                ' value is "B". CDbl needs a numeric IsLateFeeInvoice, or it throws.
                If lstrTransactionInvSendBill <> "B" And CDbl(lstrIsLateFeeInvoice) = -1 Then
                    lintSendFlag = -1
                End If


                ' The email flag becomes True when the send flag is -1 and EmailFlag is non-zero.
                ' Neither flag is cleared at the top of the loop, so once set they stay set for
                ' later rows.
                If lintSendFlag = -1 And Not CDbl(lstrEmailFlag) = 0 Then
                    lblnEmailFlag = True
                End If

                'IF project is joint then 
                If lstrTransactionJointInv = "-1" Then lstrProjectConType = "JOINT"

                ' A blank contract type forces the invoice into the STANDARD branch, where it
                ' falls to the fixed group unless it is joint or voided. A joint invoice never
                ' reaches this test blank, because its type was just set to "JOINT".
                If Trim(UCase(lstrProjectConType)) = "" Then
                    lstrInvType = "STANDARD"
                End If

                'IF project is STandard then
                lstrIsVoid = ""
                ' Only "STANDARD" and "CUSTOM" (case-insensitive) add to any filter. Other invoice
                ' types get no report, though in print mode their LastPrintedOn is still updated
                ' below.
                Select Case UCase(lstrInvType)
                    Case "STANDARD"
                        ' For a voided invoice, the real contract type is kept in lstrIsVoid so
                        ' the void branch can pick the matching void template. The type is then
                        ' replaced by "Void".
                        If CType(gridIR.Items(llngIRCount).FindControl("ChkIsVoid"), CheckBox).Checked = True Then
                            lstrIsVoid = lstrProjectConType
                            lstrProjectConType = "Void"
                        End If
                        ' Every case follows one pattern: the first invoice is written bare, and
                        ' later ones are appended as " or (...)". For invoices A then B the hourly
                        ' filter reads "{TransactionTable.TransactionInvNum} = 'A' AND
                        ' IsNull({TransactionTable.PayID}) or
                        ' ({TransactionTable.TransactionInvNum} = 'B' AND
                        ' IsNull({TransactionTable.PayID}))".
                        Select Case lstrProjectConType

                            Case "JOINT"
                                If lstrJointFilter = "" Then
                                    ' IsNull on PayID limits each invoice to its transaction rows
                                    ' that carry no PayID.
                                    lstrJointFilter = "{TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    lstrJointFilter = lstrJointFilter & " or ({TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID}))"
                                End If
                                ' Each STANDARD case, and each CUSTOM case, also appends the
                                ' invoice number to lstrUnionSQL.
                                If lstrUnionSQL = "" Then
                                    lstrUnionSQL = "TransactionInvNum = '" & lstrProjectNumber & "'"
                                Else
                                    lstrUnionSQL = lstrUnionSQL & " or TransactionInvNum = '" & lstrProjectNumber & "'"
                                End If

                            Case "Hourly"
                                If lstrHourlyFilter = "" Then
                                    lstrHourlyFilter = "{TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    lstrHourlyFilter = lstrHourlyFilter & " or ({TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID}))"
                                End If
                                If lstrUnionSQL = "" Then
                                    lstrUnionSQL = "TransactionInvNum = '" & lstrProjectNumber & "'"
                                Else
                                    lstrUnionSQL = lstrUnionSQL & " or TransactionInvNum = '" & lstrProjectNumber & "'"
                                End If

                            ' Both cost-plus contract types share one filter and so one report
                            ' template.
                            Case "Cost + Percentage", "Cost + Fixed Fee"
                                If lstrCostPlusFilter = "" Then
                                    lstrCostPlusFilter = "{TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    lstrCostPlusFilter = lstrCostPlusFilter & " or ({TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID}))"
                                End If
                                If lstrUnionSQL = "" Then
                                    lstrUnionSQL = "TransactionInvNum = '" & lstrProjectNumber & "'"
                                Else
                                    lstrUnionSQL = lstrUnionSQL & " or TransactionInvNum = '" & lstrProjectNumber & "'"
                                End If

                            Case "Hourly Not to Exceed"
                                If lstrHNTEFilter = "" Then
                                    lstrHNTEFilter = "{TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    lstrHNTEFilter = lstrHNTEFilter & " or ({TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID}))"
                                End If
                                If lstrUnionSQL = "" Then
                                    lstrUnionSQL = "TransactionInvNum = '" & lstrProjectNumber & "'"
                                Else
                                    lstrUnionSQL = lstrUnionSQL & " or TransactionInvNum = '" & lstrProjectNumber & "'"
                                End If

                            Case "Marketing"
                                If lstrMarketingFilter = "" Then
                                    lstrMarketingFilter = "{TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    lstrMarketingFilter = lstrMarketingFilter & " or ({TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID}))"
                                End If
                                If lstrUnionSQL = "" Then
                                    lstrUnionSQL = "TransactionInvNum = '" & lstrProjectNumber & "'"
                                Else
                                    lstrUnionSQL = lstrUnionSQL & " or TransactionInvNum = '" & lstrProjectNumber & "'"
                                End If

                            Case "Overhead"
                                If lstrOverheadFilter = "" Then
                                    lstrOverheadFilter = "{TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    lstrOverheadFilter = lstrOverheadFilter & " or ({TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID}))"
                                End If
                                If lstrUnionSQL = "" Then
                                    lstrUnionSQL = "TransactionInvNum = '" & lstrProjectNumber & "'"
                                Else
                                    lstrUnionSQL = lstrUnionSQL & " or TransactionInvNum = '" & lstrProjectNumber & "'"
                                End If

                            Case "Percentage"
                                If lstrPercentageFilter = "" Then
                                    lstrPercentageFilter = "{TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    lstrPercentageFilter = lstrPercentageFilter & " or ({TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID}))"
                                End If
                                If lstrUnionSQL = "" Then
                                    lstrUnionSQL = "TransactionInvNum = '" & lstrProjectNumber & "'"
                                Else
                                    lstrUnionSQL = lstrUnionSQL & " or TransactionInvNum = '" & lstrProjectNumber & "'"
                                End If

                            ' All three recurring variants share the recurring filter. "Recurring
                            ' With Cap" has its own group below.
                            Case "Recurring", "Recurring + Expense", "Recurring + Hourly"
                                If lstrRecurringFilter = "" Then
                                    lstrRecurringFilter = "{TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    lstrRecurringFilter = lstrRecurringFilter & " or ({TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID}))"
                                End If
                                If lstrUnionSQL = "" Then
                                    lstrUnionSQL = "TransactionInvNum = '" & lstrProjectNumber & "'"
                                Else
                                    lstrUnionSQL = lstrUnionSQL & " or TransactionInvNum = '" & lstrProjectNumber & "'"
                                End If
                            Case "Recurring With Cap"
                                If lstrRNTEFilter = "" Then
                                    lstrRNTEFilter = "{TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    lstrRNTEFilter = lstrRNTEFilter & " or ({TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID}))"
                                End If
                                If lstrUnionSQL = "" Then
                                    lstrUnionSQL = "TransactionInvNum = '" & lstrProjectNumber & "'"
                                Else
                                    lstrUnionSQL = lstrUnionSQL & " or TransactionInvNum = '" & lstrProjectNumber & "'"
                                End If

                            ' Voided invoices are selected from TransactionArchive instead of
                            ' TransactionTable.
                            Case "Void"

                                ' Manual voids all go to one group, whatever their contract type.
                                ' Their template is the single value lstrVoidInvoiceFile, so the
                                ' last manual void processed decides it for the whole group.
                                If lstrIsManualInv = "-1" Then
                                    If lstrVoidFilterArchive = "" Then
                                        lstrVoidFilterArchive = "{TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID})"
                                    Else
                                        lstrVoidFilterArchive = lstrVoidFilterArchive & " or ({TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID}))"
                                    End If
                                    ' A late-fee flag of 0 selects the plain manual void template.
                                    ' Any other number selects the finance-charge void template.
                                    If CDbl(lstrIsLateFeeInvoice) = 0 Then
                                        lstrVoidInvoiceFile = "Manual Invoices\Manual Void Invoice.rpc"
                                    Else
                                        lstrVoidInvoiceFile = "Manual Invoices\Finance Charge Void Invoice.rpc"
                                    End If
                                Else

                                    ' A non-manual void is grouped by the contract type it had
                                    ' before being marked void. Only Fixed, JOINT, Hourly and the
                                    ' two cost-plus types have their own void groups.
                                    Select Case lstrIsVoid
                                        Case "Fixed"
                                            If lstrFixedFilterArchive = "" Then
                                                lstrFixedFilterArchive = "{TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                lstrFixedFilterArchive = lstrFixedFilterArchive & " or ({TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                        Case "JOINT"
                                            If lstrJointFilterArchive = "" Then
                                                lstrJointFilterArchive = "{TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                lstrJointFilterArchive = lstrJointFilterArchive & " or ({TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                        Case "Hourly"
                                            If lstrHourlyFilterArchive = "" Then
                                                lstrHourlyFilterArchive = "{TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                lstrHourlyFilterArchive = lstrHourlyFilterArchive & " or ({TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                        Case "Cost + Percentage", "Cost + Fixed Fee"
                                            If lstrCostPlusFilterArchive = "" Then
                                                lstrCostPlusFilterArchive = "{TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                lstrCostPlusFilterArchive = lstrCostPlusFilterArchive & " or ({TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                        ' Every other original type, such as Marketing, Overhead
                                        ' or Percentage, lands in lstrVoidFilter. That group is
                                        ' later printed with the hourly void template.
                                        Case Else
                                            If lstrVoidFilter = "" Then
                                                lstrVoidFilter = "{TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                lstrVoidFilter = lstrVoidFilter & " or ({TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                    End Select

                                End If
                                If lstrUnionSQL = "" Then
                                    lstrUnionSQL = "TransactionInvNum = '" & lstrProjectNumber & "'"
                                Else
                                    lstrUnionSQL = lstrUnionSQL & " or TransactionInvNum = '" & lstrProjectNumber & "'"
                                End If


                            ' "Fixed" and any type not matched above, including a blank one, fall
                            ' through to the fixed group.
                            Case Else


                                If lstrFixedFilter = "" Then
                                    lstrFixedFilter = "{TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    lstrFixedFilter = lstrFixedFilter & " or ({TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID}))"
                                End If

                                If lstrUnionSQL = "" Then
                                    lstrUnionSQL = "TransactionInvNum = '" & lstrProjectNumber & "'"
                                Else
                                    lstrUnionSQL = lstrUnionSQL & " or TransactionInvNum = '" & lstrProjectNumber & "'"
                                End If
                        End Select

                    ' Custom invoices mirror the STANDARD void handling. Non-void custom invoices
                    ' are grouped by their own InvFile template rather than by contract type.
                    Case "CUSTOM"
                        If CType(gridIR.Items(llngIRCount).FindControl("ChkIsVoid"), CheckBox).Checked = True Then
                            lstrIsVoid = lstrProjectConType
                            lstrProjectConType = "Void"
                        End If
                        Select Case lstrProjectConType
                            Case "Void"
                                If lstrIsManualInv = "-1" Then
                                    If lstrVoidFilterArchive = "" Then
                                        lstrVoidFilterArchive = "{TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID})"
                                    Else
                                        lstrVoidFilterArchive = lstrVoidFilterArchive & " or ({TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID}))"
                                    End If
                                    ' lstrVoidInvoiceFile is a single value, so the last manual
                                    ' void processed picks the template for every invoice
                                    ' in lstrVoidFilterArchive. IsLateFeeInvoice must be numeric,
                                    ' or CDbl throws.
                                    If CDbl(lstrIsLateFeeInvoice) = 0 Then
                                        lstrVoidInvoiceFile = "Manual Invoices\Manual Void Invoice.rpc"
                                    Else
                                        lstrVoidInvoiceFile = "Manual Invoices\Finance Charge Void Invoice.rpc"
                                    End If
                                    ' Unlike the STANDARD branch, this branch stores the chosen
                                    ' manual void template in Session right away. A later void
                                    ' call to fp_PrintBillsActual overwrites it.
                                    Session("IR_ProjectInvoiceFile") = lstrVoidInvoiceFile
                                Else

                                    Select Case lstrIsVoid
                                        Case "Fixed"
                                            If lstrFixedFilterArchive = "" Then
                                                lstrFixedFilterArchive = "{TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                lstrFixedFilterArchive = lstrFixedFilterArchive & " or ({TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                        Case "JOINT"
                                            If lstrJointFilterArchive = "" Then
                                                lstrJointFilterArchive = "{TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                lstrJointFilterArchive = lstrJointFilterArchive & " or ({TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                        Case "Hourly"
                                            If lstrHourlyFilterArchive = "" Then
                                                lstrHourlyFilterArchive = "{TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                lstrHourlyFilterArchive = lstrHourlyFilterArchive & " or ({TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                        Case "Cost + Percentage", "Cost + Fixed Fee"
                                            If lstrCostPlusFilterArchive = "" Then
                                                lstrCostPlusFilterArchive = "{TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                lstrCostPlusFilterArchive = lstrCostPlusFilterArchive & " or ({TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                        Case Else
                                            If lstrVoidFilter = "" Then
                                                lstrVoidFilter = "{TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                lstrVoidFilter = lstrVoidFilter & " or ({TransactionArchive.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                    End Select

                                End If
                                If lstrUnionSQL = "" Then
                                    lstrUnionSQL = "TransactionInvNum = '" & lstrProjectNumber & "'"
                                Else
                                    lstrUnionSQL = lstrUnionSQL & " or TransactionInvNum = '" & lstrProjectNumber & "'"
                                End If
                            Case Else
                                ' lintOpen ends as the lstrFileName slot for this invoice's
                                ' template. The first custom invoice of the run takes slot 1
                                ' directly.
                                If lintOpen = 0 Then
                                    lintOpen = 1
                                    lstrFileName(1) = Trim(lstrProjectInvoiceFile)
                                Else

                                    lintOpen = 1
                                    lstrLastfile = "DUMMY"
                                    ' The scan walks the slots from 1 and stops either at the slot
                                    ' holding the same template or at the first empty slot. Trim
                                    ' of an unset slot yields "". With slots A.rpc and B.rpc,
                                    ' template B.rpc stops after slot 2 with lintOpen 3, and C.rpc
                                    ' stops after slot 3 with lintOpen 4. A 201st distinct
                                    ' template would run past the array bound.
                                    Do While lstrLastfile <> ""
                                        lstrLastfile = Trim(lstrFileName(lintOpen))
                                        If lstrLastfile = Trim(lstrProjectInvoiceFile) Then
                                            lstrLastfile = ""
                                        End If

                                        lintOpen = lintOpen + 1
                                    Loop
                                    ' Stepping back one lands on the matched or empty slot, slot 2
                                    ' or 3 in the example. The name is rewritten there, which is
                                    ' harmless for a match and claims the slot for a new template.
                                    lintOpen = lintOpen - 1
                                    lstrFileName(lintOpen) = Trim(lstrProjectInvoiceFile)

                                End If


                                ' The invoice joins the formula of its template's slot, so
                                ' invoices sharing an InvFile print together.
                                If lstrCustomFilter(lintOpen) = "" Then
                                    lstrCustomFilter(lintOpen) = "{TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    lstrCustomFilter(lintOpen) = lstrCustomFilter(lintOpen) & " or ({TransactionTable.TransactionInvNum} = '" & lstrProjectNumber & "' AND IsNull({TransactionTable.PayID}))"
                                End If

                                If lstrUnionSQL = "" Then
                                    lstrUnionSQL = "TransactionInvNum = '" & lstrProjectNumber & "'"
                                Else
                                    lstrUnionSQL = lstrUnionSQL & " or TransactionInvNum = '" & lstrProjectNumber & "'"
                                End If

                        End Select
                End Select


                ' In print mode each checked invoice gets LastPrintedOn set to the current UTC
                ' time as soon as it is processed, before any report call is made.
                If PreviewOrPrint = "PRINT" Then


                    Try

                        ' The date literal depends on the provider. SQL gets a quoted string, and
                        ' any other provider gets a #...# literal.
                        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                            ls_SQL1 = "UPDATE TransactionTable "

                            ls_SQL1 = ls_SQL1 & " SET TransactionTable.LastPrintedOn = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' "
                            ls_SQL1 = ls_SQL1 & " WHERE TransactionTable.TransactionInvNum = '" & lstrProjectNumber & "';"
                            gf_ExecuteQuery(Session("cnGlobal"), ls_SQL1)
                        Else
                            ls_SQL1 = "UPDATE TransactionTable "

                            ' #date# is the OleDb/Access date literal form. MakeUSDATE formats the
                            ' UTC time for it.
                            ls_SQL1 = ls_SQL1 & " SET TransactionTable.LastPrintedOn = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                            ls_SQL1 = ls_SQL1 & " WHERE TransactionTable.TransactionInvNum = '" & lstrProjectNumber & "';"
                            gf_ExecuteQuery(Session("cnGlobal"), ls_SQL1)
                        End If

                    Catch ex As Exception

                    End Try



                End If
            End If
        Next

        Dim htblInvReportList As Hashtable

        ' Report calls happen only for "PRINT", after every selected row has been grouped.
        Select Case PreviewOrPrint
            Case "PRINT"


                htblInvReportList = New Hashtable
                ' Fills the table with template names that are looked up below by keys such as
                ' "ls_REPORTS_FIXEDINV".
                ff_getInvoiceTemplatesIntoHasTable(htblInvReportList)

                If lstrJointFilter <> "" Then
                    ' Groups are handed over in a fixed order: contract types, then void groups,
                    ' then custom templates. Each call appends to the ViewState formula in that
                    ' order.
                    fp_PrintBillsActual("JOINT", lstrJointFilter, "PR", htblInvReportList.Item("ls_REPORTS_JOINTINV"))
                End If
                If lstrFixedFilter <> "" Then
                    fp_PrintBillsActual("FIXED", lstrFixedFilter, "PR", htblInvReportList.Item("ls_REPORTS_FIXEDINV"))
                End If
                If lstrHourlyFilter <> "" Then
                    fp_PrintBillsActual("HOURLY", lstrHourlyFilter, "PR", htblInvReportList.Item("ls_REPORTS_HOURLYINV"))
                End If
                If lstrCostPlusFilter <> "" Then
                    fp_PrintBillsActual("COSTPLUS", lstrCostPlusFilter, "PR", htblInvReportList.Item("ls_REPORTS_COSTPLUSINV"))
                End If
                If lstrHNTEFilter <> "" Then
                    fp_PrintBillsActual("HNTE", lstrHNTEFilter, "PR", htblInvReportList.Item("ls_REPORTS_HNTEINV"))
                End If

                If lstrPercentageFilter <> "" Then
                    fp_PrintBillsActual("PERCENTAGE", lstrPercentageFilter, "PR", htblInvReportList.Item("ls_REPORTS_PERCENTAGEINV"))
                End If


                If lstrRecurringFilter <> "" Then
                    fp_PrintBillsActual("RECURRING", lstrRecurringFilter, "PR", htblInvReportList.Item("ls_REPORTS_RECURRINGINV"))
                End If

                If lstrRNTEFilter <> "" Then
                    ' The RNTE group uses the template stored under the key "ls_REPORTS_RNTEST".
                    fp_PrintBillsActual("RNTE", lstrRNTEFilter, "PR", htblInvReportList.Item("ls_REPORTS_RNTEST"))
                End If

                If lstrMarketingFilter <> "" Then
                    fp_PrintBillsActual("MARKETING", lstrMarketingFilter, "PR", htblInvReportList.Item("ls_REPORTS_MARKETINGINV"))
                End If

                If lstrOverheadFilter <> "" Then
                    fp_PrintBillsActual("OVERHEAD", lstrOverheadFilter, "PR", htblInvReportList.Item("ls_REPORTS_OVERHEADINV"))
                End If

                If lstrVoidFilter <> "" Then
                    ' Void groups pass "PV" where other groups pass "PR", and each names its void
                    ' template directly instead of looking it up in the hashtable.
                    fp_PrintBillsActual("VOID", lstrVoidFilter, "PV", "\Hourly Invoices\Hourly Void Invoice.rpc")
                End If

                ' This group uses the template chosen for manual voids in the void branches.
                If lstrVoidFilterArchive <> "" Then
                    fp_PrintBillsActual("VOID", lstrVoidFilterArchive, "PV", lstrVoidInvoiceFile)

                End If
                If lstrFixedFilterArchive <> "" Then
                    ' Each void call overwrites Session("IR_ProjectInvoiceFile"). After printing
                    ' it holds the template of the last non-empty void group in this sequence, for
                    ' example the cost-plus void template when that group has invoices.
                    fp_PrintBillsActual("VOID", lstrFixedFilterArchive, "PV", "\Fixed Invoices\Fixed Void Invoice.rpc")
                End If
                If lstrJointFilterArchive <> "" Then
                    fp_PrintBillsActual("VOID", lstrJointFilterArchive, "PV", "\Joint Invoices\Joint Void Invoice.rpc")
                End If
                If lstrHourlyFilterArchive <> "" Then
                    fp_PrintBillsActual("VOID", lstrHourlyFilterArchive, "PV", "\Hourly Invoices\Hourly Void Invoice.rpc")
                End If
                If lstrCostPlusFilterArchive <> "" Then
                    fp_PrintBillsActual("VOID", lstrCostPlusFilterArchive, "PV", "\Cost Plus Invoices\Cost Plus Void Invoice.rpc")
                End If

                ' Custom filters are read from slot 1 until the first empty one. Slots fill
                ' contiguously, so this reaches every custom group, and the bound of 200 matches
                ' the arrays' last index.
                lintCount2 = 1
                Do
                    If lstrCustomFilter(lintCount2) = "" Then
                        Exit Do
                    End If
                    ' Slot n's filter is printed with slot n's template, trimmed.
                    fp_PrintBillsActual("CUSTOM", lstrCustomFilter(lintCount2), "PR", Trim(lstrFileName(lintCount2)))
                    lintCount2 = lintCount2 + 1
                Loop Until lintCount2 > 200

        End Select

    End Sub
    ''' <summary>
    ''' Prepares one invoice group: it normalises the template path, records void templates in
    ''' Session, sets the draft formula from chkDraftInv and appends filterstring to the page's
    ''' accumulated selection formula.
    ''' </summary>
    Private Sub fp_PrintBillsActual(ByVal contype As String, ByVal filterstring As String, ByVal PreviewOrPrint As String, ByVal Reportfilename As String)

        Dim lintIndex As Short
        Dim larrFormulaFields(1) As String
        Dim larrFormulas(1) As String

        ' Contains checks for a backslash anywhere in the name. "Fixed.rpc" becomes "\Fixed.rpc",
        ' while "Manual Invoices\Manual Void Invoice.rpc" stays as given.
        If Not Reportfilename.Contains("\") Then
            Reportfilename = "\" & Reportfilename
        End If

        ' Only void groups record their template in Session. When several void groups print, the
        ' last one wins.
        If contype = "VOID" Then
            Session("IR_ProjectInvoiceFile") = Reportfilename
        End If

        ' Example: InvoicesPath "C:\Inv\" with "\Fixed Invoices\Fixed Void Invoice.rpc" gives
        ' "C:\Inv\\Fixed Invoices\..." and, after the replace below, "C:\Inv\Fixed Invoices\Fixed
        ' Void Invoice.rpc".
        Dim lstrFilenamePrinting As String = Session("InvoicesPath") & Reportfilename

        'Crytal doesn't print to a UNC location. So we can no longer hard code the \\ at the beginning.
        lstrFilenamePrinting = lstrFilenamePrinting.Replace("\\", "\")


        lintIndex = 0

        ' One formula is always set, BRINOMEX_SHOW_DRAFT, as "True" or "False" from the draft
        ' checkbox, so lintIndex is 1 either way. The arrays have room for two entries.
        If chkDraftInv.Checked = True Then
            larrFormulas(0) = "True"
            larrFormulaFields(0) = "BRINOMEX_SHOW_DRAFT"
            lintIndex = 1
        Else
            larrFormulas(0) = "False"
            larrFormulaFields(0) = "BRINOMEX_SHOW_DRAFT"
            lintIndex = 1
        End If

        ' This is a substring test. A filter already contained in the accumulated text is not
        ' added again; before the page's first print the accumulated text is empty. After two
        ' calls it reads "F1 or F2 or ", with a trailing " or ".
        If Not (ViewState("IR_SelectionFormulaMultipeInv") & "").Contains(filterstring) Then
            ' Holding the text in ViewState keeps it across postbacks of this page, so groups
            ' printed on earlier postbacks stay in the combined formula.
            ViewState("IR_SelectionFormulaMultipeInv") += filterstring
            ViewState("IR_SelectionFormulaMultipeInv") += " or "
        End If
    End Sub
#End Region
#End Region

#End Region

End Class
