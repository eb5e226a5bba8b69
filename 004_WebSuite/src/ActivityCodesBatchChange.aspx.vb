' Lets a user apply one set of field changes to several Activity records at once. On first load
' the page sets its labels, client-side handlers and drop-downs, and stores the selected activity
' IDs from the query string in ViewState. When Save is clicked, fp_ApplyBatchChange reads those
' IDs back and loads the matching Activity rows through an OleDbDataAdapter. It overwrites only
' the fields whose check box is ticked, logs each row, and writes all rows back with an UPDATE
' built by OleDbCommandBuilder.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

Public Class ActivityCodesBatchChange
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here

        'Checking Session Id with Page Session Id
        If Session.Item("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        'No of Decimal Places defined in Option
        txtDecPlaces.Value = CStr(Session("No_Decimals"))
        gp_AddGlobalClientVar(Page)

        ' Labels, handlers, combo contents and the ID list are set only on the first load and then
        ' carried across postbacks by ViewState.
        If IsPostBack = False Then
            fp_ApplyCustomLabels()
            fp_ControlAttributes()
            fp_FillAccountCombos()

            ' The AIDs query parameter must be present. Element 0 of the split is never used,
            ' because the update loop starts at index 1; for example "x" & Chr(254) & "A" &
            ' Chr(254) & "B" yields the IDs A and B.
            ViewState("SelectedActivityIDs") = Request.QueryString("AIDs").Split(Chr(254))

        End If

    End Sub

    Private Sub fp_ApplyCustomLabels()
        ' The & operator treats a missing session label as an empty string, so the title would
        ' then read " Batch Change".
        Page.Title = Session("Activity_CustomLabel") & " Batch Change"
        lblChangeActivity.Text = "Change " & Session("Activity_CustomLabel") & "(s):"
        cHkTax1.Text = CType(Session("AC_CustomLabel_1"), String)
        chkTax2.Text = CType(Session("AC_CustomLabel_2"), String)
        ChkTax3.Text = CType(Session("AC_CustomLabel_3"), String)
    End Sub

    Private Sub fp_FillAccountCombos()

        'Fill Class Combo
        gp_FillClassList(ddClassChange, False)
        ' Preselects the first class entry so the class list never starts with nothing selected.
        ddClassChange.SelectedIndex = 0
        'Get all account for the data table
        Dim l_str_SQL As String = ""

        l_str_SQL = ""
        l_str_SQL = l_str_SQL & "SELECT AccountList.AccountID as ID, AccountList.AccountName AS ActName, AccountTypeList.AccountTypeName AS ActType "
        l_str_SQL = l_str_SQL & "FROM AccountTypeList INNER JOIN AccountList ON AccountTypeList.AccountTypeID = AccountList.AccountTypeID "
        l_str_SQL = l_str_SQL & "ORDER BY AccountTypeList.AccountTypeName, AccountList.AccountName;"

        Dim l_dtt_DropDownData As DataTable
        Dim l_drow_NewBlankRow As DataRow = Nothing

        Try
            l_dtt_DropDownData = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), l_str_SQL, 1, 10, Session("MaximumRecords"), True)

            cmbChangeACTIncAccID.DataSource = l_dtt_DropDownData
            cmbChangeACTIncAccID.DataTextField = "ActName"
            cmbChangeACTIncAccID.DataValueField = "ID"

            ' The blank row is added after DataSource is set but before DataBind, so it binds as
            ' the first, empty item. Both combos share this table, so both get that blank entry.
            l_drow_NewBlankRow = l_dtt_DropDownData.NewRow
            l_dtt_DropDownData.Rows.InsertAt(l_drow_NewBlankRow, 0)

            cmbChangeACTIncAccID.DataBind()

            cmbChangeACTExpAccID.DataSource = l_dtt_DropDownData
            cmbChangeACTExpAccID.DataTextField = "ActName"
            cmbChangeACTExpAccID.DataValueField = "ID"

            cmbChangeACTExpAccID.DataBind()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            l_dtt_DropDownData = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Builds an IN list from the stored IDs, loads those Activity rows, changes each ticked field
    ''' on every row, then saves all rows in one adapter Update.
    ''' </summary>
    Private Sub fp_ApplyBatchChange()
        Dim l_str_SQL As String = String.Empty
        Dim l_odat_Activity As OleDbDataAdapter = Nothing
        Dim l_ocmd_add_QueryCommandBuilder As OleDbCommandBuilder
        Dim l_dtt_Activity As DataTable
        Dim l_int_Count As Int16 = 0
        Dim l_sb_sql As New System.Text.StringBuilder
        l_dtt_Activity = New DataTable

        Try

            l_sb_sql.Append("SELECT Activity.* FROM Activity WHERE ActivityID IN(")

            If ViewState("SelectedActivityIDs") IsNot Nothing Then
                ' Starts at 1 to skip the leading element produced by the Chr(254) split.
                For l_int_Count = 1 To CType(ViewState("SelectedActivityIDs"), Array).Length - 1
                    ' Each ID is URL-decoded, its single quotes are doubled and it is wrapped in
                    ' quotes, so O'Brien becomes 'O''Brien',.
                    l_sb_sql.Append("'" & Replace(Server.UrlDecode(ViewState("SelectedActivityIDs")(l_int_Count)).ToString(), "'", "''") & "',")
                Next
                ' Drops the trailing comma, so "IN('A','B'," becomes "IN('A','B')". With no IDs the
                ' list becomes "IN(NULL)", which matches no rows.
                If l_sb_sql.ToString().EndsWith(",") Then
                    l_sb_sql.Length -= 1
                Else
                    l_sb_sql.Append("NULL")
                End If
                l_str_SQL = l_sb_sql.ToString() & ")"
            End If

            l_odat_Activity = New OleDbDataAdapter(l_str_SQL, CType(Session("cnGlobal"), OleDbConnection))
            ' The builder derives the UPDATE from the SELECT. OverwriteChanges makes its WHERE
            ' clause match on the primary key only, so the key must be among the selected columns,
            ' which Activity.* includes. The brackets quote column names in the generated SQL.
            l_ocmd_add_QueryCommandBuilder = New OleDbCommandBuilder(l_odat_Activity)

            l_ocmd_add_QueryCommandBuilder.ConflictOption = ConflictOption.OverwriteChanges
            l_odat_Activity.SelectCommand.CommandText = l_str_SQL
            l_ocmd_add_QueryCommandBuilder.QuotePrefix = "["
            l_ocmd_add_QueryCommandBuilder.QuoteSuffix = "]"

            ' fill dataset

            l_odat_Activity.Fill(l_dtt_Activity)

            ' The input checks below run inside the row loop, so with zero matching rows nothing
            ' is checked and no alert is shown. After the first pass the boxes are already
            ' normalised.
            For l_int_Count = 0 To l_dtt_Activity.Rows.Count - 1

                'Format and validate rates tax and min hours

                If txTAx1.Text.ToString.Trim <> "" Then
                    ' Non-blank, non-numeric input is replaced with "0" rather than rejected, so a
                    ' ticked field then stores zero.
                    If Not IsNumeric(Trim(txTAx1.Text)) Then
                        txTAx1.Text = "0"
                    End If
                End If

                If Txtax2.Text.ToString.Trim <> "" Then
                    If Not IsNumeric(Trim(Txtax2.Text)) Then
                        Txtax2.Text = "0"
                    End If
                End If

                If txTax3.Text.ToString.Trim <> "" Then
                    If Not IsNumeric(Trim(txTax3.Text)) Then
                        txTax3.Text = "0"
                    End If
                End If

                If txtBillRate.Text.ToString.Trim <> "" Then
                    If Not IsNumeric(Trim(txtBillRate.Text)) Then
                        txtBillRate.Text = "0"
                    End If
                End If

                If txtCostRate.Text.ToString.Trim <> "" Then
                    If Not IsNumeric(Trim(txtCostRate.Text)) Then
                        txtCostRate.Text = "0"
                    End If
                End If

                If txtMinHrs.Text.ToString.Trim <> "" Then
                    If Not IsNumeric(Trim(txtMinHrs.Text)) Then
                        txtMinHrs.Text = "0"
                    End If
                End If

                ' Val stops at the first character it cannot read, so "1,000" compares here as 1
                ' while CDec later stores 1000. Exit Sub returns before Update, so no row is saved
                ' when either rate is over the limit, even rows already changed in the table.
                If Val(txtCostRate.Text.Trim) > 999999999999.9999 Then
                    Alert.Show("Value is too large to fit", "", False, "", Page.Title)
                    txtCostRate.Text = Format(0, "Currency")
                    Exit Sub
                End If


                If Val(txtBillRate.Text.Trim) > 999999999999.9999 Then
                    Alert.Show("Value is too large to fit", "", False, "", Page.Title)
                    txtBillRate.Text = Format(0, "Currency")
                    Exit Sub
                End If

                ' Each field is changed only when its check box is ticked and its text is not
                ' blank; unticked fields keep their stored values.
                If ChkAcDescription.Checked = True And Not (txtDesc.Text.Trim = "") Then
                    l_dtt_Activity.Rows(l_int_Count)("ActivityDescription") = txtDesc.Text
                End If
                If chkBillrate.Checked = True And Not (txtBillRate.Text.Trim = "") Then
                    l_dtt_Activity.Rows(l_int_Count)("AC_BillRate") = CDec(txtBillRate.Text)
                End If
                If chkCostRate.Checked = True And Not (txtCostRate.Text.Trim = "") Then
                    l_dtt_Activity.Rows(l_int_Count)("AC_CostRate") = CDec(txtCostRate.Text)
                End If
                If chkBill.Checked = True Then
                    ' CInt of a Boolean gives -1 for True and 0 for False, so a ticked billable
                    ' box stores -1.
                    l_dtt_Activity.Rows(l_int_Count)("ActivityBillable") = CInt(chkBill1.Checked)
                End If

                ' Set on every row whatever boxes are ticked, as universal time; this also marks
                ' every loaded row as modified, so each one is sent to the database.
                l_dtt_Activity.Rows(l_int_Count)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())

                If chkMinHrs.Checked = True And Not (txtMinHrs.Text.Trim = "") Then
                    l_dtt_Activity.Rows(l_int_Count)("AC_MinHours") = txtMinHrs.Text
                End If
                If cHkTax1.Checked = True And Not (txTAx1.Text.Trim = "") Then
                    ' Removes the decimal currency symbol and assigns the rest as text, so the
                    ' DataTable converts it to the column's type.
                    l_dtt_Activity.Rows(l_int_Count)("Tax1_Rate") = Replace(txTAx1.Text, gs_decCurrSym, "")
                End If
                If chkTax2.Checked = True And Not (Txtax2.Text.Trim = "") Then
                    l_dtt_Activity.Rows(l_int_Count)("Tax2_Rate") = Replace(Txtax2.Text, gs_decCurrSym, "")
                End If

                If ChkTax3.Checked = True And Not (txTax3.Text.Trim = "") Then
                    l_dtt_Activity.Rows(l_int_Count)("Tax3_Rate") = Replace(txTax3.Text, gs_decCurrSym, "")
                End If

                If chkInactive.Checked = True Then
                    l_dtt_Activity.Rows(l_int_Count)("IsInActive") = CInt(chkInactive1.Checked)
                End If
                If chkClassChange.Checked = True Then
                    ' An empty class selection stores Guid.Empty, not a null value.
                    If ddClassChange.SelectedValue = String.Empty Then
                        l_dtt_Activity.Rows(l_int_Count)("ClassID") = Guid.Empty
                    Else
                        l_dtt_Activity.Rows(l_int_Count)("ClassID") = ddClassChange.SelectedValue
                    End If
                End If

                ' The blank first item has index 0, so it passes the -1 test and its empty value
                ' is assigned when the box is ticked.
                If cmbChangeACTIncAccID.SelectedIndex <> -1 And chkIncAccIDActivity.Checked = True Then
                    l_dtt_Activity.Rows(l_int_Count)("IncomeAccountID") = cmbChangeACTIncAccID.SelectedItem.Value
                End If

                If cmbChangeACTExpAccID.SelectedIndex <> -1 And chkExpAccIDActivity.Checked = True Then
                    l_dtt_Activity.Rows(l_int_Count)("ExpenseAccountID") = cmbChangeACTExpAccID.SelectedItem.Value
                End If

                'Record the Transaction 
                WriteToEventLogFile(Session("gs_UserID").Trim.ToUpper & "~" & "Activity" & "~" & "Modify" & "~" & l_dtt_Activity.Rows(l_int_Count)("ActivityID") _
                                         , "Activity Batch Update", "Update", l_dtt_Activity.Rows(l_int_Count)("ActivityID"))
            Next
            ' The update command is taken from the builder only after all edits; Update then
            ' issues one UPDATE per modified row.
            l_odat_Activity.UpdateCommand = l_ocmd_add_QueryCommandBuilder.GetUpdateCommand
            l_odat_Activity.Update(l_dtt_Activity)

            ' Registered only when Update returns without an exception; any failure goes to
            ' gp_ExceptionHandler instead and no confirmation is shown.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodesBatchChange), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & "Changes applied successfully" & "','" & "MID" & "'); </script>")

            ' Reached only on the success path; on an exception the table is not disposed here.
            l_dtt_Activity.Dispose()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try


    End Sub

    ''' <summary>
    ''' Wires client-side handlers. The bill and cost rate boxes pass gs_DecimalPlacesForRates to
    ''' RatesEdited, while minimum hours and the tax boxes pass only their IDs.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/activity_batch_change.htm',false);return false;")
        txtBillRate.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtBillRate.Attributes.Add("onblur", "javascript:RatesEdited('txtBillRate','" & gs_DecimalPlacesForRates & "');")
        txtBillRate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        txtCostRate.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtCostRate.Attributes.Add("onblur", "javascript:RatesEdited('txtCostRate','" & gs_DecimalPlacesForRates & "');")
        txtCostRate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtMinHrs.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMinHrs.Attributes.Add("onblur", "javascript:RatesEdited('txtMinHrs');")
        txtMinHrs.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txTAx1.Attributes.Add("onfocus", "javascript:Focused(this)")
        txTAx1.Attributes.Add("onblur", "javascript:RatesEdited('txTAx1');")
        txTAx1.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        Txtax2.Attributes.Add("onfocus", "javascript:Focused(this)")
        Txtax2.Attributes.Add("onblur", "javascript:RatesEdited('Txtax2');")
        Txtax2.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txTax3.Attributes.Add("onfocus", "javascript:Focused(this)")
        txTax3.Attributes.Add("onblur", "javascript:RatesEdited('txTax3');")
        txTax3.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only where the markup wires it; it forwards to the save
    ''' path with Nothing arguments, which lnkSave_Click does not read.
    ''' </summary>
    Private Sub cmbSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        lnkSave_Click(Nothing, Nothing)
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click

        fp_ApplyBatchChange()

    End Sub

    ''' <summary>
    ''' Runs on every request, postbacks included, so the rate boxes' enabled state always follows
    ''' the current session access value. That value is implicitly converted to Boolean.
    ''' </summary>
    Private Sub ActivityCodesBatchChange_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
        txtBillRate.Enabled = Session("gi_AccesstoBRandCR")
        txtCostRate.Enabled = Session("gi_AccesstoBRandCR")
    End Sub

End Class
