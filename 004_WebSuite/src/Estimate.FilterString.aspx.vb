' Turns a record selection formula made of {Table.Field} conditions into a display string with one
' "name: from to to" entry per condition group, joined by "^". fp_MakeFilterString first
' normalises keyword case and spacing. It then splits ANDs that join different fields, and every
' OR, into separate parenthesised groups, and turns the remaining inner parentheses into spaces so
' each group is flat text. Next it extracts each group, drops the kinds it does not display, reads
' a from and a to bound per group, and passes field and bounds through fp_MakeEasyFieldName and
' fp_MakeEasyFieldValue before joining. Any exception yields an empty string.
Imports BQTimeLock2015Netx64
Imports BQNGTimeLock2015Netx64
Imports System.Math
Imports BQBusinessLogic
Imports System.Web.Security
Imports System.Web.Services
Imports System.Web.UI.WebControls
Imports System.Net.Mail
Imports System.Web.UI
Imports System.Web
Imports System.Web.Script.Serialization
Imports MeldaZa

Partial Public Class Estimate
    Inherits BasePage

    ''' <summary>
    ''' Empty or Nothing input returns String.Empty. For "", no "(" is ever found, so G stays
    ''' Nothing and G.Length throws. For Nothing, the &lt;&gt; "" test is False and the first
    ''' Replace throws. The Catch handles both.
    ''' </summary>
    Public Function fp_MakeFilterString(ByVal Sel_Formula As String) As String
        Try
            Dim Letter As Integer = 0
            Dim Start As Integer = 0
            Dim F As String
            ' G, D, I, X1, X2 and X_Name are filled in parallel, one slot per kept condition
            ' group, and grown with ReDim Preserve.
            Dim I As String()
            Dim G As String()
            Dim D As String()
            Dim X_Name As String()
            Dim X1 As String()
            Dim X2 As String()
            Dim W As String
            Dim X As String
            Dim StartSel As Integer = 0
            Dim Date_From As Date
            Dim Date_To As Date

            ' Wrapping a formula that lacks a leading "(" gives its first condition a group
            ' opening, which the extraction step needs to find it.
            If Sel_Formula <> "" Then
                Sel_Formula = Sel_Formula.Trim
                If Not Sel_Formula.StartsWith("(") Then
                    Sel_Formula = "(" & Sel_Formula & ")"
                End If
            End If

            Sel_Formula = Sel_Formula.Replace("'", "")   'Filters will not contain ' characters.
            ' Lower-case and capitalised spellings of the keywords are mapped to upper case,
            ' because every later search matches " AND ", " OR ", " IN ", " DATE " and " TO "
            ' exactly.
            Sel_Formula = Sel_Formula.Replace(" and ", " AND ")
            Sel_Formula = Sel_Formula.Replace(" And ", " AND ")
            Sel_Formula = Sel_Formula.Replace(")and ", ") AND ")
            Sel_Formula = Sel_Formula.Replace(")And ", ") AND ")
            Sel_Formula = Sel_Formula.Replace(" or ", " OR ")
            Sel_Formula = Sel_Formula.Replace(" Or ", " OR ")
            Sel_Formula = Sel_Formula.Replace(")or ", ") OR ")
            Sel_Formula = Sel_Formula.Replace(")Or ", ") OR ")
            Sel_Formula = Sel_Formula.Replace(" in ", " IN ")
            Sel_Formula = Sel_Formula.Replace(" In ", " IN ")
            Sel_Formula = Sel_Formula.Replace(")in ", " IN ")
            Sel_Formula = Sel_Formula.Replace(")In ", " IN ")
            Sel_Formula = Sel_Formula.Replace("}in ", "} IN ")
            Sel_Formula = Sel_Formula.Replace(" date ", " DATE ")
            Sel_Formula = Sel_Formula.Replace(" Date ", " DATE ")
            ' Putting a space before DATE lets the parenthesis pass below turn "DATE(value)" into
            ' " DATE value", which the date parsing expects.
            Sel_Formula = Sel_Formula.Replace("Date(", " DATE(")
            Sel_Formula = Sel_Formula.Replace(" to ", " TO ")
            Sel_Formula = Sel_Formula.Replace(" To ", " TO ")
            Sel_Formula = Sel_Formula.Replace(")to ", ") AND ")
            Sel_Formula = Sel_Formula.Replace(")To ", ") AND ")
            Sel_Formula = Sel_Formula.Replace("   AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND ", " AND ")
            Sel_Formula = Sel_Formula.Replace(" AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace(")AND ", ") AND ")


            'As requested, a Filter that has separate filters for the same field will take the mathmatical separate (means they are additive).
            'Will make everything go into independant format and when user clicks to save a filter this function will need to run to make sure it is in independant mode.

            If Sel_Formula.Contains(" AND ") Then
                ' Example: "({Job.Qty} >= 5 AND {Job.Qty} <= 9 AND {Job.Type} = A)". The first AND
                ' joins two Qty conditions and stays as it is. The second joins Qty and Type, so
                ' it becomes " ) AND (", leaving two groups: the Qty range and the Type test.
                For Start = 0 To Sel_Formula.Length - 1
                    ' The bound keeps the seven-character Substring inside the string. An AND that
                    ' is already ") AND (" is treated as a boundary and left alone.
                    If Start + 7 <= Sel_Formula.Length - 1 Then
                        If Sel_Formula.Substring(Start + 1, 5) = " AND " Then
                            If Sel_Formula.Substring(Start, 7) <> ") AND (" Then
                                StartSel = Start
                                Do
                                    ' Walks back from the AND to the nearest "{" and takes the
                                    ' whole "{Table.Field}" token. If no "{" comes before the AND,
                                    ' StartSel goes negative, Substring throws, and the result is
                                    ' empty.
                                    If Sel_Formula.Substring(StartSel, 1) = "{" Then
                                        W = Sel_Formula.Substring(StartSel, Sel_Formula.IndexOf("}", StartSel) - Sel_Formula.IndexOf("{", StartSel) + 1)
                                        Exit Do
                                    End If
                                    StartSel = StartSel - 1
                                Loop
                                StartSel = Start
                                Do
                                    ' Walks forward from the AND to the next "{" to get the field
                                    ' on its right-hand side.
                                    If Sel_Formula.Substring(StartSel, 1) = "{" Then
                                        X = Sel_Formula.Substring(StartSel, Sel_Formula.IndexOf("}", StartSel) - Sel_Formula.IndexOf("{", StartSel) + 1)
                                        Exit Do
                                    End If
                                    StartSel = StartSel + 1
                                Loop
                                ' Only an AND between different fields is split. Two bounds on the
                                ' same field stay in one group, so they can later be read as a
                                ' from/to pair.
                                If W <> X Then
                                    Sel_Formula = Sel_Formula.Remove(Start + 1, 5)
                                    Sel_Formula = Sel_Formula.Insert(Start + 1, " ) AND (")
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            W = ""
            X = ""
            Start = 0
            StartSel = 0

            ' Unlike AND, every OR becomes a group boundary, whatever fields it joins.
            If Sel_Formula.Contains(" OR ") Then
                For Start = 0 To Sel_Formula.Length - 1
                    If Start + 6 <= Sel_Formula.Length - 1 Then
                        If Sel_Formula.Substring(Start + 1, 4) = " OR " Then
                            If Sel_Formula.Substring(Start, 6) <> ") OR (" Then
                                Sel_Formula = Sel_Formula.Remove(Start + 1, 4)
                                Sel_Formula = Sel_Formula.Insert(Start + 1, " ) OR (")
                            End If
                        End If
                    End If

                Next

            End If

            For Start = 0 To Sel_Formula.Length - 1
                ' Each "(" after position 0 that is not preceded by a space is replaced with a
                ' space. This strips call-style parentheses such as "DATE(" while the group
                ' openings, which follow a space, survive.
                If Sel_Formula.Substring(Start, 1) = "(" And Start <> 0 Then
                    If Sel_Formula.Substring(Start - 1, 1) <> " " Then
                        Sel_Formula = Sel_Formula.Remove(Start, 1)
                        Sel_Formula = Sel_Formula.Insert(Start, " ")
                    End If
                End If

                ' A ")" is replaced with a space unless it is followed by " AND " or " OR ". It is
                ' also replaced when that keyword is followed directly by "{", so the only
                ' parentheses that stay are group boundaries. Brackets in the last six characters
                ' are not touched, which keeps the final ")".
                If Sel_Formula.Substring(Start, 1) = ")" And Start <> Sel_Formula.Length - 1 Then
                    If Start + 6 <= Sel_Formula.Length - 1 Then
                        If Sel_Formula.Substring(Start + 1, 5) <> " AND " And Sel_Formula.Substring(Start + 1, 4) <> " OR " Then
                            Sel_Formula = Sel_Formula.Remove(Start, 1)
                            Sel_Formula = Sel_Formula.Insert(Start, " ")
                        ElseIf Sel_Formula.Substring(Start + 1, 6) = " AND {" Or Sel_Formula.Substring(Start + 1, 5) = " OR {" Then
                            Sel_Formula = Sel_Formula.Remove(Start, 1)
                            Sel_Formula = Sel_Formula.Insert(Start, " ")
                        End If
                    End If
                End If
            Next

            ' The insertions and replacements above leave doubled spaces. Each Replace makes one
            ' pass, so only the listed runs are collapsed.
            Sel_Formula = Sel_Formula.Replace("   AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND ", " AND ")
            Sel_Formula = Sel_Formula.Replace(" AND  ", " AND ")

            Sel_Formula = Sel_Formula.Replace("   OR  ", " OR ")
            Sel_Formula = Sel_Formula.Replace("  OR  ", " OR ")
            Sel_Formula = Sel_Formula.Replace("  OR ", " OR ")
            Sel_Formula = Sel_Formula.Replace(" OR  ", " OR ")

            Sel_Formula = Sel_Formula.Replace("   IN  ", " IN ")
            Sel_Formula = Sel_Formula.Replace("  IN  ", " IN ")
            Sel_Formula = Sel_Formula.Replace("  IN ", " IN ")
            Sel_Formula = Sel_Formula.Replace(" IN  ", " IN ")
            Sel_Formula = Sel_Formula.Replace("}IN ", "} IN ")

            Sel_Formula = Sel_Formula.Replace("   DATE ", " DATE ")
            Sel_Formula = Sel_Formula.Replace("  DATE  ", " DATE ")
            Sel_Formula = Sel_Formula.Replace("  DATE ", " DATE ")
            Sel_Formula = Sel_Formula.Replace(" DATE  ", " DATE ")

            Sel_Formula = Sel_Formula.Replace("   TO ", " TO ")
            Sel_Formula = Sel_Formula.Replace("  TO  ", " TO ")
            Sel_Formula = Sel_Formula.Replace("  TO ", " TO ")
            Sel_Formula = Sel_Formula.Replace(" TO  ", " TO ")

            Sel_Formula = Sel_Formula.Replace("   >= ", " >= ")
            Sel_Formula = Sel_Formula.Replace("  >=  ", " >= ")
            Sel_Formula = Sel_Formula.Replace("  >= ", " >= ")
            Sel_Formula = Sel_Formula.Replace(" >=  ", " >= ")

            Sel_Formula = Sel_Formula.Replace("   >= ", " >= ")
            Sel_Formula = Sel_Formula.Replace("  >=  ", " >= ")
            Sel_Formula = Sel_Formula.Replace("  >= ", " >= ")
            Sel_Formula = Sel_Formula.Replace(" >=  ", " >= ")

            Sel_Formula = Sel_Formula.Replace("   <= ", " <= ")
            Sel_Formula = Sel_Formula.Replace("  <=  ", " <= ")
            Sel_Formula = Sel_Formula.Replace("  <= ", " <= ")
            Sel_Formula = Sel_Formula.Replace(" <=  ", " <= ")

            Start = 0
            ' Forces exactly one space on each side of ">=" and "<=". The value extraction below
            ' relies on this, skipping three characters past each operator. After a space is
            ' inserted before an operator, Start moves up by one so it points at the operator
            ' again.
            Do Until Start >= Sel_Formula.Length - 1
                If Sel_Formula.Substring(Start, 2) = ">=" Or Sel_Formula.Substring(Start, 2) = "<=" Then
                    If Sel_Formula.Substring(Start - 1, 1) <> " " Then
                        Sel_Formula = Sel_Formula.Insert(Start, " ")
                        Start = Start + 1
                    End If
                    If Sel_Formula.Substring(Start + 2, 1) <> " " Then
                        Sel_Formula = Sel_Formula.Insert(Start + 2, " ")
                    End If
                End If
                Start = Start + 1
            Loop


            'Will start to put  { Tabletype.fieldname>= value  TO TABLETYPE.fieldname <=value AND ETC.....

            Start = 0
            Dim V As Integer = 0
            For Letter = 0 To Sel_Formula.Length - 1
                ' Each "(" begins a group whose text runs up to the next ")". Because inner
                ' parentheses are gone by now, that text is the whole condition.
                If Sel_Formula.Substring(Letter, 1) = "(" Then ' Extract out all the filters and Put each one in a String() .
                    ReDim Preserve G(Start)
                    G(Start) = Sel_Formula.Substring(Letter + 1, Sel_Formula.IndexOf(")", Letter) - 1 - Letter)
                    ' Groups that use formula fields ({@), "<>", ISNULL or LIKE, or that touch the
                    ' three listed ID fields, are not displayed. The slot just added is cut back,
                    ' or G is reset to Nothing when it was the only one. If no group survives,
                    ' G.Length at the next loop throws and the result is empty.
                    If G(Start).Contains("{@") Or G(Start).Contains("<>") Or G(Start).ToUpper.Contains("ISNULL") Or G(Start).ToUpper.Contains(" LIKE ") Or G(Start).ToUpper.Contains("PAYMENT.PAYID") Or G(Start).ToUpper.Contains("TRANSACTIONTABLE.TRANSACTIONID") Or G(Start).ToUpper.Contains("VENDORBILL.VENDORBILLID") Then
                        If Start <> 0 Then
                            ReDim Preserve G(Start - 1)
                        Else
                            G = Nothing
                        End If
                    Else
                        Start = Start + 1
                    End If
                End If
            Next

            StartSel = 0
            V = 0
            ' V and Start go up together once per pass, so V always equals Start. That is why
            ' I(Start) and D(Start) below read the values just written at index V.
            For Start = 0 To G.Length - 1
                ReDim Preserve X1(V)
                ReDim Preserve X2(V)
                ReDim Preserve I(V)
                ReDim Preserve D(V)
                ReDim Preserve X_Name(V)
                X1(V) = "   "
                X2(V) = "   "
                D(V) = G(Start).Substring(G(Start).IndexOf("{") + 1, G(Start).IndexOf(".") - G(Start).IndexOf("{") - 1)
                I(V) = G(Start).Substring(G(Start).IndexOf(".") + 1, G(Start).IndexOf("}") - G(Start).IndexOf(".") - 1)

                ' A ">=" group is a range. Example: in "{Job.Qty} >= 5 AND {Job.Qty} <= 9", ">="
                ' is at index 10 and " AND " at 14, so X1 is the one character at 13, "5". "<=" is
                ' at 29 in a string of 33 characters, so X2 is the one character at 32, "9".
                If G(Start).Contains(">=") Then
                    If G(Start).Contains(" DATE ") Then
                        ' The offsets 6 and 9 are the lengths of " DATE " and " <= DATE ". CDate
                        ' parses the text with the current culture, and text it cannot read
                        ' throws, which empties the whole result.
                        If (G(Start).IndexOf(" AND ") - G(Start).IndexOf(" DATE ") - 6) > 0 Then
                            Date_From = CDate(G(Start).Substring(G(Start).IndexOf(" DATE ") + 6, G(Start).IndexOf(" AND ") - G(Start).IndexOf(" DATE ") - 6))
                        End If
                        If G(Start).IndexOf(" <= DATE ") >= 0 AndAlso G(Start).Length - G(Start).IndexOf(" <= DATE ") - 9 <> 0 Then
                            Date_To = CDate(G(Start).Substring(G(Start).IndexOf(" <= DATE ") + 9, G(Start).Length - G(Start).IndexOf(" <= DATE ") - 9))
                        End If
                        X1(V) = CStr(Date_From)
                        X2(V) = CStr(Date_To)
                    Else
                        If G(Start).IndexOf(" AND ") - G(Start).IndexOf(">=") - 3 > 0 Then
                            X1(V) = G(Start).Substring(G(Start).IndexOf(">=") + 3, G(Start).IndexOf(" AND ") - G(Start).IndexOf(">=") - 3)
                        End If
                        If G(Start).IndexOf("<=") >= 0 AndAlso G(Start).Length - G(Start).IndexOf("<=") - 3 > 0 Then
                            X2(V) = G(Start).Substring(G(Start).IndexOf("<=") + 3, G(Start).Length - G(Start).IndexOf("<=") - 3)
                        End If
                    End If
                Else
                    ' An upper bound alone shows 1/1/1900 as the From for dates, or " --- "
                    ' otherwise. The bound is the text after "<" or "<=".
                    If G(Start).Contains("<") Then
                        If G(Start).Contains(" DATE ") Then
                            If G(Start).Length - G(Start).IndexOf(" DATE ") - 6 > 0 Then
                                Date_From = #1/1/1900#
                                Date_To = CDate(G(Start).Substring(G(Start).IndexOf(" DATE ") + 6, G(Start).Length - G(Start).IndexOf(" DATE ") - 6))
                            End If
                            X1(V) = CStr(Date_From)
                            X2(V) = CStr(Date_To)
                        Else
                            If G(Start).Length - G(Start).IndexOf("<") - 1 > 0 Then
                                X1(V) = " --- "
                                X2(V) = G(Start).Substring(G(Start).IndexOf("<") + 1).TrimStart("="c, " "c)
                            End If
                        End If
                    Else
                        ' An equality test shows the same value as both from and to: the text
                        ' after the first "=".
                        If G(Start).Contains("=") Then
                            G(V) = G(Start).Replace("= ", "=")
                            G(V) = G(Start).Replace(" =", "=")
                            If G(Start).Length - G(Start).IndexOf("=") - 1 > 0 Then
                                X1(V) = G(Start).Substring(G(Start).IndexOf("=") + 1, G(Start).Length - G(Start).IndexOf("=") - 1)
                                X2(V) = X1(V)
                            End If
                        Else
                            ' The form "field IN a TO b" gives a range. In "{Job.Qty} IN 5 TO 9",
                            ' X1 is the text between " IN " and " TO ", "5", and X2 is the text
                            ' after " TO ", "9". The 4 is the length of those keywords, and 9 is
                            ' the length of " TO DATE ".
                            If G(Start).Contains(" IN ") Then
                                If G(Start).Contains(" IN DATE ") Then
                                    If G(Start).IndexOf(" TO ") - G(Start).IndexOf(" DATE ") - 6 > 0 Then
                                        Date_From = CDate(G(Start).Substring(G(Start).IndexOf(" DATE ") + 6, G(Start).IndexOf(" TO ") - G(Start).IndexOf(" DATE ") - 6))
                                    End If
                                    If G(Start).Length - G(Start).IndexOf(" TO DATE ") - 9 > 0 Then
                                        Date_To = CDate(G(Start).Substring(G(Start).IndexOf(" TO DATE ") + 9, G(Start).Length - G(Start).IndexOf(" TO DATE ") - 9))
                                    End If
                                    X1(V) = CStr(Date_From)
                                    X2(V) = CStr(Date_To)
                                Else
                                    If G(Start).IndexOf(" TO ") - G(Start).IndexOf(" IN ") - 4 > 0 Then
                                        X1(V) = G(Start).Substring(G(Start).IndexOf(" IN ") + 4, G(Start).IndexOf(" TO ") - G(Start).IndexOf(" IN ") - 4)
                                    End If
                                    If G(Start).Length - G(Start).IndexOf(" TO ") - 4 > 0 Then
                                        X2(V) = G(Start).Substring(G(Start).IndexOf(" TO ") + 4, G(Start).Length - G(Start).IndexOf(" TO ") - 4)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' A group that matched none of the branches keeps the three-space placeholders for
                ' both bounds. Field name and bounds are passed to fp_MakeEasyFieldValue and
                ' fp_MakeEasyFieldName, and those results are what get displayed.
                X1(V) = fp_MakeEasyFieldValue(I(Start), X1(V))
                X2(V) = fp_MakeEasyFieldValue(I(Start), X2(V))
                I(V) = fp_MakeEasyFieldName(I(Start), D(Start))

                If I(V).Length > 14 Then
                    X_Name(V) = I(V) & ": " & vbTab & X1(V) & "  to  " & X2(V)
                Else
                    X_Name(V) = I(V) & ": " & vbTab & vbTab & X1(V) & "  to  " & X2(V)
                End If
                I(V) = I(V) & ": "
                ' The entry takes the form name, colon, three spaces, from, "  to ", to. For
                ' example, a name "Qty" with bounds 5 and 9 gives "Qty:    5  to  9", before any
                ' change made by the helper calls.
                X_Name(V) = I(V) & "   " & X1(V) & "  to  " & X2(V)
                V = V + 1
            Next

            StartSel = 0
            ' Entries are joined with "^" between them and no trailing separator, so two entries A
            ' and B give "A^B".
            For Start = 0 To X_Name.Length - 1
                If Start <> X_Name.Length - 1 Then
                    F = F & X_Name(Start) & "^"
                Else
                    F = F & X_Name(Start)
                End If
            Next
            Return F
        Catch ex As Exception
            ' Every failure along the way returns an empty string rather than a partial one: an
            ' unparseable date, a missing brace or dot, or no displayable group.
            Return String.Empty
        End Try
    End Function

End Class
