Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web
Imports System.data.oledb
Imports System.Globalization
Partial Public Class Budget
    Inherits BasePage

    ''' <summary>
    ''' Checks that a value is a plain number before it is spliced into SQL text, and returns the
    ''' text itself rather than the parsed Double. For example, "2.50" passes and comes back as
    ''' "2.50", while "1,234.5" fails because NumberStyles.Float accepts a sign, a decimal point, an
    ''' exponent and surrounding white space but no thousands separator. The FormatException it
    ''' throws is caught by the save's Try, which shows the "could not be saved" alert.
    ''' </summary>
    Private Function fp_SqlNumber(ByVal av_Value As Object) As String
        ' The invariant culture keeps a Double argument formatted with a '.' decimal point
        ' whatever the server's culture is, so it matches the invariant parse below.
        Dim ls_Value As String = Convert.ToString(av_Value, CultureInfo.InvariantCulture)
        Dim ld_Value As Double
        ' A null argument converts to an empty string, and an empty string fails TryParse, so an
        ' empty field also raises the exception.
        If ls_Value Is Nothing OrElse Not Double.TryParse(ls_Value, NumberStyles.Float, CultureInfo.InvariantCulture, ld_Value) Then
            Throw New FormatException("Invalid numeric value.")
        End If
        ' Returning the validated text rather than ld_Value keeps the digits exactly as given,
        ' with no reformatting or rounding of the Double.
        Return ls_Value
    End Function

    ''' <summary>
    ''' Saves one new budget line from the form, as an activity row or an expense row depending on
    ''' Session("BudgetMode"). After the save it refills both grids and the total, then readies the
    ''' form for the next entry of the same kind. Every validation or save failure registers a modal
    ''' alert and exits before the grids are refreshed.
    ''' </summary>
    Private Sub fp_SaveActivityExpense()

        Dim ls_msg As String = ""
        Dim ls_ProjectID As String = ""

        ' Either an employee ID or an employee group is needed for both kinds of line. The check
        ' runs before fp_UpdateExistingBudget, so a failure here skips that call too.
        If Me.txtEmp.Text = "" And Me.ddEmpGroupId.SelectedValue = "" Then
            ls_msg = "You must enter a value for either " & Session("gs_Employee_CusLabels_0") & "ID or " & Session("gs_Employee_CusLabels_0") & " GroupID"
            ' RegisterClientScriptBlock keeps only the first block registered for a given type and
            ' key, so at most one "Alert Message" alert is emitted per request.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','" & ls_msg & "'); </script>")
            Exit Sub
        End If

        ' Runs whenever the employee check passes, before any mode or budget check.
        fp_UpdateExistingBudget()

        ' AndAlso binds tighter than OrElse, so this reads: a budget is selected, or the query
        ' string carries both ProjectToBudget=true and pType=Main.
        If Me.ddBudgetId.SelectedValue <> "" OrElse Request.QueryString("ProjectToBudget") IsNot Nothing AndAlso Request.QueryString("ProjectToBudget") = "true" AndAlso Request.QueryString("pType") IsNot Nothing AndAlso Request.QueryString("pType") = "Main" Then
            ' Despite its ld_ prefix this holds text: the current UTC time as formatted by
            ' MakeUSDATE, wrapped as a date literal for the SQL text.
            Dim ld_LastUpdated As String        ' Declare variable.
            ld_LastUpdated = mdlGProc.MakeUSDATE((System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())), True)

            ' SQL Server takes a quoted date string, while other providers get the #...# date
            ' literal used by Access SQL.
            If Session("gs_DataProvider").toUpper = "SQL" Then
                ld_LastUpdated = "'" & ld_LastUpdated & "'"
            Else
                ld_LastUpdated = "#" & ld_LastUpdated & "#"
            End If

            ' Added 11/02/2006 for adding % percent complete feature.
            If Me.txtDone.Text.Trim = "" Then       ' No value entered for % complete textbox.
            End If
            ' end of addition.

            Dim ls_Item As String
            ' Only the "New Activity" and "New Expense" modes insert anything. Any other mode
            ' falls through to the grid refresh with nothing saved.
            If Session("BudgetMode") = "New Activity" Then

                ' As with the employee check, an activity needs either an ID or an activity group.
                If Me.txtact.Text.Trim = "" And Me.ddAGID.SelectedValue = "" Then
                    ls_msg = "You must enter a value for either " & Session("Activity_CustomLabel") & "ID or " & Session("Activity_CustomLabel") & " GroupID"

                    Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','" & ls_msg & "'); </script>")
                    Exit Sub
                End If

                ' The activity branch validates the three custom fields against the types stored
                ' in ViewState under its activity keys. A False result exits without another alert
                ' from this method.
                If mdlGProc.gf_ValidateCustomFields(Me.TxtOther1, Me.TxtOther2, Me.TxtOther3, Me.ViewState("Other1TypeBudgetActivity"), Me.ViewState("Other2TypeBudgetActivity"), Me.ViewState("Other3TypeBudgetActivity"), Me.Page, False) = False Then
                    Exit Sub
                Else
                    ' A fresh GUID becomes the row key. It is written in braces into the SQL, and
                    ' stored without braces in Session("BAID") once the insert succeeds.
                    Dim g As Guid = Guid.NewGuid()
                    ls_Item = g.ToString()
                    ' Empty tax boxes become "0" so that fp_SqlNumber has a number to accept
                    ' instead of throwing on empty text.
                    If Me.txtTax1.Text = vbNullString Then
                        Me.txtTax1.Text = 0
                    End If
                    If Me.txtTax2.Text = vbNullString Then
                        Me.txtTax2.Text = 0
                    End If
                    If Me.txtTax3.Text = vbNullString Then
                        Me.txtTax3.Text = 0
                    End If
                    ' Empty hours and rates are stored as 0, as fp_UpdateBudgetActivity stores them: an
                    ' employee without rates leaves them empty, and the cost rate's box may be hidden.
                    If Me.txtHrs.Text.Trim = "" Then Me.txtHrs.Text = 0
                    If Me.txtRate.Text.Trim = "" Then Me.txtRate.Text = 0
                    If Me.TxtCostRate.Text.Trim = "" Then Me.TxtCostRate.Text = 0

                    ' In project-to-budget mode the row is attached to the project chosen in
                    ' ddCProjectID; otherwise it goes to the selected budget.
                    If Request.QueryString("ProjectToBudget") IsNot Nothing AndAlso Request.QueryString("ProjectToBudget") = "true" AndAlso Request.QueryString("pType") IsNot Nothing AndAlso Request.QueryString("pType") = "Main" Then
                        ls_ProjectID = Me.ddCProjectID.SelectedValue
                    Else
                        ls_ProjectID = Me.ddBudgetId.SelectedValue
                    End If

                    ' A failure in building the statement (a bad number) or in running it is
                    ' reported by the Catch below, and the method ends there.
                    Try
                        ' The two statements differ only in the PercentComplete column. With an
                        ' empty box the column is left out, because fp_SqlNumber would reject the
                        ' empty text.
                        If Me.txtDone.Text.Trim = "" Then ' Modified on 11/02/2006 for adding % percent complete feature (Original: If gotData = False Then)
                            ' Free-text values have each single quote doubled, while the
                            ' Other1–Other3 values have their quotes removed. Numbers pass through
                            ' gf_ConvertNumToUSDecimal and then fp_SqlNumber.
                            fs_SQL = "INSERT INTO BudgetActivity(BAID,BudgetID,EmployeeID,EGID,ActivityID,AGID,BADescription,BAHours,BARate,BACostRate,BATax1_Rate,BATax2_Rate,BATax3_Rate,Other1,Other2,Other3,LastUpdated,BAMemo) VALUES('{" _
                                     & ls_Item & "}','" & ls_ProjectID.Replace("'", "''") & "','" & Me.txtEmp.Text.Trim.Replace("'", "''") & "','" & Me.ddEmpGroupId.SelectedValue.Replace("'", "''") & "','" & Me.txtact.Text.Trim.Replace("'", "''") & "','" & Me.ddAGID.SelectedValue.Replace("'", "''") & "','" & Me.txtDesc.Text.Replace("'", "''") & "'," _
                                     & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtHrs.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtRate.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.TxtCostRate.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtTax1.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtTax2.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtTax3.Text)) & ",'" & Me.TxtOther1.Text.Replace("'", "") & "','" & Me.TxtOther2.Text.Replace("'", "") & "','" & Me.TxtOther3.Text.Replace("'", "") & "'," & ld_LastUpdated & ",'" & IIf(Me.txtBudget_ItemMemo.Text.Trim = "", DBNull.Value, gf_CleanString(Me.txtBudget_ItemMemo.Text.Trim)) & "')"
                        Else
                            fs_SQL = "INSERT INTO BudgetActivity(BAID,BudgetID,EmployeeID,EGID,ActivityID,AGID,BADescription,BAHours,BARate,BACostRate,BATax1_Rate,BATax2_Rate,BATax3_Rate,Other1,Other2,Other3,LastUpdated,PercentComplete,BAMemo) VALUES('{" _
                                    & ls_Item & "}','" & ls_ProjectID.Replace("'", "''") & "','" & Me.txtEmp.Text.Trim.Replace("'", "''") & "','" & Me.ddEmpGroupId.SelectedValue.Replace("'", "''") & "','" & Me.txtact.Text.Trim.Replace("'", "''") & "','" & Me.ddAGID.SelectedValue.Replace("'", "''") & "','" & Me.txtDesc.Text.Replace("'", "''") & "'," _
                                    & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtHrs.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtRate.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.TxtCostRate.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtTax1.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtTax2.Text)) & "," & fp_SqlNumber(gf_ConvertNumToUSDecimal(Me.txtTax3.Text)) & ",'" & Me.TxtOther1.Text.Replace("'", "") & "','" & Me.TxtOther2.Text.Replace("'", "") & "','" & Me.TxtOther3.Text.Replace("'", "") & "'," & ld_LastUpdated & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtDone.Text)) & ",'" & IIf(Me.txtBudget_ItemMemo.Text.Trim = "", DBNull.Value, gf_CleanString(Me.txtBudget_ItemMemo.Text.Trim)) & "')"
                        End If

                        ' The statement runs on the connection held in Session("cnGlobal").
                        mdlGDataAccess.gf_ExecuteQuery(Session("cnGlobal"), fs_SQL)
                        ' This is reached only if the insert returned without an exception, so
                        ' Session("BAID") always names a row that was written.
                        Session("BAID") = ls_Item

                        ' end of modification
                        Try
                            ' Logging has its own empty Catch, so a logging failure never turns a
                            ' saved row into a reported save failure.
                            Dim as_User As String = Session("gs_UserID").ToString()
                            Dim as_Table As String = "Budget"
                            Dim as_Action As String = "New"
                            'Write to Eventlog file
                            mdlGProc.WriteToEventLogFile(as_User, as_Table, as_Action, Me.ddBudgetId.SelectedValue.Trim & " " & Me.txtact.Text.Trim & " " & Me.ddAGID.SelectedValue.Trim)
                        Catch ex As Exception

                        End Try

                    Catch ex As Exception
                        ' The alert uses the activity label, and the Exit Sub skips the grid
                        ' refresh and form reset.
                        ls_msg = "The " & Session("Activity_CustomLabel") & " could not be saved. Please check the values entered."
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','" & ls_msg & "'); </script>")
                        Exit Sub
                    Finally
                    End Try
                    ' These button states are read at the end of the method, where btnService
                    ' being enabled leads to fp_AddActivity, so the next entry is another
                    ' activity.
                    Me.btnService.Enabled = True
                    Me.btnExpense.Enabled = False

                End If

            ElseIf Session("BudgetMode") = "New Expense" Then
                ' Set before validation, so that after a successful save the final step takes the
                ' fp_AddExpense path.
                Me.btnService.Enabled = False
                Me.btnExpense.Enabled = True
                ' An expense needs either an expense ID or an expense group.
                If Me.txtExp.Text.Trim = "" And Me.ddXGID.SelectedValue = "" Then
                    ls_msg = "You must enter a value for either " & Session("EC_CustomLabel") & "ID or " & Session("EC_CustomLabel") & " GroupID"

                    Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','" & ls_msg & "'); </script>")
                    Exit Sub
                End If

                ' Same as the activity check, but using the ViewState types stored for expenses.
                If mdlGProc.gf_ValidateCustomFields(Me.TxtOther1, Me.TxtOther2, Me.TxtOther3, Me.ViewState("Other1TypeBudgetExpense"), Me.ViewState("Other2TypeBudgetExpense"), Me.ViewState("Other3TypeBudgetExpense"), Me.Page, False) = False Then
                    Exit Sub
                Else
                    ' This GUID becomes the expense row key, stored in Session("BEID") after the
                    ' insert.
                    Dim g As Guid = Guid.NewGuid()
                    ls_Item = g.ToString()
                    ' Here the zero-defaulting sits inside the Try, unlike in the activity branch,
                    ' though a default of "0" cannot fail.
                    Try
                        ' Units, cost and markup default to "0" when empty, for the same reason as
                        ' the taxes.
                        If Me.txtUnit.Text = vbNullString Then
                            Me.txtUnit.Text = 0
                        End If
                        If Me.txtCost.Text = vbNullString Then
                            Me.txtCost.Text = 0
                        End If
                        If Me.txtMU.Text = vbNullString Then
                            Me.txtMU.Text = 0
                        End If

                        If Me.txtTax1.Text = vbNullString Then
                            Me.txtTax1.Text = 0
                        End If
                        If Me.txtTax2.Text = vbNullString Then
                            Me.txtTax2.Text = 0
                        End If
                        If Me.txtTax3.Text = vbNullString Then
                            Me.txtTax3.Text = 0
                        End If

                        ' The project is chosen the same way as for activities.
                        If Request.QueryString("ProjectToBudget") IsNot Nothing AndAlso Request.QueryString("ProjectToBudget") = "true" AndAlso Request.QueryString("pType") IsNot Nothing AndAlso Request.QueryString("pType") = "Main" Then
                            ls_ProjectID = Me.ddCProjectID.SelectedValue
                        Else
                            ls_ProjectID = Me.ddBudgetId.SelectedValue
                        End If

                        ' Added on 11/02/2006 for adding % percent complete feature (Original: If gotData = False Then)
                        If Me.txtDone.Text.Trim = "" Then
                            ' The expense statement mirrors the activity one, with units, amount
                            ' and markup in place of hours and rates, and again leaves out
                            ' PercentComplete when that box is empty.
                            fs_SQL = "INSERT INTO BudgetExpense(BEID,BudgetID,EmployeeID,EGID,ExpID,XGID,BEDescription,BEUnits,BEAmt,BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate,Other1,Other2,Other3,LastUpdated,BEMemo) VALUES('{" _
                                        & ls_Item & "}','" & ls_ProjectID.Replace("'", "''") & "','" & Me.txtEmp.Text.Trim.Replace("'", "''") & "','" & Me.ddEmpGroupId.SelectedValue.Replace("'", "''") & "','" & Me.txtExp.Text.Trim.Replace("'", "''") & "','" & Me.ddXGID.SelectedValue.Replace("'", "''") & "','" & Me.txtDesc.Text.Replace("'", "''") & "'," _
                                        & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtUnit.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtCost.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtMU.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtTax1.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtTax2.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtTax3.Text)) & ",'" & Me.TxtOther1.Text.Replace("'", "") & "','" & Me.TxtOther2.Text.Replace("'", "") & "','" & Me.TxtOther3.Text.Replace("'", "") & "'," & ld_LastUpdated & ",'" & IIf(Me.txtBudget_ItemMemo.Text.Trim = "", DBNull.Value, gf_CleanString(Me.txtBudget_ItemMemo.Text.Trim)) & "')"
                        Else
                            fs_SQL = "INSERT INTO BudgetExpense(BEID,BudgetID,EmployeeID,EGID,ExpID,XGID,BEDescription,BEUnits,BEAmt,BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate,Other1,Other2,Other3,LastUpdated,PercentComplete,BEMemo) VALUES('{" _
                                        & ls_Item & "}','" & ls_ProjectID.Replace("'", "''") & "','" & Me.txtEmp.Text.Trim.Replace("'", "''") & "','" & Me.ddEmpGroupId.SelectedValue.Replace("'", "''") & "','" & Me.txtExp.Text.Trim.Replace("'", "''") & "','" & Me.ddXGID.SelectedValue.Replace("'", "''") & "','" & Me.txtDesc.Text.Replace("'", "''") & "'," _
                                        & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtUnit.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtCost.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtMU.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtTax1.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtTax2.Text)) & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtTax3.Text)) & ",'" & Me.TxtOther1.Text.Replace("'", "") & "','" & Me.TxtOther2.Text.Replace("'", "") & "','" & Me.TxtOther3.Text.Replace("'", "") & "'," & ld_LastUpdated & "," & fp_SqlNumber(mdlGProc.gf_ConvertNumToUSDecimal(Me.txtDone.Text)) & ",'" & IIf(Me.txtBudget_ItemMemo.Text.Trim = "", DBNull.Value, gf_CleanString(Me.txtBudget_ItemMemo.Text.Trim)) & "')"
                        End If
                        ' The insert and the Session("BEID") assignment follow the same order and
                        ' guarantee as the activity branch.
                        mdlGDataAccess.gf_ExecuteQuery(Session("cnGlobal"), fs_SQL)
                        Session("BEID") = ls_Item
                        ' end of addition.

                        ' Added 02/09/2008 for eventlog for new budget expense
                        Try
                            ' An expense event is logged under the same "Budget"/"New" pair, with
                            ' its ID and group in the detail text.
                            Dim as_User As String = Session("gs_UserID").ToString()
                            Dim as_Table As String = "Budget"
                            Dim as_Action As String = "New"
                            'Write to Eventlog file
                            mdlGProc.WriteToEventLogFile(as_User, as_Table, as_Action, Me.ddBudgetId.SelectedValue.Trim & " " & Me.txtExp.Text.Trim & " " & Me.ddXGID.SelectedValue.Trim)
                        Catch ex As Exception

                        End Try

                    Catch ex As Exception
                        ' Reports the failure with the expense label, and the Exit Sub leaves the
                        ' grids as they were.
                        ls_msg = "The " & Session("EC_CustomLabel") & " could not be saved. Please check the values entered."
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','" & ls_msg & "'); </script>")
                        Exit Sub
                    Finally
                    End Try

                End If
            End If
        Else
            If Not ((Request.QueryString("ProjectToBudget") IsNot Nothing AndAlso Request.QueryString("ProjectToBudget") = "true" AndAlso Request.QueryString("pType") IsNot Nothing AndAlso Request.QueryString("pType") = "Main")) Then
                ls_msg = "You can not add " & Session("Activity_CustomLabel") & " without " & Session("Budget_CustomLabel") & "ID"
                Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','" & ls_msg & "'); </script>")
            End If
        End If

        ' Paging and selection are reset before each refill, so the new row's list starts on page
        ' one with nothing selected.
        Me.gridService.CurrentPageIndex = 0
        Me.gridService.SelectedIndex = -1
        fp_FillServiceGrid()

        Me.GridExpense.CurrentPageIndex = 0
        Me.GridExpense.SelectedIndex = -1
        fp_FillExpenseGrid()

        ' Read after both grid fills, and summed across labour, miscellaneous and expense.
        Dim ld_Total As Double = totalLab + totalMisc + totalExp
        ' The "currency" format follows the current culture; under en-US, 1234.5 shows as
        ' "$1,234.50".
        Me.txtTotal.Text = Format(ld_Total, "currency")

        ' Save is disabled until the form is used again.
        Me.lnkSave.Enabled = False
        ' Chooses the blank form for the next entry from the button state set by the save branch.
        If Me.btnService.Enabled = True Then
            fp_AddActivity()
        Else
            fp_AddExpense()
        End If
        ' Runs last, once the button states and the add-form choice are settled.
        HideShowCombos()
    End Sub


End Class
