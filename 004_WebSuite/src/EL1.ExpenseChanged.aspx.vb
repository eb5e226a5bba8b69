' Fills the expense line's six custom fields and its classification whenever the expense code box
' changes. The code's Other1 to Other6 values are read from the Expense table through the
' connection held in Session("cnGlobal"). A per-field type kept in session decides whether each
' TxtCstm box keeps what the user typed, takes the stored value or is cleared. After that, the
' handler stores a focus target in session and fills txtClassification if it is still blank.
Imports System
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Web

Partial Public Class EL1
    Inherits BasePage
    Implements System.Web.UI.ICallbackEventHandler

    ''' <summary>
    ''' Runs on postback after txtExpense changes. It reads one Expense row and then applies the
    ''' same type-driven rule to the fields in order, from 1 to 6.
    ''' </summary>
    Protected Sub txtExpense_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExpense.TextChanged
        'here code when user select button type "Expense"
        Dim _dr As IDataReader = Nothing
        Dim _sSql As String = String.Empty

        Try


            ' Replace doubles each single quote so the code stays inside the SQL literal. For
            ' example, O'B becomes 'O''B'.
            _sSql = "SELECT Expense.Other1,Expense.Other2,Expense.Other3, Expense.Other4,Expense.Other5,Expense.Other6 " & _
                     "FROM Expense WHERE ExpID = '" & Replace(txtExpense.Text, "'", "''") & "';"

            ' If no row matches, every custom box is left as it was, but the focus and
            ' classification steps below still run.
            _dr = gf_ExecuteReader(_sSql, CType(Session("cnGlobal"), OleDbConnection))
            ' Only the first returned row is used.
            If _dr.Read Then

                ' The type arrives as a late-bound Object. A missing session entry compares equal
                ' to "" and so falls into the text branch. A value matching none of the four
                ' branches leaves TxtCstm1 untouched.
                Dim otherTypeExpens1 As Object = Session("Other1TypeExpens")

                ' For text fields, a non-empty user entry is kept. Otherwise the stored value is
                ' used. The & "" turns a DBNull column into an empty string.
                If otherTypeExpens1 = "String" Or otherTypeExpens1 = "Text" Or otherTypeExpens1 = "" Then
                    TxtCstm1.Text = IIf(TxtCstm1.Text <> "", TxtCstm1.Text, _dr("Other1") & "")
                ElseIf otherTypeExpens1 = "Numeric" Then
                    ' The empty Then branch is deliberate: a non-empty entry that already parses
                    ' as a number is left alone.
                    If TxtCstm1.Text <> "" AndAlso IsNumeric(TxtCstm1.Text) Then
                    Else
                        ' Before copying, the configured type is read again from CustomLabel for
                        ' 'Expense Code'/'Other1'. The stored value is copied only if that row
                        ' still says Numeric; otherwise the box is cleared. IIf evaluates both
                        ' arguments, so _dr("Other1") is read in either case. For example, a typed
                        ' "abc" becomes the stored "12.5" when the label is Numeric.
                        TxtCstm1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other1'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Numeric", _dr("Other1") & "", "")
                    End If
                ElseIf otherTypeExpens1 = "Date" Then
                    ' Same as the numeric case, but a non-empty entry is kept only when IsDate
                    ' accepts it.
                    If TxtCstm1.Text <> "" AndAlso IsDate(TxtCstm1.Text) Then
                    Else
                        TxtCstm1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other1'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Date", _dr("Other1") & "", "")
                    End If
                ElseIf otherTypeExpens1 = "Currency" Then
                    ' Unlike the Numeric and Date branches, Currency never keeps the user's entry.
                    ' The box is always overwritten with the stored value or cleared, depending on
                    ' the CustomLabel check.
                    TxtCstm1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other1'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Currency", _dr("Other1") & "", "")
                End If

                ' Fields 2 to 6 repeat the Other1 rules with their own session key, column and
                ' CustomLabel row. A change to one block usually has to be copied to the others.
                Dim otherTypeExpens2 As Object = Session("Other2TypeExpens")

                If otherTypeExpens2 = "String" Or otherTypeExpens2 = "Text" Or otherTypeExpens2 = "" Then
                    TxtCstm2.Text = IIf(TxtCstm2.Text <> "", TxtCstm2.Text, _dr("Other2") & "")
                ElseIf otherTypeExpens2 = "Numeric" Then
                    If TxtCstm2.Text <> "" AndAlso IsNumeric(TxtCstm2.Text) Then
                    Else
                        TxtCstm2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other2'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Numeric", _dr("Other2") & "", "")
                    End If
                ElseIf otherTypeExpens2 = "Date" Then
                    If TxtCstm2.Text <> "" AndAlso IsDate(TxtCstm2.Text) Then
                    Else
                        TxtCstm2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other2'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Date", _dr("Other2") & "", "")
                    End If
                ElseIf otherTypeExpens2 = "Currency" Then
                    ' A typed amount in field 2 is replaced here even when it is valid.
                    TxtCstm2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other2'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Currency", _dr("Other2") & "", "")
                End If

                ' Third field; same branch order as above.
                Dim otherTypeExpens3 As Object = Session("Other3TypeExpens")

                If otherTypeExpens3 = "String" Or otherTypeExpens3 = "Text" Or otherTypeExpens3 = "" Then
                    TxtCstm3.Text = IIf(TxtCstm3.Text <> "", TxtCstm3.Text, _dr("Other3") & "")
                ElseIf otherTypeExpens3 = "Numeric" Then
                    If TxtCstm3.Text <> "" AndAlso IsNumeric(TxtCstm3.Text) Then
                    Else
                        TxtCstm3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other3'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Numeric", _dr("Other3") & "", "")
                    End If
                ElseIf otherTypeExpens3 = "Date" Then
                    If TxtCstm3.Text <> "" AndAlso IsDate(TxtCstm3.Text) Then
                    Else
                        TxtCstm3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other3'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Date", _dr("Other3") & "", "")
                    End If
                ElseIf otherTypeExpens3 = "Currency" Then
                    TxtCstm3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other3'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Currency", _dr("Other3") & "", "")
                End If

                ' Fourth field; same branch order as above.
                Dim otherTypeExpens4 As Object = Session("Other4TypeExpens")

                If otherTypeExpens4 = "String" Or otherTypeExpens4 = "Text" Or otherTypeExpens4 = "" Then
                    TxtCstm4.Text = IIf(TxtCstm4.Text <> "", TxtCstm4.Text, _dr("Other4") & "")
                ElseIf otherTypeExpens4 = "Numeric" Then
                    If TxtCstm4.Text <> "" AndAlso IsNumeric(TxtCstm4.Text) Then
                    Else
                        TxtCstm4.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other4'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Numeric", _dr("Other4") & "", "")
                    End If
                ElseIf otherTypeExpens4 = "Date" Then
                    If TxtCstm4.Text <> "" AndAlso IsDate(TxtCstm4.Text) Then
                    Else
                        TxtCstm4.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other4'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Date", _dr("Other4") & "", "")
                    End If
                ElseIf otherTypeExpens4 = "Currency" Then
                    TxtCstm4.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other4'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Currency", _dr("Other4") & "", "")
                End If

                ' Fifth field; same branch order as above.
                Dim otherTypeExpens5 As Object = Session("Other5TypeExpens")
                If otherTypeExpens5 = "String" Or otherTypeExpens5 = "Text" Or otherTypeExpens5 = "" Then
                    TxtCstm5.Text = IIf(TxtCstm5.Text <> "", TxtCstm5.Text, _dr("Other5") & "")
                ElseIf otherTypeExpens5 = "Numeric" Then
                    If TxtCstm5.Text <> "" AndAlso IsNumeric(TxtCstm5.Text) Then
                    Else
                        TxtCstm5.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other5'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Numeric", _dr("Other5") & "", "")
                    End If
                ElseIf otherTypeExpens5 = "Date" Then
                    If TxtCstm5.Text <> "" AndAlso IsDate(TxtCstm5.Text) Then
                    Else
                        TxtCstm5.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other5'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Date", _dr("Other5") & "", "")
                    End If
                ElseIf otherTypeExpens5 = "Currency" Then
                    TxtCstm5.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other5'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Currency", _dr("Other5") & "", "")
                End If

                ' Sixth and last custom field; same branch order as above.
                Dim otherTypeExpens6 As Object = Session("Other6TypeExpens")

                If otherTypeExpens6 = "String" Or otherTypeExpens6 = "Text" Or otherTypeExpens6 = "" Then
                    TxtCstm6.Text = IIf(TxtCstm6.Text <> "", TxtCstm6.Text, _dr("Other6") & "")
                ElseIf otherTypeExpens6 = "Numeric" Then
                    If TxtCstm6.Text <> "" AndAlso IsNumeric(TxtCstm6.Text) Then
                    Else
                        TxtCstm6.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other6'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Numeric", _dr("Other6") & "", "")
                    End If
                ElseIf otherTypeExpens6 = "Date" Then
                    If TxtCstm6.Text <> "" AndAlso IsDate(TxtCstm6.Text) Then
                    Else
                        TxtCstm6.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other6'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Date", _dr("Other6") & "", "")
                    End If
                ElseIf otherTypeExpens6 = "Currency" Then
                    TxtCstm6.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other6'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Currency", _dr("Other6") & "", "")
                End If
            End If

            ' Releases the reader as soon as all six boxes are filled. The call in Finally covers
            ' the case where an exception skips this line.
            gp_CloseReader(_dr)
            'SET FOCUS WHERE THE FOCUS IS SET BY GLOBAL PROCEDURE
            Session("gs_ELFocusID") = "txtELUnits"  'SET THEFOCUS HERE....
            ' Classification is derived only when the box is blank, so a value already present is
            ' never replaced.
            If txtClassification.Text.Trim = "" Then
                ' A non-empty result here is used as is and skips the project-based lookup.
                Dim _sCustomClass As String = ff_CheckEFSClassification()
                If _sCustomClass = "" Then
                    ' In this branch _sCustomClass is empty, so gf_GetClassification always
                    ' receives "" first. cmbViewBy only changes the order of the two project
                    ' boxes. Index 1 passes (txtEmpProj, txtEmpProj2); any other index passes
                    ' (txtEmpProj2, txtEmpProj).
                    If cmbViewBy.SelectedIndex = 1 Then
                        txtClassification.Text = mdlTimeExpense.gf_GetClassification(_sCustomClass.Trim, txtEmpProj.Text.Trim, txtEmpProj2.Text.Trim)
                    Else
                        txtClassification.Text = mdlTimeExpense.gf_GetClassification(_sCustomClass.Trim, txtEmpProj2.Text.Trim, txtEmpProj.Text.Trim)

                    End If
                Else
                    ' The custom classification from ff_CheckEFSClassification wins.
                    txtClassification.Text = _sCustomClass
                End If
            End If
        Catch ex As Exception
            ' Any failure is shown as an alert titled with the page title. Boxes filled before the
            ' failure keep their new values, and the focus key may already be set.
            Alert.Show(ex.Message, "", False, "", Me.Page.Title)
        Finally
            ' Runs on both the success and failure paths, so the reader is closed even when an
            ' exception skips the earlier call.
            gp_CloseReader(_dr)
            _sSql = Nothing
        End Try
    End Sub

End Class
