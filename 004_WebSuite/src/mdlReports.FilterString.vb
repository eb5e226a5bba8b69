' Builds payment-link templates in session state and turns a Crystal Reports record selection
' formula into readable filter text. The two payment subs read provider settings from the current
' session and store one URL under "gs_Payment_Link_URL", leaving bracketed placeholder tokens in
' it. gp_MakeFilterString normalizes keyword case and spacing and splits the formula into one
' parenthesized clause per field. It drops clause kinds it does not summarize and parses each
' remaining clause into a field, a lower bound and an upper bound. Names and values go through
' gp_MakeEasyFieldName and gp_MakeEasyFieldValue, and the resulting lines are joined with "^".
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports ConversionTo

Imports System.Data.Odbc
Imports Jayrock.Json

Partial Module mdlReports

    ''' <summary>
    ''' Concatenates gs_PayPalWebLink, the account email and the currency from the session.
    ''' [ITEM_NAME], [ITEM_NUMBER] and [AMOUNT] are stored literally. The web link is followed
    ''' directly by "&amp;business=", so it must already contain the start of a query string.
    ''' HttpContext.Current is Nothing outside a request, so this needs a live request with session.
    ''' </summary>
    Public Sub gp_CreatePayPal_PaymentLinkURL()

        System.Web.HttpContext.Current.Session("gs_Payment_Link_URL") = System.Web.HttpContext.Current.Session("gs_PayPalWebLink") & "&business=" & System.Web.HttpContext.Current.Session("gs_PayPalAccountEmail") & "&item_name=[ITEM_NAME]&item_number=[ITEM_NUMBER]&amount=[AMOUNT]&no_shipping=1&currency_code=" & System.Web.HttpContext.Current.Session("gs_PayPalCurrencyType")

    End Sub

    ''' <summary>
    ''' gs_CCWebLink is joined to "publisher-name=" with no separator, so any "?" or "&amp;" must
    ''' already be part of the stored link. [AMOUNT] appears twice (cost1 and card-amount) and
    ''' [TRANSACTIONID] fills acct_code4, so whatever fills the tokens has to replace every
    ''' occurrence.
    ''' </summary>
    Public Sub gp_CreatePlugNPay_PaymentLinkURL()

        System.Web.HttpContext.Current.Session("gs_Payment_Link_URL") = System.Web.HttpContext.Current.Session("gs_CCWebLink") & "publisher-name=" & System.Web.HttpContext.Current.Session("gs_CCAccountID") & "&publisher-email=" & System.Web.HttpContext.Current.Session("gs_CCAccountEmail") & "&item1=[ITEM_NUMBER]&cost1=[AMOUNT]" & "&description=[ITEM_NAME]&card-amount=[AMOUNT]&currency=" & System.Web.HttpContext.Current.Session("gs_CCCurrencyType") & "&acct_code4=[TRANSACTIONID]"

    End Sub

    ''' <summary>
    ''' Returns lines shaped like "Name: from  to  to", separated by "^", or an empty string.
    ''' pDSFilters is read only for clauses containing " {?PARAM". It then needs one table per such
    ''' clause, in the order the clauses appear.
    ''' </summary>
    Public Function gp_MakeFilterString(ByVal Sel_Formula As String, Optional ByVal pDSFilters As DataSet = Nothing) As String

        ' Declared outside the Try and starts at 0. It advances once per parameter clause, so the
        ' Nth parameter clause reads the Nth table of pDSFilters.
        Dim lvMulti_Param_Index As Integer

        Try
            Dim lvWholeFilterString As String
            Dim lvDateFrom, lvDateTo As DateTime
            Dim lvi, lvn As Integer
            Dim lvTempFilters() As String
            Dim lvSearchString1, lvSearchString2 As String
            Dim lvFieldOut(), lvTableName(), lvField_Array(), lvFieldFrom_String(), lvFieldTo_String() As String
            Dim lvStr As String

            lvWholeFilterString = ""
            lvTempFilters = Nothing
            lvFieldOut = Nothing
            lvTableName = Nothing
            lvField_Array = Nothing
            lvFieldFrom_String = Nothing
            lvFieldTo_String = Nothing
            lvi = 0
            lvn = 0

            Sel_Formula = Sel_Formula.Replace("NOT ({", "(NOT {")
            ' An empty formula skips wrapping and ends up producing "". Wrapping ensures the whole
            ' formula opens a clause, e.g. "{a.x} = 5" becomes "({a.x} = 5)".
            If Sel_Formula <> "" Then
                Sel_Formula = Sel_Formula.Trim
                If Sel_Formula.StartsWith("(") Then
                Else
                    Sel_Formula = "(" + Sel_Formula + ")"
                End If
            End If

            ' Removes quotes around literals so values show bare: {c.name} = 'Smith' becomes
            ' {c.name} = Smith.
            Sel_Formula = Sel_Formula.Replace("'", "")
            ' Later searches match exact uppercase keywords with surrounding spaces, so mixed-case
            ' forms are rewritten here, and forms glued to ")" gain a space.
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
            Sel_Formula = Sel_Formula.Replace("Date(", " DATE(")

            Sel_Formula = Sel_Formula.Replace(" to ", " TO ")
            Sel_Formula = Sel_Formula.Replace(" To ", " TO ")
            ' Unlike " to ", the glued form ")to " becomes an AND join rather than TO.
            Sel_Formula = Sel_Formula.Replace(")to ", ") AND ")
            Sel_Formula = Sel_Formula.Replace(")To ", ") AND ")

            Sel_Formula = Sel_Formula.Replace("   AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND ", " AND ")
            Sel_Formula = Sel_Formula.Replace(" AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace(")AND ", ") AND ")

            ' Splits AND-joined comparisons on different fields into separate clauses. For
            ' example, "({a.x} >= 1 AND {b.y} = 2)" becomes "({a.x} >= 1 ) AND ({b.y} = 2)".
            If Sel_Formula.Contains(" AND ") Then
                For lvi = 0 To Sel_Formula.Length - 1
                    If lvi + 7 <= Sel_Formula.Length - 1 Then
                        If Sel_Formula.Substring(lvi + 1, 5) = " AND " Then
                            If Sel_Formula.Substring(lvi, 7) <> ") AND (" Then
                                lvn = lvi
                                ' Walks left from the character before " AND " to the nearest "{"
                                ' to find the left operand's field. If no "{" lies to the left,
                                ' Substring throws and the function returns "".
                                While True
                                    If Sel_Formula.Substring(lvn, 1) = "{" Then
                                        ' Because lvn sits on "{", IndexOf("{", lvn) equals lvn,
                                        ' so the length runs through the matching "}" inclusive.
                                        lvSearchString1 = Sel_Formula.Substring(lvn, (Sel_Formula.IndexOf("}", lvn)) - (Sel_Formula.IndexOf("{", lvn)) + 1)
                                        Exit While
                                    Else
                                        lvn = lvn - 1
                                    End If
                                End While

                                lvn = lvi
                                ' Walks right from the same start to the next "{", which is the
                                ' field on the right of the AND.
                                While True
                                    If Sel_Formula.Substring(lvn, 1) = "{" Then
                                        lvSearchString2 = Sel_Formula.Substring(lvn, (Sel_Formula.IndexOf("}", lvn)) - (Sel_Formula.IndexOf("{", lvn)) + 1)
                                        Exit While
                                    Else
                                        lvn = lvn + 1
                                    End If
                                End While

                                ' When both sides name the same field, as in {a.x} >= 1 AND {a.x}
                                ' <= 9, the clause is kept whole so its two bounds are parsed
                                ' together later.
                                If lvSearchString1 <> lvSearchString2 Then
                                    Sel_Formula = Sel_Formula.Remove(lvi + 1, 5)
                                    Sel_Formula = Sel_Formula.Insert(lvi + 1, " ) AND (")
                                End If
                            End If
                        End If
                    End If

                Next

            End If
            lvSearchString1 = ""
            lvSearchString2 = ""
            lvi = 0
            lvn = 0
            ' OR joins are always split into separate clauses, even when both sides name the same
            ' field. The ") OR (" check stops a join from being split again.
            If Sel_Formula.Contains(" OR ") Then
                For lvi = 0 To Sel_Formula.Length - 1
                    If lvi + 6 <= Sel_Formula.Length - 1 Then
                        If Sel_Formula.Substring(lvi + 1, 4) = " OR " Then
                            If Sel_Formula.Substring(lvi, 6) <> ") OR (" Then
                                Sel_Formula = Sel_Formula.Remove(lvi + 1, 4)
                                Sel_Formula = Sel_Formula.Insert(lvi + 1, " ) OR (")
                            End If
                        End If
                    End If
                Next
            End If

            ' A "(" preceded by a non-space becomes a space, e.g. "DATE(2020,1,1" becomes "DATE
            ' 2020,1,1". Only clause-opening parentheses remain as "(".
            For lvi = 0 To Sel_Formula.Length - 1
                If Sel_Formula.Substring(lvi, 1) = "(" And lvi <> 0 Then
                    If Sel_Formula.Substring(lvi - 1, 1) <> " " Then
                        Sel_Formula = Sel_Formula.Remove(lvi, 1)
                        Sel_Formula = Sel_Formula.Insert(lvi, " ")
                    End If

                End If

                ' A ")" followed by anything other than " AND (" or " OR (" becomes a space. For
                ' example, the ")" closing date arguments before " TO " goes away, so only
                ' clause-closing parentheses remain. A ")" within the last six characters is left
                ' unchanged.
                If Sel_Formula.Substring(lvi, 1) = ")" And lvi <> Sel_Formula.Length - 1 Then
                    If lvi + 6 <= Sel_Formula.Length - 1 Then
                        If Sel_Formula.Substring(lvi + 1, 5) <> " AND " And Sel_Formula.Substring(lvi + 1, 4) <> " OR " Then
                            Sel_Formula = Sel_Formula.Remove(lvi, 1)
                            Sel_Formula = Sel_Formula.Insert(lvi, " ")
                        ElseIf Sel_Formula.Substring(lvi + 1, 6) = " AND {" Or Sel_Formula.Substring(lvi + 1, 5) = " OR {" Then
                            Sel_Formula = Sel_Formula.Remove(lvi, 1)
                            Sel_Formula = Sel_Formula.Insert(lvi, " ")
                        End If
                    End If
                End If

            Next
            ' The space substitutions above leave doubled spaces, which are collapsed again so
            ' keyword searches with single spaces still match.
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


            '----------results from Selection Formula--------
            lvn = 0
            ' Ensures a space on each side of ">=" and "<=", because the parser skips the operator
            ' and one space with IndexOf(...) + 3. After inserting before the operator, lvn is
            ' incremented so it still points at the operator.
            While lvn < Sel_Formula.Length - 1
                If Sel_Formula.Substring(lvn, 2) = ">=" Or Sel_Formula.Substring(lvn, 2) = "<=" Then
                    If Sel_Formula.Substring(lvn - 1, 1) <> " " Then
                        Sel_Formula = Sel_Formula.Insert(lvn, " ")
                        lvn = lvn + 1
                    End If

                    If Sel_Formula.Substring(lvn + 2, 1) <> " " Then
                        Sel_Formula = Sel_Formula.Insert(lvn + 2, " ")
                    End If
                End If
                lvn = lvn + 1
            End While

            lvn = 0


            ' Takes the text from each "(" up to the next ")" as one clause. For example, "({a.x}
            ' >= 1 ) AND ({b.y} = 2)" yields "{a.x} >= 1 " and "{b.y} = 2".
            For lvi = 0 To Sel_Formula.Length - 1
                If Sel_Formula.Substring(lvi, 1) = "(" Then
                    ReDim Preserve lvTempFilters(lvn)
                    ' Empty "()" pairs and a "(" with no later ")" are skipped. Their slot stays
                    ' allocated as Nothing, and because lvn is not advanced, the next kept clause
                    ' overwrites it.
                    If Sel_Formula.IndexOf(")", lvi) - 1 - lvi > 0 Then
                        lvTempFilters(lvn) = Sel_Formula.Substring(lvi + 1, Sel_Formula.IndexOf(")", lvi) - 1 - lvi)

                        ' Drops clauses that are not summarized: formula-field references, "<>",
                        ' null dates, ISNULL, LIKE, the listed id fields, SPLIT, and a bill-status
                        ' comparison left with no value.
                        If lvTempFilters(lvn).Contains("{@") Or lvTempFilters(lvn).Contains("<>") Or lvTempFilters(lvn).ToUpper.Contains("DATE 0,0,0") Or lvTempFilters(lvn).ToUpper.Contains("ISNULL") _
                        Or lvTempFilters(lvn).ToUpper.Contains(" LIKE ") Or lvTempFilters(lvn).ToUpper.Contains("PAYID") Or lvTempFilters(lvn).ToUpper.Contains("TRANSACTIONID") Or lvTempFilters(lvn).ToUpper.Contains("VENDORBILL.VENDORBILLID") Or lvTempFilters(lvn).ToUpper.Contains(" SPLIT ") Or lvTempFilters(lvn).ToUpper = "{TIMEEXPENSE.TEBILLSTATUS}=" Then

                            ' Shrinking back by one lets the next clause overwrite the rejected
                            ' slot. If nothing has been kept yet, the array returns to Nothing.
                            If lvn <> 0 Then
                                ReDim Preserve lvTempFilters(lvn - 1)
                            Else
                                lvTempFilters = Nothing
                            End If
                        Else
                            lvn = lvn + 1
                        End If

                    End If


                End If

            Next

            lvi = 0
            lvn = 0

            ' lvn and lvi both start at 0 and step once per iteration, so they always index the
            ' same element. The mixed lvi/lvn indexing below depends on this.
            If lvTempFilters IsNot Nothing Then
                For lvi = 0 To lvTempFilters.Length - 1

                    ReDim Preserve lvFieldOut(lvn)
                    ReDim Preserve lvTableName(lvn)
                    ReDim Preserve lvField_Array(lvn)
                    ReDim Preserve lvFieldFrom_String(lvn)
                    ReDim Preserve lvFieldTo_String(lvn)

                    ' Three spaces are the default shown when a bound cannot be found in the
                    ' clause.
                    lvFieldFrom_String(lvn) = "   "
                    lvFieldTo_String(lvn) = "   "

                    ' A Nothing entry, left by a trailing empty "()", keeps its output slot
                    ' Nothing. When joined it adds an empty segment.
                    If lvTempFilters(lvi) IsNot Nothing Then

                        ' For "{Invoice.Amount} >= 100", the table is "Invoice" (text between "{"
                        ' and ".") and the field is "Amount" (text between "." and "}"). Without a
                        ' "." after the "{", Substring throws and the result is "".
                        lvTableName(lvn) = lvTempFilters(lvi).Substring(lvTempFilters(lvi).IndexOf("{") + 1, lvTempFilters(lvi).IndexOf(".") - lvTempFilters(lvi).IndexOf("{") - 1)

                        lvField_Array(lvn) = lvTempFilters(lvi).Substring(lvTempFilters(lvi).IndexOf(".") + 1, lvTempFilters(lvi).IndexOf("}") - lvTempFilters(lvi).IndexOf(".") - 1)

                        ' Non-date example: in "{Invoice.Amount} >= 100 AND {Invoice.Amount} <=
                        ' 500", ">=" is at 17, so the from value starts at 20 and runs 23-17-3=3
                        ' characters to "100". The to value is "500", taken after "<=".
                        If lvTempFilters(lvi).Contains(">=") Then
                            ' Date text is converted implicitly to DateTime, and a failed
                            ' conversion makes the whole result "". lvDateFrom and lvDateTo are
                            ' shared across clauses, so a bound not found here shows the value
                            ' left from an earlier clause.
                            If lvTempFilters(lvi).Contains(" DATE ") Then
                                If lvTempFilters(lvi).IndexOf(" AND ") - lvTempFilters(lvi).IndexOf(" DATE ") - 6 > 0 Then
                                    lvDateFrom = lvTempFilters(lvi).Substring(lvTempFilters(lvi).IndexOf(" DATE ") + 6, lvTempFilters(lvi).IndexOf(" AND ") - lvTempFilters(lvi).IndexOf(" DATE ") - 6)
                                End If

                                ' Adding 9 skips the whole " <= DATE " token, so the rest of the
                                ' clause is the upper date.
                                If lvTempFilters(lvi).IndexOf(" <= DATE ") >= 0 AndAlso lvTempFilters(lvi).Length - lvTempFilters(lvi).IndexOf(" <= DATE ") - 9 <> 0 Then
                                    lvDateTo = lvTempFilters(lvi).Substring(lvTempFilters(lvi).IndexOf(" <= DATE ") + 9, lvTempFilters(lvi).Length - lvTempFilters(lvi).IndexOf(" <= DATE ") - 9)
                                End If

                                lvFieldFrom_String(lvn) = lvDateFrom
                                lvFieldTo_String(lvn) = lvDateTo
                            Else
                                If lvTempFilters(lvi).IndexOf(" AND ") - lvTempFilters(lvi).IndexOf(">=") - 3 > 0 Then
                                    lvFieldFrom_String(lvn) = lvTempFilters(lvi).Substring(lvTempFilters(lvi).IndexOf(">=") + 3, lvTempFilters(lvi).IndexOf(" AND ") - lvTempFilters(lvi).IndexOf(">=") - 3)
                                End If

                                If lvTempFilters(lvi).IndexOf("<=") >= 0 AndAlso lvTempFilters(lvi).Length - lvTempFilters(lvi).IndexOf("<=") - 3 > 0 Then
                                    lvFieldTo_String(lvn) = lvTempFilters(lvi).Substring(lvTempFilters(lvi).IndexOf("<=") + 3, lvTempFilters(lvi).Length - lvTempFilters(lvi).IndexOf("<=") - 3)
                                End If
                            End If
                        ElseIf lvTempFilters(lvi).Contains("<") Then
                            If lvTempFilters(lvi).Contains(" DATE ") Then
                                If lvTempFilters(lvi).Length - lvTempFilters(lvi).IndexOf(" DATE ") - 6 > 0 Then
                                    lvDateFrom = #1/1/1900#
                                    lvDateTo = lvTempFilters(lvi).Substring(lvTempFilters(lvi).IndexOf(" DATE ") + 6, lvTempFilters(lvi).Length - lvTempFilters(lvi).IndexOf(" DATE ") - 6)
                                End If

                                lvFieldFrom_String(lvn) = lvDateFrom
                                lvFieldTo_String(lvn) = lvDateTo
                            Else

                                ' For example, "{a.x} < 5" and "{a.x} <= 5" both give " --- " as
                                ' the from value and "5" as the to value, because the text after
                                ' "<" has "=" and spaces trimmed.
                                If lvTempFilters(lvi).Length - lvTempFilters(lvi).IndexOf("<") - 1 > 0 Then
                                    lvFieldFrom_String(lvn) = " --- "
                                    lvFieldTo_String(lvn) = lvTempFilters(lvi).Substring(lvTempFilters(lvi).IndexOf("<") + 1).TrimStart("="c, " "c)
                                End If
                            End If
                        ElseIf lvTempFilters(lvi).Contains("=") Then

                            lvTempFilters(lvn) = lvTempFilters(lvi).Replace("= ", "=")
                            lvTempFilters(lvn) = lvTempFilters(lvi).Replace(" =", "=")

                            If lvTempFilters(lvi).Length - lvTempFilters(lvi).IndexOf("=") - 1 > 0 Then
                                lvFieldFrom_String(lvn) = lvTempFilters(lvi).Substring(lvTempFilters(lvi).IndexOf("=") + 1, lvTempFilters(lvi).Length - lvTempFilters(lvi).IndexOf("=") - 1)
                                lvFieldTo_String(lvn) = lvFieldFrom_String(lvn)
                            End If
                        ElseIf lvTempFilters(lvi).Contains(" IN ") Then
                            ' For "IN DATE a TO DATE b", the start date is the text between " DATE
                            ' " and " TO ", and the end date is the text after " TO DATE ". Both
                            ' are converted with CDate.
                            If lvTempFilters(lvi).Contains(" IN DATE ") Then
                                If lvTempFilters(lvi).IndexOf(" TO ") - lvTempFilters(lvi).IndexOf(" DATE ") - 6 > 0 Then
                                    lvDateFrom = CDate(lvTempFilters(lvi).Substring(lvTempFilters(lvi).IndexOf(" DATE ") + 6, lvTempFilters(lvi).IndexOf(" TO ") - lvTempFilters(lvi).IndexOf(" DATE ") - 6))
                                End If

                                If lvTempFilters(lvi).Length - lvTempFilters(lvi).IndexOf(" TO DATE ") - 9 > 0 Then
                                    lvDateTo = CDate(lvTempFilters(lvi).Substring(lvTempFilters(lvi).IndexOf(" TO DATE ") + 9, lvTempFilters(lvi).Length - lvTempFilters(lvi).IndexOf(" TO DATE ") - 9))
                                End If

                                lvFieldFrom_String(lvn) = lvDateFrom
                                lvFieldTo_String(lvn) = lvDateTo

                            Else
                                ' A parameter clause shows how many rows its table holds, e.g.
                                ' "Selected Items  (3)". A Nothing pDSFilters or a missing table
                                ' throws, and the result becomes "".
                                If lvTempFilters(lvi).Contains(" {?PARAM") Then
                                    lvFieldFrom_String(lvn) = "Selected Items  (" & pDSFilters.Tables(lvMulti_Param_Index).Rows.Count.ToString & ")"
                                    lvFieldTo_String(lvn) = ""
                                    lvMulti_Param_Index = lvMulti_Param_Index + 1
                                Else
                                    ' For example, "{t.n} IN 100 TO 200" gives a from value of
                                    ' "100" and a to value of "200".
                                    If lvTempFilters(lvi).IndexOf(" TO ") - lvTempFilters(lvi).IndexOf(" IN ") - 4 > 0 Then
                                        lvFieldFrom_String(lvn) = lvTempFilters(lvi).Substring(lvTempFilters(lvi).IndexOf(" IN ") + 4, lvTempFilters(lvi).IndexOf(" TO ") - lvTempFilters(lvi).IndexOf(" IN ") - 4)
                                    End If

                                    If lvTempFilters(lvi).Length - lvTempFilters(lvi).IndexOf(" TO ") - 4 > 0 Then
                                        lvFieldTo_String(lvn) = lvTempFilters(lvi).Substring(lvTempFilters(lvi).IndexOf(" TO ") + 4, lvTempFilters(lvi).Length - lvTempFilters(lvi).IndexOf(" TO ") - 4)
                                    End If
                                End If

                            End If

                        End If


                        ' Parameter clauses skip value formatting so the "Selected Items" text is
                        ' kept. The field name is converted in both cases.
                        If Not lvTempFilters(lvi).Contains(" {?PARAM") Then
                            lvFieldFrom_String(lvn) = gp_MakeEasyFieldValue(lvField_Array(lvi), lvFieldFrom_String(lvn), lvTableName(lvi))
                            lvFieldTo_String(lvn) = gp_MakeEasyFieldValue(lvField_Array(lvi), lvFieldTo_String(lvn), lvTableName(lvi))
                            lvField_Array(lvn) = gp_MakeEasyFieldName(lvField_Array(lvi), lvTableName(lvi))
                        Else
                            lvField_Array(lvn) = gp_MakeEasyFieldName(lvField_Array(lvi), lvTableName(lvi))
                        End If

                        If lvField_Array(lvn).Length > 14 Then
                            lvFieldOut(lvn) = lvField_Array(lvn) & ": " & vbTab & lvFieldFrom_String(lvn) & "  to  " & lvFieldTo_String(lvn)
                        Else
                            lvFieldOut(lvn) = lvField_Array(lvn) & ": " & vbTab & vbTab & lvFieldFrom_String(lvn) & "  to  " & lvFieldTo_String(lvn)
                        End If


                        ' Builds the label. Names containing "Client ID" get an extra tab after
                        ' the colon.
                        lvField_Array(lvn) = lvField_Array(lvn) & ": "

                        If lvField_Array(lvn).Contains("Client ID") Then
                            lvField_Array(lvn) = lvField_Array(lvn) & vbTab
                        End If

                        ' Parameter lines omit the joiner, giving "Name: Selected Items  (3)".
                        If lvTempFilters(lvi).Contains(" {?PARAM") Then
                            lvStr = ""
                        Else
                            lvStr = "  to  "
                        End If

                        ' Produces the line as label, from value, joiner and to value, e.g. "Name:
                        ' 100  to  500" before any changes gp_MakeEasyFieldValue makes to the
                        ' values.
                        lvFieldOut(lvn) = lvField_Array(lvn) & lvFieldFrom_String(lvn) & lvStr & lvFieldTo_String(lvn)


                        If lvTempFilters(lvi).Contains("NOT {") Then
                            lvFieldOut(lvn) = "!= " & lvFieldOut(lvn)
                        End If
                    End If

                    lvn = lvn + 1

                Next lvi
            End If


            lvi = 0

            ' Joins the lines with "^" and adds no trailing separator. With no kept clauses, the
            ' result stays "".
            If lvFieldOut IsNot Nothing Then
                For lvi = 0 To lvFieldOut.Length - 1
                    If lvi <> lvFieldOut.Length - 1 Then
                        lvWholeFilterString = lvWholeFilterString & lvFieldOut(lvi) & "^"
                    Else
                        lvWholeFilterString = lvWholeFilterString & lvFieldOut(lvi)
                    End If
                Next

            End If

            gp_MakeFilterString = lvWholeFilterString

        Catch ex As Exception
            ' Any exception gives the same empty string as a formula with no summarized clauses,
            ' so callers cannot tell the two apart.
            gp_MakeFilterString = String.Empty

        End Try
    End Function

End Module
