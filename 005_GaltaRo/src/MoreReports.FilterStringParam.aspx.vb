' Builds one Crystal Reports record-selection clause for a single discrete string filter slot on
' the MoreReports page. The slot's field combo, AND/OR option and NOT checkbox are read, and
' gf_GetReportFieldName maps the chosen display name to a report field and type. The clause tests
' that field against the matching {?PARAMn} report parameter, and ff_CheckFilterCrystalNET then
' decides whether the clause is kept. An empty slot instead has its data table removed through
' fp_RemoveDataTbl. The returned text starts with a connector only when the caller marks an
' earlier filter as filled.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' FilterNum selects a slot from 3 to 6. A firstfilled value of -1 (VB True) means a connector
    ''' is prefixed. ReportFile is only passed on to ff_CheckFilterCrystalNET, and none of the ByRef
    ''' arguments is changed here.
    ''' </summary>
    Private Function ff_CheckFilterStringParam(ByRef FilterNum As Short,
ByRef firstfilled As Short, ByRef ReportFile As String) As String
        ' Any exception is passed on to the caller by the Catch. The result is assigned only on
        ' the last line of the Try.
        Try
            Dim csFilterString As String = ""
            Dim csTables As String = ""
            Dim csJoins As String = ""
            Dim csFields As String = ""
            Dim csDateField As String = ""
            Dim csWhere As String = ""
            Dim csOrder As String = ""
            Dim csPAndL As String = ""
            Dim Condition As String = ""
            Dim DateCondition As String = ""
            Dim Complement As String = ""
            Dim cmpFld As String = ""
            Dim op As String = ""
            Dim p_ops As Short
            Dim x As String = ""
            Dim bVerta As Boolean = False
            Dim BooleanFlag As Short = 0
            Dim IntegerFlag As Short = 0
            Dim HasAnyRecord As Short
            Dim JoinFlag As Boolean = False
            Dim wType As String = ""
            Dim aReportTagName As String = ""
            Dim sParam As String = ""
            Dim qq As String = ""
            Dim I As Integer
            Dim aFieldsArray() As String
            Dim aFieldsArray2 As String()
            Dim aSearchField As String = ""

            ' Every early exit returns "", whether from Case Else or an unfilled slot.
            ff_CheckFilterStringParam = ""

            Dim aListSort() As String = New String() {
                "Payment Method",
                "Activity Billable",
                "Exp Log Billable",
                "Exp Log Billed",
                "Time Entry Bill Status",
                "Time Entry Extra Work",
                "Time Entry Bill",
                "Time Entry OT",
                "Time Entry Posted",
                "Time Expense Overtime",
                "Time Expense Billable",
                "Time Expense is Vendor",
                "Time Expense Extra",
                "Time Expense Flag 1",
                "Time Expense Flag 2",
                "Time Expense Flag 3",
                "Time Expense Memo Exists",
                "Time Expense Reimbursable",
                "Expense Paid to Employee",
                "Expense is Product",
                "Time Expense Approved",
                "Time Expense Billable",
                "Time Expense Bill Status",
                "Time Expense Approved",
                "Time Expense Overtime",
                "Time Expense is Vendor",
                "Time Expense Extra",
                "Time Expense Flag 1",
                "Time Expense Flag 2",
                "Time Expense Flag 3",
                "Time Expense Approval Status",
                "Time Expense Memo Exists",
                "Time Expense Reimbursable",
                "Expense Paid to Employee",
                "Expense is Product",
                "Activity Is Inactive",
                "Expense Billable",
                "Expense Is Inactive",
                "Time Expense Item",
"Exp Log Posted"
            }

            Array.Sort(aListSort)

            ' Slots 3 to 6 use controls numbered 3 to 6, but their discrete text boxes and data
            ' table keys are numbered 1 to 4. For example, FilterNum 5 reads txtDiscrete3 and
            ' calls fp_RemoveDataTbl("3").
            Select Case FilterNum
                Case Is = 3
                    sParam = Trim(cmbField3.SelectedItem.Text) & ""
                    ' CShort of a checked option gives -1 and of an unchecked one gives 0, which
                    ' are the two values the connector Select below tests.
                    p_ops = CShort(Opt3a.Checked)
                    bVerta = chkNOT3.Checked
                    ' A slot counts as empty when no field is chosen or its discrete box still
                    ' shows the "Select Items" placeholder. VB's And evaluates both sides, so the
                    ' text box is read either way. The slot's data table is removed before
                    ' returning.
                    If Not (sParam <> "" And txtDiscrete1.Text.Trim <> "Select Items") Then
                        fp_RemoveDataTbl("1")
                        Return ""
                    End If
                Case Is = 4
                    sParam = Trim(cmbField4.SelectedItem.Text) & ""
                    p_ops = CShort(Opt4a.Checked)
                    bVerta = chkNOT4.Checked
                    If Not (sParam <> "" And txtDiscrete2.Text.Trim <> "Select Items") Then
                        fp_RemoveDataTbl("2")
                        Return ""
                    End If
                Case Is = 5
                    sParam = Trim(cmbField5.SelectedItem.Text) & ""
                    p_ops = CShort(Opt5a.Checked)
                    bVerta = chkNOT5.Checked
                    If Not (sParam <> "" And txtDiscrete3.Text.Trim <> "Select Items") Then
                        fp_RemoveDataTbl("3")
                        Return ""
                    End If
                Case Is = 6
                    sParam = Trim(cmbField6.SelectedItem.Text) & ""
                    p_ops = CShort(Opt6a.Checked)
                    bVerta = chkNOT6.Checked
                    If Not (sParam <> "" And txtDiscrete4.Text.Trim <> "Select Items") Then
                        fp_RemoveDataTbl("4")
                        Return ""
                    End If
                Case Else
                    Exit Function
            End Select

            wType = ""
            ' wType is filled alongside the field name, and only its "Boolean" and "Integer"
            ' values are checked below.
            aSearchField = gf_GetReportFieldName(sParam, wType)

            ' For FilterNum 4 the tag is "{?PARAM4}", a Crystal parameter reference.
            aReportTagName = "{?PARAM" & FilterNum.ToString & "}"


            If wType = "Boolean" Then
                BooleanFlag = True
            End If

            If wType = "Integer" Then
                IntegerFlag = True
            End If


            ' Example: with field {T.F}, slot 4 and NOT ticked, the clause becomes "NOT ({T.F} IN
            ' {?PARAM4})".
            qq = "(" & aSearchField & " IN " & aReportTagName & ")"

            If bVerta Then
                qq = "NOT " & qq
            End If

            ' The result is converted to Short, and the test below compares it with True, which
            ' converts to -1. So only a result of -1, as a Boolean True gives, keeps the clause.
            HasAnyRecord = CShort(ff_CheckFilterCrystalNET(ReportFile, aSearchField, sParam))

            If HasAnyRecord = True Then
                ' The connector is added only when firstfilled is -1; otherwise the clause is
                ' returned bare. The qq check always passes here, since qq was built above.
                If (firstfilled = -1) And qq <> "" Then
                    ' With the option checked (-1) the example becomes " AND NOT ({T.F} IN
                    ' {?PARAM4})", and with it cleared (0) it starts with " OR ". Any other value
                    ' would add nothing.
                    Select Case p_ops
                        Case -1
                            qq = " AND " & qq
                        Case 0
                            qq = " OR " & qq
                    End Select
                End If
            Else
                ' no record found
                qq = ""
            End If

            ' An empty result here means the check found no matching record. The caller then gets
            ' the same text as for an empty slot, but the slot's data table is not removed.
            ff_CheckFilterStringParam = qq
        Catch
            Throw
        End Try

    End Function


End Class
