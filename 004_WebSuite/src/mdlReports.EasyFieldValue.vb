' Turns a stored field code into the text shown on a report. The field name picks a branch, and
' the raw value picks the label inside it. Most labels are fixed text. Some come from per-user
' labels kept in the ASP.NET session, and account-type and journal-type names come from a database
' lookup on the session connection. Any exception is caught and the raw value is returned, so a
' caller always gets something to print.
Option Strict Off
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web
Partial Public Module mdlReports
    ''' <summary>
    ''' Only FieldName is trimmed and upper-cased before matching, so "  tebill " selects the TEBILL
    ''' branch; Value is compared exactly as given, untrimmed. pTableName matters only for PRIORITY.
    ''' Although the return type is Object, the result is the built string or, on error, Value. A
    ''' branch that takes a session item can give Nothing when that key is missing from the session.
    ''' </summary>
    Public Function gp_MakeEasyFieldValue(ByRef FieldName As String, ByRef Value As String, Optional ByVal pTableName As String = "") As Object
        'Description:				    This function is to convert Value to Describtion
        Dim ls_EasyFieldDescribtion As String
        ' Starting from an empty string means a recognised field whose value matches none of its
        ' cases returns "". This happens in the EXPTYPE, PRIORITY, TRANSACTIONTYPE and DATATBL
        ' branches. For example, EXPTYPE with "7" gives "".
        ls_EasyFieldDescribtion = ""
        ' Everything below runs inside the Try. A Nothing FieldName, a Nothing pTableName in the
        ' PRIORITY branch, or a non-numeric value passed to a numeric conversion falls through to
        ' the Catch, which returns the untouched Value.
        Try
            Select Case FieldName.Trim.ToUpper
                Case "EXPTYPE"
                    ' These cases are Integer literals while Value is a String. Under Option
                    ' Strict Off, each comparison converts Value to a number first, so "1" and
                    ' "1.0" both match Case 1. A non-numeric value such as "X" throws here and
                    ' comes back unchanged through the Catch.
                    Select Case Value
                        Case 0
                            ls_EasyFieldDescribtion = "Other Charge-Item"
                        Case 1
                            ls_EasyFieldDescribtion = "Inventory"
                        Case 2
                            ls_EasyFieldDescribtion = "Non-Inventory"
                    End Select
                ' This branch compares strings, so "10" matches no case and is returned as-is by
                ' Case Else. The retainer code is the letter "A". Codes 1 and 13 take their check
                ' wording from the session's CMainCheck entry, and 13 prefixes it with "E-".
                Case "PAYMETHOD"                '1 Check, 2 Cash, 3 Credit, 4 Writeoff
                    Select Case Value
                        Case "1"
                            ls_EasyFieldDescribtion = HttpContext.Current.Session("CMainCheck")
                        Case "2"
                            ls_EasyFieldDescribtion = "Cash"
                        Case "3"
                            ls_EasyFieldDescribtion = "Credit"
                        Case "4"
                            ls_EasyFieldDescribtion = "Writeoff"
                        Case "5"
                            ls_EasyFieldDescribtion = "Other"
                        Case "6"
                            ls_EasyFieldDescribtion = "Debit"
                        Case "7"
                            ls_EasyFieldDescribtion = "Credit Card"
                        Case "8"
                            ls_EasyFieldDescribtion = "EFT"
                        Case "9"
                            ls_EasyFieldDescribtion = "Money Order"
                        Case "A"
                            ls_EasyFieldDescribtion = "Use Retainer"
                        Case "11"
                            ls_EasyFieldDescribtion = "NSF"
                        Case "12"
                            ls_EasyFieldDescribtion = "PayPal"
                        Case "13"
                            ls_EasyFieldDescribtion = "E-" & HttpContext.Current.Session("CMainCheck")
                        Case "14"
                            ls_EasyFieldDescribtion = "Wire Transfer"
                        Case Else
                            ls_EasyFieldDescribtion = Value
                    End Select
                Case "TEBILL"
                    ' In this and the other yes/no flags, only the exact string "-1" counts as
                    ' set. Any other value, including "0", "" or "1", gives the negative label.
                    If Value = "-1" Then
                        ls_EasyFieldDescribtion = "Billable"
                    Else
                        ls_EasyFieldDescribtion = "Non-Billable"
                    End If
                ' These labels are upper-cased at run time so they can be compared with the
                ' already upper-cased FieldName. Writing them in mixed case would otherwise never
                ' match.
                Case "ActivityBillable".ToUpper
                    If Value = "-1" Then
                        ls_EasyFieldDescribtion = "Billable"
                    Else
                        ls_EasyFieldDescribtion = "Non-Billable"
                    End If
                ' Two field names share one branch here. Both ELBillable and ExpBillable use the
                ' same "-1" means Billable rule.
                Case "ELBillable".ToUpper, "ExpBillable".ToUpper
                    If Value = "-1" Then
                        ls_EasyFieldDescribtion = "Billable"
                    Else
                        ls_EasyFieldDescribtion = "Non-Billable"
                    End If
                Case "ELBilled".ToUpper
                    ' Billed status is a letter code rather than a flag. Only "P" gives Billed,
                    ' and anything else, blank included, is reported as Un-Billed.
                    If Value = "P" Then
                        ls_EasyFieldDescribtion = "Billed"
                    Else
                        ls_EasyFieldDescribtion = "Un-Billed"
                    End If
                Case "ELPosted".ToUpper
                    If Value = "-1" Then
                        ls_EasyFieldDescribtion = "Yes"
                    Else
                        ls_EasyFieldDescribtion = "No"
                    End If
                Case "PayRetainer".ToUpper
                    If Value = "-1" Then
                        ls_EasyFieldDescribtion = "Yes"
                    Else
                        ls_EasyFieldDescribtion = "No"
                    End If
                Case "TEBillStatus".ToUpper
                    If Value = "P" Then
                        ls_EasyFieldDescribtion = "Billed"
                    Else
                        ls_EasyFieldDescribtion = "Un-Billed"
                    End If
                Case "TEXtraWork".ToUpper
                    If Value = "-1" Then
                        ls_EasyFieldDescribtion = "Yes"
                    Else
                        ls_EasyFieldDescribtion = "No"
                    End If
                Case "TEPosted".ToUpper
                    If Value = "-1" Then
                        ls_EasyFieldDescribtion = "Yes"
                    Else
                        ls_EasyFieldDescribtion = "No"
                    End If
                Case "TEOT".ToUpper
                    If Value = "-1" Then
                        ls_EasyFieldDescribtion = "Yes"
                    Else
                        ls_EasyFieldDescribtion = "No"
                    End If
                Case "IsInActive".ToUpper
                    If Value = "-1" Then
                        ls_EasyFieldDescribtion = "Yes"
                    Else
                        ls_EasyFieldDescribtion = "No"
                    End If
                Case "ApprovalStatus".ToUpper
                    ' Codes 0 to 4 map to workflow states, and an unknown code such as "9" is
                    ' passed through unchanged rather than blanked.
                    Select Case Value
                        Case "0"
                            ls_EasyFieldDescribtion = "No Status"
                        Case "1"
                            ls_EasyFieldDescribtion = "Submitted"
                        Case "2"
                            ls_EasyFieldDescribtion = "Approved"
                        Case "3"
                            ls_EasyFieldDescribtion = "Forwarded"
                        Case "4"
                            ls_EasyFieldDescribtion = "Rejected"
                        Case Else
                            ls_EasyFieldDescribtion = Value
                    End Select
                Case "TEMemoExists".ToUpper
                    If Value = "-1" Then
                        ls_EasyFieldDescribtion = "Yes"
                    Else
                        ls_EasyFieldDescribtion = "No"
                    End If
                Case "IsSub".ToUpper
                    If Value = "-1" Then
                        ls_EasyFieldDescribtion = "Yes"
                    Else
                        ls_EasyFieldDescribtion = "No"
                    End If
                Case "AccountTypeID".ToUpper
                    ' CLng turns Value into a whole number before it is joined into the SQL text,
                    ' so "abc" throws and the Catch returns "abc". CLng rounds fractional input,
                    ' so "2.5" looks up ID 2. The query runs on the connection held in the
                    ' session's CnGlobal entry, and its scalar result becomes the description.
                    ls_EasyFieldDescribtion = gf_ExecuteQueryScalar("SELECT AccountTypeName FROM AccountTypeList WHERE AccountTypeID=" & CLng(Value), HttpContext.Current.Session("CnGlobal"))
                Case "JType".ToUpper
                    ' This is the same pattern as the account-type lookup, keyed on the journal
                    ' type, using the same session connection and the same CLng conversion.
                    ls_EasyFieldDescribtion = gf_ExecuteQueryScalar("SELECT Description FROM ProjectJournaltype WHERE JType=" & CLng(Value), HttpContext.Current.Session("CnGlobal"))
                Case "isLateFeeInvoice".ToUpper
                    If Value = "-1" Then
                        ls_EasyFieldDescribtion = "Yes"
                    Else
                        ls_EasyFieldDescribtion = "No"
                    End If
                Case "ENTRYTYPE"
                    ' Codes 0 through 17 map to entity names, and any other value is returned
                    ' unchanged.
                    Select Case Value
                        Case "0"
                            ls_EasyFieldDescribtion = "Employees"
                        Case "1"
                            ls_EasyFieldDescribtion = "Vendors"
                        Case "2"
                            ls_EasyFieldDescribtion = "Clients"
                        Case "3"
                            ls_EasyFieldDescribtion = "Projects"
                        Case "4"
                            ls_EasyFieldDescribtion = "Activities"
                        Case "5"
                            ls_EasyFieldDescribtion = "ExpenseCodes"
                        Case "6"
                            ls_EasyFieldDescribtion = "Accounts"
                        Case "7"
                            ls_EasyFieldDescribtion = "ExpenseLog"
                        Case "8"
                            ls_EasyFieldDescribtion = "TimeEntries"
                        Case "9"
                            ls_EasyFieldDescribtion = "Invoices"
                        Case "10"
                            ls_EasyFieldDescribtion = "Payments"
                        Case "11"
                            ls_EasyFieldDescribtion = "VendorBill"
                        Case "12"
                            ls_EasyFieldDescribtion = "Estimates"
                        Case "13"
                            ls_EasyFieldDescribtion = "All"
                        Case "14"
                            ls_EasyFieldDescribtion = "CreditMemo"
                        Case "15"
                            ls_EasyFieldDescribtion = "Purchase Order"
                        Case "16"
                            ls_EasyFieldDescribtion = "PTO"
                        Case "17"
                            ls_EasyFieldDescribtion = "General"
                        Case Else
                            ls_EasyFieldDescribtion = Value
                    End Select
                Case "PRIORITY"
                    ' Priority codes depend on the source table. EMPLOYEEPROJECTDATA uses a 0–100
                    ' scale where higher means more urgent. Every other table uses 0–2 where 0 is
                    ' High. So "80" gives High for EMPLOYEEPROJECTDATA but "" elsewhere, because
                    ' neither inner Select has a Case Else.
                    Select Case pTableName.ToUpper
                        Case "EMPLOYEEPROJECTDATA"
                            Select Case Value
                                Case "80"
                                    ls_EasyFieldDescribtion = "High"
                                Case "60"
                                    ls_EasyFieldDescribtion = "Medium"
                                Case "40"
                                    ls_EasyFieldDescribtion = "Low"
                                Case "100"
                                    ls_EasyFieldDescribtion = "Urgent"
                                Case "0"
                                    ls_EasyFieldDescribtion = "No Priority"
                            End Select
                        Case Else
                            Select Case Value
                                Case "0"
                                    ls_EasyFieldDescribtion = "High"
                                Case "1"
                                    ls_EasyFieldDescribtion = "Medium"
                                Case "2"
                                    ls_EasyFieldDescribtion = "Low"
                            End Select
                    End Select
                Case "WORKFLOWACTION"
                    Select Case Value
                        Case "0"
                            ls_EasyFieldDescribtion = "UnSubmit"
                        Case "1"
                            ls_EasyFieldDescribtion = "Submit"
                        Case "2"
                            ls_EasyFieldDescribtion = "Approve"
                        Case "3"
                            ls_EasyFieldDescribtion = "Forward"
                        Case "4"
                            ls_EasyFieldDescribtion = "Reject"
                        Case "5"
                            ls_EasyFieldDescribtion = "UnApprove"
                        ' Any unlisted action code, for example "9" or "", gets the same label as
                        ' code 5 rather than the raw value.
                        Case Else
                            ls_EasyFieldDescribtion = "UnApprove"
                    End Select
                Case "TRANSACTIONTYPE"
                    ' Codes 0 to 21 map to transaction names, and code 0 takes its label from the
                    ' session's CMainCheck entry. There is no Case Else, so a code outside that
                    ' range gives "".
                    Select Case Value
                        Case "0"
                            ls_EasyFieldDescribtion = HttpContext.Current.Session("CMainCheck")
                        Case "1"
                            ls_EasyFieldDescribtion = "EFT"
                        Case "2"
                            ls_EasyFieldDescribtion = "Transfer"
                        Case "3"
                            ls_EasyFieldDescribtion = "Deposit "
                        Case "4"
                            ls_EasyFieldDescribtion = "BillPay"
                        Case "5"
                            ls_EasyFieldDescribtion = "GENJRNL"
                        Case "6"
                            ls_EasyFieldDescribtion = "Bill"
                        Case "7"
                            ls_EasyFieldDescribtion = "BillCredit "
                        Case "8"
                            ls_EasyFieldDescribtion = "CREDMEMO "
                        Case "9"
                            ls_EasyFieldDescribtion = "CCCHARGE"
                        Case "10"
                            ls_EasyFieldDescribtion = "CCCREDIT"
                        Case "11"
                            ls_EasyFieldDescribtion = "Discount"
                        Case "12"
                            ls_EasyFieldDescribtion = "Invoice"
                        Case "13"
                            ls_EasyFieldDescribtion = "ITEMRCPT"
                        Case "14"
                            ls_EasyFieldDescribtion = "LIABCHK"
                        Case "15"
                            ls_EasyFieldDescribtion = "PAYCHK"
                        Case "16"
                            ls_EasyFieldDescribtion = "Payment"
                        Case "17"
                            ls_EasyFieldDescribtion = "STMTCHG"
                        Case "18"
                            ls_EasyFieldDescribtion = "RCPT"
                        Case "19"
                            ls_EasyFieldDescribtion = "TAXPMT"
                        Case "20"
                            ls_EasyFieldDescribtion = "MNLINV"
                        Case "21"
                            ls_EasyFieldDescribtion = "OTHER"
                    End Select
                Case "PRINTSTATUS"
                    Select Case Value
                        ' This flag follows the same "-1" rule as the others but returns the
                        ' labels in capitals.
                        Case "-1"
                            ls_EasyFieldDescribtion = "YES"
                        Case Else
                            ls_EasyFieldDescribtion = "NO"
                    End Select
                ' Payee and depositor types share the same codes, and each resolves to a
                ' session-held custom label: 0 for vendor, 1 for employee, 2 for client. Other
                ' codes are returned unchanged.
                Case "PAYEETYPE", "DEPOSITORTYPE"
                    Select Case Value
                        Case "0"
                            ls_EasyFieldDescribtion = HttpContext.Current.Session("VNDRCustonLabel")
                        Case "1"
                            ls_EasyFieldDescribtion = HttpContext.Current.Session("gs_Employee_CusLabels_0")
                        Case "2"
                            ls_EasyFieldDescribtion = HttpContext.Current.Session("Client_CustomLabel")
                        Case Else
                            ls_EasyFieldDescribtion = Value
                    End Select
                ' All six flag columns use the "-1" means Yes rule, with every other value giving
                ' No.
                Case "TEFLAG1", "TEFLAG2", "TEFLAG3", "ELFLAG1", "ELFLAG2", "ELFLAG3"
                    Select Case Value
                        Case "-1"
                            ls_EasyFieldDescribtion = "Yes"
                        Case Else
                            ls_EasyFieldDescribtion = "No"
                    End Select
                Case "DATATBL"
                    ' Only "EL" and "TE" are recognised, each mapped to its session custom label.
                    ' Any other table code yields "".
                    Select Case Value
                        Case "EL"
                            ls_EasyFieldDescribtion = HttpContext.Current.Session("ELCustomLabel")
                        Case "TE"
                            ls_EasyFieldDescribtion = HttpContext.Current.Session("TECustomLabel")

                    End Select
                Case Else
                    ' Field names not listed above are shown as their raw value, so new fields
                    ' pass through without error.
                    ls_EasyFieldDescribtion = Value
            End Select
            Return ls_EasyFieldDescribtion
        Catch ex As Exception
            ' Returning Value here means failures look like unconverted data on the report rather
            ' than an error.
            Return Value
        End Try
    End Function

End Module
