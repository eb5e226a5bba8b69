' Relabels the budget page's links, labels and grid headers with custom captions kept in session,
' and loads the captions and data types of the three "Other" custom fields from the CustomLabel
' table into ViewState. fp_BudgetCustomLabel applies the session captions, then calls the activity
' and expense loaders, and only after that copies the loaded captions onto the Lbl1Other labels,
' so the loaders must run first. fp_OnTextChangeCheckCustomFieldsFromActivity_Expense fills the
' three Other text boxes from a caller-supplied query, checking each typed value against the type
' stored for the given table. HideShowCombos switches the entry controls between the budget-level
' view and the activity or expense view.
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.Page
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Partial Public Class Budget
    Inherits BasePage


    


#Region " Procedures "

    ''' <summary>
    ''' Each caption is applied only when its session value is non-empty, so controls keep their
    ''' design-time text for any label left blank.
    ''' </summary>
    Private Sub fp_BudgetCustomLabel()

        ' Appending "" turns a missing session key (Nothing) into an empty string, so a missing
        ' key and a blank caption are treated the same.
        If Session("Budget_CustomLabel") & "" <> "" Then
            lblBudgetID.Text = Session("Budget_CustomLabel") & " ID:"


            'Tool Tip
            lnkNew.ToolTip = "Create new " & Session("Budget_CustomLabel")
            lnkDelete.ToolTip = "Delete selected " & Session("Budget_CustomLabel") & " item"
            lnkDeleteBudget.ToolTip = "Delete " & Session("Budget_CustomLabel")
            lnkUpdate.ToolTip = "Update " & Session("Budget_CustomLabel")
            lnkCreateEst.ToolTip = "Convert current " & Session("Budget_CustomLabel") & " to estimate"
            ' A custom estimate caption replaces the generic word "estimate" in the tooltip set
            ' just above.
            If Session("Estimate_CustomLabel") & "" <> "" Then
                lnkCreateEst.ToolTip = "Convert current " & Session("Budget_CustomLabel") & " to " & Session("Estimate_CustomLabel")
            End If

            lnkPrintBud.ToolTip = "Print " & Session("Budget_CustomLabel") & " reports"
            lnkAssign.ToolTip = "Assign " & Session("Budget_CustomLabel") & ""
        End If

        If Session("Estimate_CustomLabel") & "" <> "" Then
            ' Left keeps at most 10 characters of the caption before the ellipsis; a caption of
            ' "Proposal" gives "Show Proposal...".
            lnkbtnshowEst.Text = "Show " & Left(Session("Estimate_CustomLabel"), 10) & "..."
        End If

        If Session("Budget_CustomLabel") & "" <> "" Then
            ' Left is applied after "Del " is prepended, so the caption itself contributes at most
            ' 6 characters, e.g. "Forecast" gives "Del Foreca".
            lnkDeleteBudget.Text = Left("Del " & Session("Budget_CustomLabel"), 10)
        End If

        If Session("Budget_CustomLabel") & "" <> "" Then
            lnkNew.Text = Left("New " & Session("Budget_CustomLabel"), 10)
        End If

        If Session("gs_Employee_CusLabels_0") & "" <> "" Then
            Label13.Text = Session("gs_Employee_CusLabels_0") & ":"
            Label14.Text = Session("gs_Employee_CusLabels_0") & " Group:"
        End If

        If Session("Activity_CustomLabel") & "" <> "" Then
            lblAC.Text = Session("Activity_CustomLabel") & ":"

            lblAGID.Text = Left(Session("Activity_CustomLabel"), 10) & " Group"
            ' Headers are set by column position, so columns 4 and 5 of gridService must stay the
            ' activity and activity group columns.
            gridService.Columns(4).HeaderText = Session("Activity_CustomLabel")
            gridService.Columns(5).HeaderText = Session("Activity_CustomLabel") & " Group"

            lnkAddExpenseCumulative.ToolTip = "Add new " & Session("Activity_CustomLabel")
            lnkAddExpenseCumulative.Text = "Add " & Session("Activity_CustomLabel")
        End If

        If Session("EC_CustomLabel") & "" <> "" Then
            lblEC.Text = Session("EC_CustomLabel") & ":"

            lblXGID.Text = Session("EC_CustomLabel") & " Group:"
            GridExpense.Columns(4).HeaderText = Session("EC_CustomLabel")
            GridExpense.Columns(5).HeaderText = Session("EC_CustomLabel") & " Group"

            Label2.Text = Session("EC_CustomLabel") & " Total:"

            btnExpense.Text = IIf(Session("EC_CustomLabel") = "Expense", "Expenses", Session("EC_CustomLabel") & "")
            ' The button text ends up as at most 11 characters of the caption; the full caption
            ' remains available in the tooltip.
            btnExpense.Text = Left(Session("EC_CustomLabel"), 11)
            btnExpense.ToolTip = Session("EC_CustomLabel")


            ' These assignments run after the activity block, so when both captions exist the
            ' expense wording is what the add link shows.
            lnkAddExpenseCumulative.ToolTip = "Add new " & Session("EC_CustomLabel")
            lnkAddExpenseCumulative.Text = "Add " & Session("EC_CustomLabel")

        End If

        ' The save tooltip changes only when both the activity and the expense caption are
        ' present.
        If Session("Activity_CustomLabel") & "" <> "" And Session("EC_CustomLabel") & "" <> "" Then
            lnkSave.ToolTip = "Save new " & Session("Activity_CustomLabel") & "/" & Session("EC_CustomLabel")
        End If

        If Session("VNDRCustonLabel") & "" <> "" Then
            chkShowVendors.Text = "Show " & Session("VNDRCustonLabel") & "s"
        End If

        ' These calls fill the ViewState keys read just below; without them the Lbl1Other labels
        ' would keep their current text.
        fp_GetBudgetCustomTypesActivity()
        fp_GetBudgetCustomTypesExpense()

        ' When the ViewState key is missing, the label's current text is kept; the colon is then
        ' appended in either case.
        Lbl1Other1.Text = IIf(IsNothing(ViewState("BudgetActivity_CustomLabel_Other1")), Lbl1Other1.Text, ViewState("BudgetActivity_CustomLabel_Other1"))
        Lbl1Other1.Text &= ":"
        Lbl1Other2.Text = IIf(IsNothing(ViewState("BudgetActivity_CustomLabel_Other2")), Lbl1Other2.Text, ViewState("BudgetActivity_CustomLabel_Other2"))
        Lbl1Other2.Text &= ":"
        Lbl1Other3.Text = IIf(IsNothing(ViewState("BudgetActivity_CustomLabel_Other3")), Lbl1Other3.Text, ViewState("BudgetActivity_CustomLabel_Other3"))
        Lbl1Other3.Text &= ":"

    End Sub
    ''' <summary>
    ''' Defaults are written before the query, so a field with no CustomLabel row, or a failed
    ''' query, leaves the caption "CustomN" and the type "String".
    ''' </summary>
    Private Sub fp_GetBudgetCustomTypesActivity()

        Dim drReader As IDataReader = Nothing
        Dim strSQL As String = String.Empty

        ViewState("BudgetActivity_CustomLabel_Other1") = "Custom1"
        ViewState("BudgetActivity_CustomLabel_Other2") = "Custom2"
        ViewState("BudgetActivity_CustomLabel_Other3") = "Custom3"

        'default types
        ViewState("Other1TypeBudgetActivity") = "String"
        ViewState("Other2TypeBudgetActivity") = "String"
        ViewState("Other3TypeBudgetActivity") = "String"

        strSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Budget'"

        Try

            drReader = gf_ExecuteReader(strSQL, CType(Session("cnGlobal"), OleDbConnection))

            While drReader.Read()
                ' Field names are compared in upper case, so "other1" also matches; rows for any
                ' other field name are ignored, and if a name repeats, the last row read wins.
                Select Case CType(drReader("cFieldName"), String).ToUpper
                    Case "OTHER1"
                        ' A null caption keeps the default, but a null type becomes an empty
                        ' string, which the text-change method treats like "String".
                        If Not IsDBNull(drReader("cFieldCaption")) Then ViewState("BudgetActivity_CustomLabel_Other1") = drReader("cFieldCaption")
                        ViewState("Other1TypeBudgetActivity") = drReader("cFieldType") & ""
                    Case "OTHER2"
                        If Not IsDBNull(drReader("cFieldCaption")) Then ViewState("BudgetActivity_CustomLabel_Other2") = drReader("cFieldCaption")
                        ViewState("Other2TypeBudgetActivity") = drReader("cFieldType") & ""
                    Case "OTHER3"
                        If Not IsDBNull(drReader("cFieldCaption")) Then ViewState("BudgetActivity_CustomLabel_Other3") = drReader("cFieldCaption")
                        ViewState("Other3TypeBudgetActivity") = drReader("cFieldType") & ""
                End Select
            End While

        Catch ex As Exception
            ' Errors go to the shared handler without rethrowing, so page rendering continues
            ' using whatever values were set before the failure.
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' Runs on both success and failure, so the reader is closed even when Read or a column
            ' cast throws.
            gp_CloseReader(drReader)
            strSQL = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Reads the same CustomLabel rows as the activity loader but stores only the field types,
    ''' under separate expense keys; captions are not taken here.
    ''' </summary>
    Private Sub fp_GetBudgetCustomTypesExpense()

        Dim drReader As IDataReader = Nothing
        Dim cmdToExecute As OleDbCommand = Nothing
        Dim strSQL As String = String.Empty

        'default types
        ViewState("Other1TypeBudgetExpense") = "String"
        ViewState("Other2TypeBudgetExpense") = "String"
        ViewState("Other3TypeBudgetExpense") = "String"

        strSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Budget'"

        Try

            drReader = gf_ExecuteReader(strSQL, CType(Session("cnGlobal"), OleDbConnection))

            While drReader.Read()

                Select Case CType(drReader("cFieldName"), String).ToUpper
                    Case "OTHER1"
                        ViewState("Other1TypeBudgetExpense") = drReader("cFieldType") & ""
                    Case "OTHER2"
                        ViewState("Other2TypeBudgetExpense") = drReader("cFieldType") & ""
                    Case "OTHER3"
                        ViewState("Other3TypeBudgetExpense") = drReader("cFieldType") & ""
                End Select
            End While

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(drReader)
            strSQL = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' The caller's SQL must return columns named Other1, Other2 and Other3; each row read
    ''' overwrites the text boxes, so with several rows the last row is what remains.
    ''' </summary>
    Protected Sub fp_OnTextChangeCheckCustomFieldsFromActivity_Expense(ByVal sSQL As String,
                                                                               ByVal Other1Type As String,
                                                                               ByVal Other2Type As String,
                                                                               ByVal Other3Type As String,
                                                                               ByVal str_cTablename As String)

        Dim drReader As IDataReader = Nothing
        ' Single quotes are doubled so the table name can sit inside the SQL string literals
        ' below, e.g. O'Brien becomes O''Brien.
        str_cTablename = Replace(str_cTablename, "'", "''")
        Try
            drReader = gf_ExecuteReader(sSQL, CType(Session("cnGlobal"), OleDbConnection))
            While drReader.Read()

                ' For "String", "Text" or an empty type, the value is copied directly; a type not
                ' listed here leaves the text box unchanged.
                Select Case Other1Type
                    Case "String", "Text", ""
                        TxtOther1.Text = drReader("Other1") & ""
                    Case "Numeric"
                        ' Typed cases run a query per field for each row and show the value only
                        ' if CustomLabel records the same type for this table; for example, an
                        ' expected "Date" where the table says "Numeric" blanks the box.
                        TxtOther1.Text = IIf((gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other1'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Numeric"), drReader("Other1") & "", "")
                    Case "Date"
                        TxtOther1.Text = IIf((gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other1'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Date"), drReader("Other1") & "", "")
                    Case "Currency"
                        TxtOther1.Text = IIf((gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other1'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Currency"), drReader("Other1") & "", "")
                End Select
                ' Same type check as Other1, applied to the second custom field.
                Select Case Other2Type
                    Case "String", "Text", ""
                        TxtOther2.Text = drReader("Other2") & ""
                    Case "Numeric"
                        TxtOther2.Text = IIf((gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other2'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Numeric"), drReader("Other2") & "", "")
                    Case "Date"
                        TxtOther2.Text = IIf((gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other2'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Date"), drReader("Other2") & "", "")
                    Case "Currency"
                        TxtOther2.Text = IIf((gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other2'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Currency"), drReader("Other2") & "", "")
                End Select
                ' Same type check as Other1, applied to the third custom field.
                Select Case Other3Type
                    Case "String", "Text", ""
                        TxtOther3.Text = drReader("Other3") & ""
                    Case "Numeric"
                        TxtOther3.Text = IIf((gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other3'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Numeric"), drReader("Other3") & "", "")
                    Case "Date"
                        TxtOther3.Text = IIf((gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other3'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Date"), drReader("Other3") & "", "")
                    Case "Currency"
                        TxtOther3.Text = IIf((gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other3'", CType(Session("cnGlobal"), OleDbConnection)).ToString = "Currency"), drReader("Other3") & "", "")

                End Select
            End While
        Catch ex As Exception
            ' A failed query or a missing Other column ends the loop; text boxes already filled
            ' keep their values.
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(drReader)
            sSQL = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Controls outside the branch taken are not reset here, so a control hidden or shown earlier
    ''' keeps that state.
    ''' </summary>
    Private Sub HideShowCombos()
        ' A visible imgBudget marks the budget-level view, where employee, activity and expense
        ' selectors are all hidden.
        If imgBudget.Visible = True Then
            txtEmp.Visible = False
            ddEmpGroupId.Visible = False
            txtact.Visible = False
            lnkactList.Visible = False
            ddAGID.Visible = False

            txtExp.Visible = False
            lnkExpList.Visible = False
            ddXGID.Visible = False
        Else
            txtEmp.Visible = True
            ddEmpGroupId.Visible = True
            ' Only the exact modes "New Activity" and "Edit Activity" show the activity controls;
            ' every other mode, including an empty one, shows the expense controls.
            If (Session("BudgetMode") = "New Activity" OrElse Session("BudgetMode") = "Edit Activity") Then
                txtact.Visible = True
                lnkactList.Visible = True
                ddAGID.Visible = True
            Else
                txtExp.Visible = True
                lnkExpList.Visible = True
                ddXGID.Visible = True
            End If


        End If
    End Sub

#End Region

End Class
