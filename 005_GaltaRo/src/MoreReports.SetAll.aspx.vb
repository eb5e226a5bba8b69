' Restores a saved report query onto the page's filter controls. fp_SetAll reads the first QUERY
' row whose QueryID matches the given id through the session connection, then copies its columns
' onto check boxes, option buttons, drop-downs and text boxes: the query text and append flag
' first, then two date-range filters, then six field filters, then the overall and/or choice and
' the private flag. Filters three to six share a loop that finds their controls by building their
' names, while filters seven and eight are set directly because they store two parts joined by a
' caret. A filter's field must be selected and fp_FillCombos called before its from, to or
' discrete values are set.
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' pID goes through gf_AppendSQLInsertString as a GUID before it is joined into the SQL. If no
    ''' row comes back, no control on the page is changed.
    ''' </summary>
    Public Sub fp_SetAll(ByVal pID As String)
        Dim lsDateLast As String
        Dim lsDateFrom As Date
        Dim lsDateTo As Date
        Dim lsDateFirst As String
        ' Both bounds are built with the global separator so they can be converted to Date. Day
        ' and month are both 01, so the order of day and month does not matter: with "/" they read
        ' 01/01/1970 and 01/01/2020.
        lsDateFirst = "01" & gs_DateSeparator & "01" & gs_DateSeparator & "1970"
        lsDateLast = "01" & gs_DateSeparator & "01" & gs_DateSeparator & "2020"
        Dim ldt As New DataTable
        ldt = gf_GetDataTable2(CType(Session("CnGlobal"), OleDbConnection), "SELECT * FROM QUERY WHERE QueryID=" & gf_AppendSQLInsertString(pID, "GUID", Session("gs_DataProvider")), True)
        If Not ldt Is Nothing AndAlso ldt.Rows.Count > 0 Then
            ' Appending "" turns a DBNull QueryString into an empty string. The boolean columns
            ' below are assigned directly, so they must hold a value.
            txtQuery.Text = ldt.Rows(0).Item("QueryString") & ""
            chkAppend.Checked = ldt.Rows(0).Item("QueryAppend")
            chk1.Checked = ldt.Rows(0).Item("Q1On")
            opt1a.Checked = ldt.Rows(0).Item("Q1And")
            ' IsLegacy is compared as text, so a stored -1 matches. Such rows stop here with only
            ' the query text and the first filter's on and and flags restored.
            If (ldt.Rows(0).Item("IsLegacy") & "" = "-1") Then
                Exit Sub
            End If

            ' An empty field selects the "None" item, which the code below treats as an unused
            ' filter.
            cmbField1.SelectedValue = IIf(ldt.Rows(0).Item("Q1Field") & "" = "", "None", ldt.Rows(0).Item("Q1Field"))


            ' "As Of" and "Custom" keep the stored dates. Every other range name has its dates
            ' computed by gp_selStaticDate.
            If ldt.Rows(0).Item("Q1DateRange") & "" = "As Of" OrElse ldt.Rows(0).Item("Q1DateRange") & "" = "Custom" Then
                If ldt.Rows(0).Item("Q1From").ToString <> "" Then
                    Dim ldtFrom As Date
                    Try
                        ' If the stored value will not convert to Date, the 1970 bound is used
                        ' instead. It passes the year check, so a bad From shows as 01/01/1970.
                        ldtFrom = (ldt.Rows(0).Item("Q1From"))
                    Catch ex As Exception
                        ldtFrom = lsDateFirst
                    End Try
                    ' Dates outside 1970 to 2020 leave the text box unchanged. For example, a
                    ' stored year of 1900 is not shown.
                    If ldtFrom.Year >= 1970 And ldtFrom.Year <= 2020 Then
                        txtDateFrom1.Text = ldtFrom
                    End If
                End If
                If ldt.Rows(0).Item("Q1To").ToString <> "" Then
                    Dim ldtTo As Date
                    Try
                        ldtTo = (ldt.Rows(0).Item("Q1To"))
                    Catch ex As Exception
                        ' A bad To falls back to the 2020 bound, which also passes the year check
                        ' and is shown.
                        ldtTo = lsDateLast
                    End Try
                    If ldtTo.Year >= 1970 And ldtTo.Year <= 2020 Then
                        txtDateTo1.Text = ldtTo
                    End If
                End If
            Else
                ' The two variables start at the 1970 and 2020 bounds and are written to the text
                ' boxes after the call. Whatever gp_selStaticDate leaves in them is what the user
                ' sees.
                lsDateFrom = lsDateFirst
                lsDateTo = lsDateLast
                gp_selStaticDate(ldt.Rows(0).Item("Q1DateRange").ToString, lsDateFrom, lsDateTo)
                txtDateFrom1.Text = lsDateFrom
                txtDateTo1.Text = lsDateTo
            End If

            ' The second filter is restored the same way as the first, with its own columns and
            ' controls.
            chk2.Checked = ldt.Rows(0).Item("Q2On")
            opt2a.Checked = ldt.Rows(0).Item("Q2And")
            cmbField2.SelectedValue = IIf(ldt.Rows(0).Item("Q2Field") & "" = "", "None", ldt.Rows(0).Item("Q2Field"))

            If ldt.Rows(0).Item("Q2DateRange") & "" = "As Of" OrElse ldt.Rows(0).Item("Q2DateRange") & "" = "Custom" Then
                If ldt.Rows(0).Item("Q2From").ToString <> "" Then
                    Dim ldtFrom As Date
                    Try
                        ldtFrom = (ldt.Rows(0).Item("Q2From"))
                    Catch ex As Exception
                        ldtFrom = lsDateFirst
                    End Try
                    If ldtFrom.Year >= 1970 And ldtFrom.Year <= 2020 Then
                        txtDateFrom2.Text = ldtFrom
                    End If
                End If
                If ldt.Rows(0).Item("Q2To").ToString <> "" Then
                    Dim ldtTo As Date
                    Try
                        ldtTo = (ldt.Rows(0).Item("Q2To"))
                    Catch ex As Exception
                        ldtTo = lsDateLast
                    End Try
                    If ldtTo.Year >= 1970 And ldtTo.Year <= 2020 Then
                        txtDateTo2.Text = ldtTo
                    End If
                End If
            Else
                lsDateFrom = lsDateFirst
                lsDateTo = lsDateLast
                gp_selStaticDate(ldt.Rows(0).Item("Q2DateRange").ToString, lsDateFrom, lsDateTo)
                txtDateFrom2.Text = lsDateFrom
                txtDateTo2.Text = lsDateTo
            End If

            chk3.Checked = ldt.Rows(0).Item("Q3On")
            chk4.Checked = ldt.Rows(0).Item("Q4On")
            chk5.Checked = ldt.Rows(0).Item("Q5On")
            chk6.Checked = ldt.Rows(0).Item("Q6On")
            chk7.Checked = ldt.Rows(0).Item("Q7On")
            chk8.Checked = ldt.Rows(0).Item("Q8On")


            Opt3a.Checked = ldt.Rows(0).Item("Q3And")
            Opt4a.Checked = ldt.Rows(0).Item("Q4And")
            Opt5a.Checked = ldt.Rows(0).Item("Q5And")
            Opt6a.Checked = ldt.Rows(0).Item("Q6And")
            Opt7a.Checked = ldt.Rows(0).Item("Q7And")
            Opt8a.Checked = ldt.Rows(0).Item("Q8And")

            ' The NOT columns may be null. An empty value clears the box; otherwise the stored
            ' value is used.
            chkNOT1.Checked = If((ldt.Rows(0).Item("Q1Not") & "") = "", False, ldt.Rows(0).Item("Q1Not"))
            chkNOT2.Checked = If((ldt.Rows(0).Item("Q2Not") & "") = "", False, ldt.Rows(0).Item("Q2Not"))
            chkNOT3.Checked = If((ldt.Rows(0).Item("Q3Not") & "") = "", False, ldt.Rows(0).Item("Q3Not"))
            chkNOT4.Checked = If((ldt.Rows(0).Item("Q4Not") & "") = "", False, ldt.Rows(0).Item("Q4Not"))
            chkNOT5.Checked = If((ldt.Rows(0).Item("Q5Not") & "") = "", False, ldt.Rows(0).Item("Q5Not"))
            chkNOT6.Checked = If((ldt.Rows(0).Item("Q6Not") & "") = "", False, ldt.Rows(0).Item("Q6Not"))
            chkNOT7.Checked = If((ldt.Rows(0).Item("Q7Not") & "") = "", False, ldt.Rows(0).Item("Q7Not"))
            chkNOT8.Checked = If((ldt.Rows(0).Item("Q8Not") & "") = "", False, ldt.Rows(0).Item("Q8Not"))

            ' This explicit If gives the same result as the IIf used for filters four to six.
            If ldt.Rows(0).Item("Q3Field") & "" = "" Then
                cmbField3.SelectedValue = "None"
            Else
                cmbField3.SelectedValue = ldt.Rows(0).Item("Q3Field").ToString
            End If
            If cmbField3.SelectedValue <> "None" Then
                ' fp_FillCombos runs only for filters in use, before the loop below sets their
                ' values.
                fp_FillCombos(cmbField3)
            End If
            cmbField4.SelectedValue = IIf(ldt.Rows(0).Item("Q4Field") & "" = "", "None", ldt.Rows(0).Item("Q4Field"))
            If cmbField4.SelectedValue <> "None" Then
                fp_FillCombos(cmbField4)
            End If
            cmbField5.SelectedValue = IIf(ldt.Rows(0).Item("Q5Field") & "" = "", "None", ldt.Rows(0).Item("Q5Field"))
            If cmbField5.SelectedValue <> "None" Then
                fp_FillCombos(cmbField5)
            End If
            cmbField6.SelectedValue = IIf(ldt.Rows(0).Item("Q6Field") & "" = "", "None", ldt.Rows(0).Item("Q6Field"))
            If cmbField6.SelectedValue <> "None" Then
                fp_FillCombos(cmbField6)
            End If
            Dim lsString As String
            ' Q7Field holds two parts joined by a caret. Empty or a bare "^" means the filter is
            ' unused.
            lsString = ldt.Rows(0).Item("Q7Field") & ""
            If lsString = "" Or lsString = "^" Then
                cmbField7.SelectedValue = "None"
            Else
                ' The part after the caret is mapped through gf_GetReportFieldEasyName and
                ' rejoined to the first part. For example, "X^Y" selects "X^" followed by the name
                ' returned for Y.
                lsString = gf_GetReportFieldEasyName(ldt.Rows(0).Item("Q7Field").ToString.Split("^")(1) & "", "")
                lsString = ldt.Rows(0).Item("Q7Field").ToString.Split("^")(0) & "^" & lsString
                cmbField7.SelectedValue = lsString
            End If

            lsString = ldt.Rows(0).Item("Q8Field") & ""
            If lsString = "" Or lsString = "^" Then
                cmbField8.SelectedValue = "None"
            Else
                lsString = gf_GetReportFieldEasyName(ldt.Rows(0).Item("Q8Field").ToString.Split("^")(1) & "", "")
                lsString = ldt.Rows(0).Item("Q8Field").ToString.Split("^")(0) & "^" & lsString
                cmbField8.SelectedValue = lsString
            End If

            ' The loop covers filters three to six. Combos and from/to drop-downs use the filter
            ' number, while text boxes and discrete controls use the number minus two. For
            ' example, liFld 3 finds cmbField3, cmbFrom3, cmbTo3, TxtFrom1, TxtTo1, txtDiscrete1
            ' and OptDiscrete1.
            Dim liFld As Integer = 3
            Dim lo_Combo As DropDownList
            Dim lo_To As DropDownList
            Dim lo_From As DropDownList
            Dim lo_TxtFrom As TextBox
            Dim lo_TxtTo As TextBox
            Dim lo_TxtDiscrete As TextBox
            Dim lo_OptDiscrete As RadioButton
            Dim lsCombo As String
            Dim lsFrom As String
            Dim lsTxtFrom As String
            Dim lsTxtDiscrete As String
            Dim lsOptDiscrete As String
            Do
                lo_Combo = New DropDownList
                lo_From = New DropDownList
                lo_To = New DropDownList
                lo_TxtFrom = New TextBox
                lo_TxtTo = New TextBox
                lo_TxtDiscrete = New TextBox
                lo_OptDiscrete = New RadioButton
                lsCombo = "cmbField" & liFld
                lsFrom = "cmbFrom" & liFld
                lsTxtFrom = "TxtFrom" & liFld - 2
                lsTxtDiscrete = "txtDiscrete" & liFld - 2
                lsOptDiscrete = "OptDiscrete" & liFld - 2

                lo_Combo = Me.FindControl(lsCombo)
                lo_From = Me.FindControl(lsFrom)
                lo_TxtFrom = Me.FindControl(lsTxtFrom)
                lo_TxtDiscrete = Me.FindControl(lsTxtDiscrete)
                lo_OptDiscrete = Me.FindControl(lsOptDiscrete)
                ' The To controls are found by swapping "From" for "To" in the names already
                ' built.
                lo_To = Me.FindControl(lsFrom.Replace("From", "To"))
                lo_TxtTo = Me.FindControl(lsTxtFrom.Replace("From", "To"))

                If lo_Combo.SelectedValue <> "None" Then
                    ' A marker prefix in the stored From value chooses a range or a discrete
                    ' filter. A value with neither marker sets nothing.
                    If ldt.Rows(0).Item("Q" & liFld & "From").ToString.Contains("BRINOMEX_RANGE^") Then
                        fp_FillCombos(lo_Combo)
                        ' A visible From drop-down means the range is picked from lists. Otherwise
                        ' the range is typed into the text boxes.
                        If lo_From.Visible = True Then
                            Try
                                ' The text between the first "." and the first "}" of the field is
                                ' extracted. For "{Table.Col}", "." is at 6 and "}" at 10, so
                                ' Substring(7, 3) gives "Col". Any error here or in the selections
                                ' is swallowed and the lists keep their current values.
                                lsFrom = ldt.Rows(0).Item("Q" & liFld & "Field").Substring((ldt.Rows(0).Item("Q" & liFld & "Field").IndexOf(".")) + 1, (ldt.Rows(0).Item("Q" & liFld & "Field").IndexOf("}")) - (ldt.Rows(0).Item("Q" & liFld & "Field").IndexOf(".")) - 1)
                                ' Only the From value carries the range marker, so only it is
                                ' stripped. The To value is used as stored.
                                lo_From.SelectedValue = gf_GetFieldValue(lsFrom, ldt.Rows(0).Item("Q" & liFld & "From").ToString.Replace("BRINOMEX_RANGE^", ""))
                                lo_To.SelectedValue = gf_GetFieldValue(lsFrom, ldt.Rows(0).Item("Q" & liFld & "To").ToString)
                            Catch ex As Exception

                            End Try
                        Else
                            lo_TxtFrom.Text = ldt.Rows(0).Item("Q" & liFld & "From").ToString.Replace("BRINOMEX_RANGE^", "")
                            lo_TxtTo.Text = ldt.Rows(0).Item("Q" & liFld & "To").ToString
                        End If
                    ElseIf ldt.Rows(0).Item("Q" & liFld & "From").ToString.Contains("BRINOMEX_DISCRETE^") Then
                        ' The stored From value is split on carets and handed to
                        ' fp_SetDiscreteFilters with this filter's discrete text box and option
                        ' button.
                        fp_SetDiscreteFilters(ldt.Rows(0).Item("Q" & liFld & "From").ToString.Split("^"), lo_TxtDiscrete, "", lo_OptDiscrete, False)
                    End If
                End If

                liFld = liFld + 1
            Loop While liFld <= 6

            ' Filters seven and eight always restore ranges into TxtFrom5/TxtTo5 and
            ' TxtFrom6/TxtTo6, never into drop-downs.
            If cmbField7.SelectedValue <> "None" Then
                fp_FillCombos(cmbField7)
                If ldt.Rows(0).Item("Q7From").ToString.Contains("BRINOMEX_RANGE^") Then
                    TxtFrom5.Text = ldt.Rows(0).Item("Q7From").ToString.Replace("BRINOMEX_RANGE^", "")
                    TxtTo5.Text = ldt.Rows(0).Item("Q7To").ToString
                ElseIf ldt.Rows(0).Item("Q7From").ToString.Contains("BRINOMEX_DISCRETE^") Then
                    fp_SetDiscreteFilters(ldt.Rows(0).Item("Q7From").ToString.Split("^"), txtDiscrete5, "", OptDiscrete5, False)
                End If
            End If

            If cmbField8.SelectedValue <> "None" Then
                fp_FillCombos(cmbField8)
                If ldt.Rows(0).Item("Q8From").ToString.Contains("BRINOMEX_RANGE^") Then
                    TxtFrom6.Text = ldt.Rows(0).Item("Q8From").ToString.Replace("BRINOMEX_RANGE^", "")
                    TxtTo6.Text = ldt.Rows(0).Item("Q8To").ToString
                ElseIf ldt.Rows(0).Item("Q8From").ToString.Contains("BRINOMEX_DISCRETE^") Then
                    fp_SetDiscreteFilters(ldt.Rows(0).Item("Q8From").ToString.Split("^"), txtDiscrete6, "", OptDiscrete6, False)
                End If
            End If



            ' QSand and QSOn may be null. A null leaves its option button as it was.
            If ldt.Rows(0).Item("QSand") IsNot DBNull.Value Then
                OptQSa.Checked = ldt.Rows(0).Item("QSand")
            End If
            If ldt.Rows(0).Item("QSOn") IsNot DBNull.Value Then
                OptQSo.Checked = ldt.Rows(0).Item("QSOn")
            End If

            ' The date-range names are set last and by Text, after the dates above have already
            ' been filled.
            cmbDate1.Text = ldt.Rows(0).Item("Q1DateRange") & ""
            cmbDate2.Text = ldt.Rows(0).Item("Q2DateRange") & ""

            ' EmployeeID is kept in ViewState so the owner is still known on later postbacks.
            ViewState("EmployeeID") = ldt.Rows(0).Item("EmployeeID")

            ' The private box starts visible. A SUPERVISOR user (compared in upper case) always
            ' sees it. The query's owner sees it only when IsPrivate has a value, and everyone
            ' else has it hidden.
            chkPrivateMEMReport.Visible = True
            If Session("gs_userID").ToString.ToUpper = "SUPERVISOR" Then 'Display Private Option

                If ldt.Rows(0).Item("IsPrivate") IsNot DBNull.Value Then
                    chkPrivateMEMReport.Checked = ldt.Rows(0).Item("IsPrivate")
                End If
                ' The startup script runs the client function fp_makeIsPrivateVisible. Both
                ' branches use the same key, so the script is registered at most once per
                ' response.
                Me.Page.ClientScript.RegisterStartupScript(GetType(MoreReports), "PrivateVisible", "fp_makeIsPrivateVisible();", True)

            ElseIf Session("gs_userID").ToString = ldt.Rows(0).Item("EmployeeID").ToString And ldt.Rows(0).Item("IsPrivate") IsNot DBNull.Value Then
                chkPrivateMEMReport.Checked = ldt.Rows(0).Item("IsPrivate")
                Me.Page.ClientScript.RegisterStartupScript(GetType(MoreReports), "PrivateVisible", "fp_makeIsPrivateVisible();", True)
            Else
                chkPrivateMEMReport.Visible = False
            End If



        End If

    End Sub

End Class
