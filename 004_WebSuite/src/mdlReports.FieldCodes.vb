' Turns the display label chosen for a named field into the code string stored for that field,
' using one function, gf_GetFieldValue. Most fields map through fixed tables of labels, and yes/no
' flags become "-1" or "0". Some cases read their labels from the current HTTP session, so the
' matching text can change per user. Two fields are looked up with a SQL query on the session's
' "CnGlobal" connection. Any field name without a mapping returns its value unchanged.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Math
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports System.Web
Imports System.Net.Mail
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext

Public Module mdlReports

    '=========================================================================================================================
    'LIST GENERAL FUNCTIONS
    '=========================================================================================================================
    Public Function gf_GetFieldValue(ByRef FieldName As String, ByRef Value As String) As Object
        ' The result starts empty. PRIORITY has no Case Else, so an unmatched priority label
        ' returns this empty string. Neither ByRef argument is ever assigned, so the caller's
        ' variables come back unchanged.
        Dim ls_ReturnValue As String = ""
        Try
            ' Only FieldName is trimmed and uppercased, so " tebill " with "Yes" reaches TEBILL
            ' and returns "-1". If FieldName is Nothing, Trim throws, and the handler below
            ' returns Value.
            Select Case FieldName.Trim.ToUpper
                Case "PAYMETHOD"
                    ' Cases are tested top to bottom and the first match wins. The check label
                    ' comes from the session key "CMainCheck", not fixed text, so if it were set
                    ' to "Cash" then "Cash" would return "1" rather than "2".
                    Select Case Value
                        Case Current.Session("CMainCheck") : ls_ReturnValue = "1"
                        Case "Cash" : ls_ReturnValue = "2"
                        Case "Credit" : ls_ReturnValue = "3"
                        Case "Writeoff" : ls_ReturnValue = "4"
                        Case "Other" : ls_ReturnValue = "5"
                        Case "Debit" : ls_ReturnValue = "6"
                        Case "Credit Card" : ls_ReturnValue = "7"
                        Case "EFT" : ls_ReturnValue = "8"
                        Case "Money Order" : ls_ReturnValue = "9"
                        ' The codes are strings and do not form a plain sequence. "Use Retainer"
                        ' gives "A" and "NSF" gives "11", and no label here produces "10".
                        Case "Use Retainer" : ls_ReturnValue = "A"
                        Case "NSF" : ls_ReturnValue = "11"
                        Case Else : ls_ReturnValue = "0"
                    End Select
                Case "TEBILL"
                    ' Yes/no fields store "-1" for true and "0" for false, matching CInt(True) in
                    ' VB. TEBILL is the only flag that accepts either "Billable" or "Yes".
                    If (Value = "Billable" Or Value = "Yes") Then
                        ls_ReturnValue = "-1"
                    Else
                        ls_ReturnValue = "0"
                    End If
                ' Case expressions such as "ActivityBillable".ToUpper are evaluated at run time.
                ' This gives "ACTIVITYBILLABLE", which is compared with the already uppercased
                ' FieldName.
                Case "ActivityBillable".ToUpper
                    If (Value = "Billable") Then
                        ls_ReturnValue = "-1"
                    Else
                        ls_ReturnValue = "0"
                    End If
                Case "ELBillable".ToUpper
                    If (Value = "Billable") Then
                        ls_ReturnValue = "-1"
                    Else
                        ls_ReturnValue = "0"
                    End If
                ' Billed status is stored as a letter, not a flag. "Billed" gives "P" and every
                ' other label gives "N", and TEBillStatus below uses the same rule.
                Case "ELBilled".ToUpper
                    If (Value = "Billed") Then
                        ls_ReturnValue = "P"
                    Else
                        ls_ReturnValue = "N"
                    End If
                Case "ELPosted".ToUpper
                    If (Value = "Yes") Then
                        ls_ReturnValue = "-1"
                    Else
                        ls_ReturnValue = "0"
                    End If
                Case "PayRetainer".ToUpper
                    If (Value = "Yes") Then
                        ls_ReturnValue = "-1"
                    Else
                        ls_ReturnValue = "0"
                    End If
                Case "TEBillStatus".ToUpper
                    If (Value = "Billed") Then
                        ls_ReturnValue = "P"
                    Else
                        ls_ReturnValue = "N"
                    End If
                Case "TEXtraWork".ToUpper
                    If Value = "Yes" Then
                        ls_ReturnValue = "-1"
                    Else
                        ls_ReturnValue = "0"
                    End If
                Case "TEPosted".ToUpper
                    If (Value = "Yes") Then
                        ls_ReturnValue = "-1"
                    Else
                        ls_ReturnValue = "0"
                    End If
                Case "TEOT".ToUpper
                    If (Value = "Yes") Then
                        ls_ReturnValue = "-1"
                    Else
                        ls_ReturnValue = "0"
                    End If
                Case "IsInActive".ToUpper
                    If (Value = "Yes") Then
                        ls_ReturnValue = "-1"
                    Else
                        ls_ReturnValue = "0"
                    End If
                ' An unknown approval label falls to "0", so it cannot be told apart from "No
                ' Status".
                Case "ApprovalStatus".ToUpper
                    Select Case Value
                        Case "No Status" : ls_ReturnValue = "0"
                        Case "Submitted" : ls_ReturnValue = "1"
                        Case "Approved" : ls_ReturnValue = "2"
                        Case "Forwarded" : ls_ReturnValue = "3"
                        Case "Rejected" : ls_ReturnValue = "4"
                        Case Else : ls_ReturnValue = "0"
                    End Select
                Case "TEMemoExists".ToUpper
                    If (Value = "Yes") Then
                        ls_ReturnValue = "-1"
                    Else
                        ls_ReturnValue = "0"
                    End If
                Case "IsSub".ToUpper
                    If (Value = "Yes") Then
                        ls_ReturnValue = "-1"
                    Else
                        ls_ReturnValue = "0"
                    End If
                Case "AccountTypeID".ToUpper
                    ' Doubling each apostrophe keeps a label that contains one inside the SQL
                    ' string literal. The scalar read through the session's "CnGlobal" connection
                    ' is stored in the String result. An exception here is rethrown to the caller,
                    ' not swallowed.
                    ls_ReturnValue = gf_ExecuteQueryScalar("SELECT AccountTypeID FROM AccountTypeList WHERE AccountTypeName='" & Replace(Value, "'", "''") & "';", Current.Session("CnGlobal"))
                Case "JType".ToUpper
                    ' Works like the AccountTypeID lookup: the journal type is found by its
                    ' Description text, and a failure is rethrown by the handler.
                    ls_ReturnValue = gf_ExecuteQueryScalar("SELECT JType FROM ProjectJournaltype WHERE Description='" & Replace(Value, "'", "''") & "';", Current.Session("CnGlobal"))
                Case "isLateFeeInvoice".ToUpper
                    If (Value = "Yes") Then
                        ls_ReturnValue = "-1"
                    Else
                        ls_ReturnValue = "0"
                    End If
                ' An unknown entry-type label gives "0", the same code as "Employees".
                Case "ENTRYTYPE"
                    Select Case Value
                        Case "Employees" : ls_ReturnValue = "0"
                        Case "Vendors" : ls_ReturnValue = "1"
                        Case "Clients" : ls_ReturnValue = "2"
                        Case "Projects" : ls_ReturnValue = "3"
                        Case "Activities" : ls_ReturnValue = "4"
                        Case "ExpenseCodes" : ls_ReturnValue = "5"
                        Case "Accounts" : ls_ReturnValue = "6"
                        Case "ExpenseLog" : ls_ReturnValue = "7"
                        Case "TimeEntries" : ls_ReturnValue = "8"
                        Case "Invoices" : ls_ReturnValue = "9"
                        Case "Payments" : ls_ReturnValue = "10"
                        Case "VendorBill" : ls_ReturnValue = "11"
                        Case "Estimates" : ls_ReturnValue = "12"
                        Case "All" : ls_ReturnValue = "13"
                        Case "CreditMemo" : ls_ReturnValue = "14"
                        Case "Purchase Order" : ls_ReturnValue = "15"
                        Case "PTO" : ls_ReturnValue = "16"
                        Case "General" : ls_ReturnValue = "17"
                        Case Else : ls_ReturnValue = "0"
                    End Select
                ' Without a Case Else, any label other than High, Medium or Low leaves the result
                ' empty.
                Case "PRIORITY"
                    Select Case Value
                        Case "High" : ls_ReturnValue = "0"
                        Case "Medium" : ls_ReturnValue = "1"
                        Case "Low" : ls_ReturnValue = "2"
                    End Select
                Case "WORKFLOWACTION"
                    Select Case Value
                        Case "UnSubmit" : ls_ReturnValue = "0"
                        Case "Submit" : ls_ReturnValue = "1"
                        Case "Approve" : ls_ReturnValue = "2"
                        Case "Forward" : ls_ReturnValue = "3"
                        Case "Reject" : ls_ReturnValue = "4"
                        Case "UnApprove" : ls_ReturnValue = "5"
                        Case Else : ls_ReturnValue = "0"
                    End Select
                ' The session check label and any unmatched label both give "0". Labels are
                ' compared exactly as written, so "Deposit ", "BillCredit " and "CREDMEMO " match
                ' only when the value carries the same trailing space.
                Case "TRANSACTIONTYPE"
                    Select Case Value
                        Case Current.Session("CMainCheck") : ls_ReturnValue = "0"
                        Case "EFT" : ls_ReturnValue = "1"
                        Case "Transfer" : ls_ReturnValue = "2"
                        Case "Deposit " : ls_ReturnValue = "3"
                        Case "BillPay" : ls_ReturnValue = "4"
                        Case "GENJRNL" : ls_ReturnValue = "5"
                        Case "Bill" : ls_ReturnValue = "6"
                        Case "BillCredit " : ls_ReturnValue = "7"
                        Case "CREDMEMO " : ls_ReturnValue = "8"
                        Case "CCCHARGE" : ls_ReturnValue = "9"
                        Case "CCCREDIT" : ls_ReturnValue = "10"
                        Case "Discount" : ls_ReturnValue = "11"
                        Case "Invoice" : ls_ReturnValue = "12"
                        Case "ITEMRCPT" : ls_ReturnValue = "13"
                        Case "LIABCHK" : ls_ReturnValue = "14"
                        Case "PAYCHK" : ls_ReturnValue = "15"
                        Case "Payment" : ls_ReturnValue = "16"
                        Case "STMTCHG" : ls_ReturnValue = "17"
                        Case "RCPT" : ls_ReturnValue = "18"
                        Case "TAXPMT" : ls_ReturnValue = "19"
                        Case "MNLINV" : ls_ReturnValue = "20"
                        Case "OTHER" : ls_ReturnValue = "21"
                        Case Else : ls_ReturnValue = "0"
                    End Select
                Case "PRINTSTATUS"
                    Select Case Value
                        ' This flag compares against uppercase "YES", unlike the other flags,
                        ' which compare against "Yes".
                        Case "YES" : ls_ReturnValue = "-1"
                        Case Else : ls_ReturnValue = "0"
                    End Select
                ' Payee and depositor types share one mapping. Its labels come from the session's
                ' custom vendor, employee and client labels. The vendor label and any unmatched
                ' value both give "0".
                Case "PAYEETYPE", "DEPOSITORTYPE"
                    Select Case Value
                        Case Current.Session("VNDRCustonLabel") : ls_ReturnValue = "0"
                        Case Current.Session("gs_Employee_CusLabels_0") : ls_ReturnValue = "1"
                        Case Current.Session("Client_CustomLabel") : ls_ReturnValue = "2"
                        Case Else : ls_ReturnValue = "0"
                    End Select

                ' All six time-entry and expense-log flag fields share one yes/no mapping.
                Case "TEFLAG1", "TEFLAG2", "TEFLAG3", "ELFLAG1", "ELFLAG2", "ELFLAG3"
                    Select Case Value
                        Case "Yes" : ls_ReturnValue = "-1"
                        Case Else : ls_ReturnValue = "0"
                    End Select

                ' Any field name not listed passes its value through unchanged, so callers can
                ' send every field through this function.
                Case Else
                    ls_ReturnValue = Value
            End Select
            Return ls_ReturnValue
        Catch ex As Exception
            ' A failed ID lookup is passed on to the caller. On any other error, the caller gets
            ' the label itself back instead of a code.
            If FieldName IsNot Nothing AndAlso (FieldName.Trim.ToUpper = "ACCOUNTTYPEID" OrElse FieldName.Trim.ToUpper = "JTYPE") Then
                Throw
            End If
            Return Value
        End Try
    End Function

End Module
