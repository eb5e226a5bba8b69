' Handles the time and expense reviewer grid: it submits checked rows, refreshes the grid,
' approves entries and saves the reviewer's display filters. Submitting splits the checked rows
' into time IDs and expense IDs, puts both arrays in session, saves the settings and redirects to
' the submit form. Refreshing clears the grid selection, repopulates the grid, then saves the
' settings. The filters are saved twice: in session keys and as one comma-separated string per
' user. The ID-list builder keeps a separate accumulator for each record type and action in Static
' locals, which keep their values between calls on the same page object.
Imports System.math
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb
Imports System.Security.Cryptography.MD5CryptoServiceProvider
Imports System.Web.Mail
Imports System.Collections.ArrayList
Partial Public Class ProjectCenter_frmprojCenterTimeExpense
    Inherits BasePage
    ''' <summary>
    ''' Each call appends one GUID literal to the accumulator for the given record type and action,
    ''' then returns that whole accumulated list, trailing comma included. Under JET, ID "X" adds
    ''' "{guid {X}},"; under any other provider it adds "'{X}',".
    ''' </summary>
    Private Function ff_getSelectedTEID(ByVal ls_SelectedList As String, ByVal strType As String, ByVal approvalType As ApprovalTypes) As String
        ' Static locals are never cleared in this method, so each list only grows for the life of
        ' the object.
        Static ls_ApprovedTEIDs As String = String.Empty
        Static ls_RejectedTEIDs As String = String.Empty
        Static ls_UnApprovedTEIDs As String = String.Empty
        Static ls_ApprovedELIDs As String = String.Empty
        Static ls_RejectedELIDs As String = String.Empty
        Static ls_UnApprovedELIDs As String = String.Empty

        ' TO Store TS List Selected For Billing
        Static ls_BilledTEIDs As String = String.Empty
        Static ls_UnBilledTEIDs As String = String.Empty

        ' TO Store Expense List Selected For Billing
        Static ls_BilledELIDs As String = String.Empty
        Static ls_UnBilledELIDs As String = String.Empty

        Select Case strType
            Case "Expense"
                Select Case approvalType
                    Case ApprovalTypes.APPROVE
                        ' JET takes the "{guid {...}}" literal form, while other providers get a
                        ' quoted "'{...}'" string; the same test repeats in every branch.
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_ApprovedELIDs = ls_ApprovedELIDs & "{guid {" & ls_SelectedList & "}},"
                        Else
                            ls_ApprovedELIDs = ls_ApprovedELIDs & "'{" & ls_SelectedList & "}',"
                        End If
                        Return ls_ApprovedELIDs
                    Case ApprovalTypes.REJECT
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_RejectedELIDs = ls_RejectedELIDs & "{guid {" & ls_SelectedList & "}},"
                        Else
                            ls_RejectedELIDs = ls_RejectedELIDs & "'{" & ls_SelectedList & "}',"
                        End If
                        Return ls_RejectedELIDs
                    Case ApprovalTypes.UNAPPROVE
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_UnApprovedELIDs = ls_UnApprovedELIDs & "{guid {" & ls_SelectedList & "}},"
                        Else
                            ls_UnApprovedELIDs = ls_UnApprovedELIDs & "'{" & ls_SelectedList & "}',"
                        End If
                        Return ls_UnApprovedELIDs
                    Case ApprovalTypes.Billed
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_BilledELIDs = ls_BilledELIDs & "{guid {" & ls_SelectedList & "}},"
                        Else
                            ls_BilledELIDs = ls_BilledELIDs & "'{" & ls_SelectedList & "}',"
                        End If
                        Return ls_BilledELIDs
                    Case ApprovalTypes.UnBilled
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_UnBilledELIDs = ls_UnBilledELIDs & "{guid {" & ls_SelectedList & "}},"
                        Else
                            ls_UnBilledELIDs = ls_UnBilledELIDs & "'{" & ls_SelectedList & "}',"
                        End If
                        Return ls_UnBilledELIDs
                End Select


            ' Mirrors the Expense branch but writes to separate time-entry accumulators, so time
            ' and expense lists never mix.
            Case "Time"
                Select Case approvalType
                    Case ApprovalTypes.APPROVE
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_ApprovedTEIDs = ls_ApprovedTEIDs & "{guid {" & ls_SelectedList & "}},"
                        Else
                            ls_ApprovedTEIDs = ls_ApprovedTEIDs & "'{" & ls_SelectedList & "}',"
                        End If
                        Return ls_ApprovedTEIDs
                    Case ApprovalTypes.REJECT
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_RejectedTEIDs = ls_RejectedTEIDs & "{guid {" & ls_SelectedList & "}},"
                        Else
                            ls_RejectedTEIDs = ls_RejectedTEIDs & "'{" & ls_SelectedList & "}',"
                        End If
                        Return ls_RejectedTEIDs
                    Case ApprovalTypes.UNAPPROVE
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_UnApprovedTEIDs = ls_UnApprovedTEIDs & "{guid {" & ls_SelectedList & "}},"
                        Else
                            ls_UnApprovedTEIDs = ls_UnApprovedTEIDs & "'{" & ls_SelectedList & "}',"
                        End If
                        Return ls_UnApprovedTEIDs
                    Case ApprovalTypes.Billed
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_BilledTEIDs = ls_BilledTEIDs & "{guid {" & ls_SelectedList & "}},"
                        Else
                            ls_BilledTEIDs = ls_BilledTEIDs & "'{" & ls_SelectedList & "}',"
                        End If
                        Return ls_BilledTEIDs
                    Case ApprovalTypes.UnBilled
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_UnBilledTEIDs = ls_UnBilledTEIDs & "{guid {" & ls_SelectedList & "}},"
                        Else
                            ls_UnBilledTEIDs = ls_UnBilledTEIDs & "'{" & ls_SelectedList & "}',"
                        End If
                        Return ls_UnBilledTEIDs
                End Select


        End Select
        ' Reached when strType is neither "Expense" nor "Time", or when approvalType is not one of
        ' the five handled values; nothing is appended in that case.
        Return String.Empty
    End Function

    Protected Sub lnkApprove_Click(sender As Object, e As EventArgs) Handles lnkApprove.Click
        Call fp_ApproveTEEL()
    End Sub

    Protected Sub lnkRefresh_Click(sender As Object, e As EventArgs) Handles lnkRefresh.Click
        ' Clears the selected row before repopulating, so no stale highlight points at a row that
        ' has moved. The settings are saved after the grid is rebuilt.
        grdReviewer.SelectedIndex = -1
        Call fp_PopulateTEReviewerGrid(0, True)
        Call fp_SaveDisplaySettings()
        txtFrom.Focus()
    End Sub

    Protected Sub lnkSubmit_Click(sender As Object, e As EventArgs) Handles lnkSubmit.Click
        Call fp_SubmitAll()
    End Sub

    Private Sub fp_SubmitAll()
        Me.MaintainScrollPositionOnPostBack = False

        ' With an empty grid the method exits before the session keys below are cleared, so
        ' earlier values stay in place.
        If grdReviewer.Items.Count = 0 Then Exit Sub
        Session("SubmitTEIDsPC") = Nothing
        Session("SubmitFilterOnPC") = Nothing
        Session("SubmitELIDsPC") = Nothing


        Dim item As DataGridItem
        Dim chkb As CheckBox
        Dim lb_count As Integer = 0
        Dim lb_count1 As Integer = 0
        ' Both arrays are sized for the case where every row is checked (upper bound Count-1) and
        ' are trimmed after the loop.
        Dim str_SubmitTime(grdReviewer.Items.Count - 1) As String
        Dim str_SubmitTime2(grdReviewer.Items.Count - 1) As String
        For Each item In grdReviewer.Items
            ' The selection checkbox is read as control index 1 of the first cell, and cell 16
            ' supplies the record ID that gets stored.
            chkb = item.Cells(0).Controls(1)
            If chkb.Checked Then
                ' Any checked row whose LBLType text is not exactly "Time" after trimming is
                ' treated as an expense.
                If CType(item.FindControl("LBLType"), Label).Text.Trim = "Time" Then
                    str_SubmitTime(lb_count) = item.Cells(16).Text
                    lb_count += 1
                Else
                    str_SubmitTime2(lb_count1) = item.Cells(16).Text
                    lb_count1 += 1
                End If
            End If
        Next
        ' Trims each array to the number of rows it collected. With 5 rows and 2 checked time
        ' rows, str_SubmitTime ends with length 2. With no hits, ReDim to -1 gives an empty array
        ' of length 0.
        ReDim Preserve str_SubmitTime(lb_count - 1)
        ReDim Preserve str_SubmitTime2(lb_count1 - 1)

        ' "And" evaluates both sides; the alert is shown only when both arrays are empty, and
        ' nothing is written to session in that case.
        If str_SubmitTime.Length < 1 And str_SubmitTime2.Length < 1 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmprojCenterTimeExpense), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & " Center','None of the time or expense records have been selected.'); </script>")
            Exit Sub
        End If
        ' The arrays are stored under keys without the "PC" suffix, while the keys cleared above
        ' carry the suffix.
        Session.Add("SubmitTEIDs", str_SubmitTime)
        Session.Add("SubmitELIDs", str_SubmitTime2)
        Session.Add("SubmitFilterOn", False)
        Session.Add("TEReviewerPC", True)

        Me.MaintainScrollPositionOnPostBack = False
        Call fp_SaveDisplaySettings()

        ' Only for a single-employee range (From equals To and is not blank), and only when the
        ' view-by choice differs from the custom project label. Single quotes are doubled before
        ' the ID goes into the SQL text.
        If (cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") And txtFrom.Text.Trim = txtTo.Text.Trim And txtFrom.Text.Trim <> "") Then
            Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & txtFrom.Text.Trim.Replace("'", "''") & "';", Session("cnGlobal"))
        End If

        ' Response.Redirect ends the current response by default, so nothing after this line runs.
        Response.Redirect("../TimeExpense/SubmitForm.aspx?PSubmit=FrmReveiwer")

    End Sub
    Private Sub fp_GetReviewerSettings()

        ' The current index is passed along with the upper-cased user ID; whatever gf_GetSettings
        ' returns becomes the selected row-count option.
        Me.ddRows.SelectedIndex = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_REVIEWER", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)

    End Sub
    ''' <summary>
    ''' Builds the per-user string in this field order: view-by index, employee from, employee to,
    ''' date from, date to, an empty field, then ten checkbox flags. For view-by indexes 3, 4 and 6
    ''' only, six from/to slots follow.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Try
            Session("TERevViewByPC") = cmbViewBy.SelectedIndex
            Session("TERevEmpFromPC") = txtFrom.Text.Trim
            Session("TERevEmpToPC") = txtTo.Text.Trim
            ' CDate throws on unparsable date text; the Catch below swallows it, so nothing is
            ' written, but session keys assigned before the failure keep their new values.
            Session("TERevDateFromPC") = (gf_ConvertDateToString(CDate(txtDateFrom.Text).Day, CDate(txtDateFrom.Text).Month, CDate(txtDateFrom.Text).Year))
            Session("TERevDateToPC") = (gf_ConvertDateToString(CDate(txtDateTo.Text).Day, CDate(txtDateTo.Text).Month, CDate(txtDateTo.Text).Year))
            Dim ls_UserId As String = Session("gs_UserID").ToUpper
            Dim ls_Setting As String
            ' The integer is converted implicitly to a string, so it becomes the first
            ' comma-separated field.
            ls_Setting = CInt(Session("TERevViewByPC"))
            ls_Setting += "," & Session("TERevEmpFromPC")
            ls_Setting += "," & Session("TERevEmpToPC")
            ls_Setting += "," & Session("TERevDateFromPC")
            ls_Setting += "," & Session("TERevDateToPC")

            ' Combined with the leading comma on the next line, this leaves one empty field
            ' between the dates and the flags.
            ls_Setting += ","

            ' CInt of a Boolean gives -1 for True and 0 for False, so each flag is stored as -1 or
            ' 0.
            ls_Setting += "," & CInt(chkApprovedOnly.Checked)
            ls_Setting += "," & CInt(chkUnApprovedOnly.Checked)
            ls_Setting += "," & CInt(chkSubmittedOnly.Checked)
            ls_Setting += "," & CInt(chkUnSubmittedOnly.Checked)
            ls_Setting += "," & CInt(chkBilledOnly.Checked)
            ls_Setting += "," & CInt(chkUnBilledOnly.Checked)
            ls_Setting += "," & CInt(Chck_ShowBillableOnly.Checked)
            ls_Setting += "," & CInt(Chck_ShowNonBillableOnly.Checked)
            ls_Setting += "," & CInt(Chck_ShowTEntryOnly.Checked)
            ls_Setting += "," & CInt(Chck_ShowExpenseEntryOnly.Checked)

            ' Each view-by index puts cmbFrom/cmbTo into its own pair of the six slots and pads
            ' the rest with -1. With index 3, cmbFrom 2 and cmbTo 5, the string ends
            ' ",2,5,-1,-1,-1,-1".
            If cmbViewBy.SelectedIndex = 3 Then
                ls_Setting += "," & cmbFrom.SelectedIndex
                ls_Setting += "," & cmbTo.SelectedIndex
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & CInt(-1)
            End If

            If cmbViewBy.SelectedIndex = 4 Then
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & cmbFrom.SelectedIndex
                ls_Setting += "," & cmbTo.SelectedIndex
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & CInt(-1)
            End If

            If cmbViewBy.SelectedIndex = 6 Then
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & cmbFrom.SelectedIndex
                ls_Setting += "," & cmbTo.SelectedIndex
            End If


            ' Stored under the "TEREV_Setting" key for this user, the same upper-cased ID used
            ' when reading the row-count setting.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TEREV_Setting", ls_Setting, True, ls_UserId)

        Catch ex As Exception

        End Try


    End Sub

End Class
