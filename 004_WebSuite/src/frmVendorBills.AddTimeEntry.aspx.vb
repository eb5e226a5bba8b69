#Region "Imports "
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Web.Mail
#End Region 'Imports 

Partial Public Class frmVendorBills
    Inherits BasePage

#Region " Add & Update TGrid Data "

    ''' <summary>
    ''' Saves the vendor bill line being edited as a TimeEntry row: it updates the entry already
    ''' linked to the selected bill line, or inserts a new one. It refuses when the selected row is
    ''' billed, or when the user may not update and the page is not in new mode. Session GUIDs and
    ''' the typed project and activity are turned into provider-specific SQL text first. A scalar
    ''' lookup on VendorBillID then picks the path: a hand-built UPDATE statement, with separate JET
    ''' and non-JET variants, or a DataRow inserted through an OleDbCommandBuilder. Only the insert
    ''' path refreshes the previous-bill grid and closes the edit panel.
    ''' </summary>
    Private Sub fp_AddNew2TE(Optional ByVal lb_IsEntryBilled As Boolean = False)
        Try
            'Is the For Record Billed ? Then Delete the record & add a new record with Orig Date.
            'Dont delete bill 
            If gridVendorBillsItems.SelectedIndex <> -1 Then
                ' A billed entry is never edited in place. The selection is cleared first, so
                ' btnAdd_Click runs with no selected row, and this method stops.
                If lb_IsEntryBilled = True Then
                    gridVendorBillsItems.SelectedIndex = -1
                    btnAdd_Click(Nothing, Nothing)
                    Exit Sub
                End If
            End If

            ' The block applies only when the update permission flag is False and the page is not
            ' in new mode, so a user without update rights can still save while creating.
            If Session("giVB_AllowUpdate") = False AndAlso Not (Session("NewMode") = True) Then
                ' Registers a client-side modal alert under a fixed key and hides the edit panel,
                ' so nothing is written.
                Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','You do not have  permission to Update Record, Please contact your System Administrator.'); </script>")
                HideControls("Hide Edit Panel")
                Exit Sub
            End If
            '-----------------------------------------------------------------------------
            Dim lr_row As DataRow
            Dim lt_Table As DataTable
            Dim lda_adapter As OleDbDataAdapter
            Dim lcb_Builder As OleDbCommandBuilder
            Dim ls_Sql As String = ""
            ' Declared but never read; the branch below is chosen by ls_strTimeRate instead.
            Dim lb_TERecordExists As Boolean = False
            Dim ls_prevTEID As String
            Dim ls_prevRowID As String
            ' Activity ID of the selected grid row, read from cell 4. The update path compares it
            ' with txtActivity to decide whether activity-derived columns (taxes, Other fields,
            ' accounts, classification) must be refreshed.
            Dim ls_actID As String = ""
            Dim ls_strTimeRate As String = ""
            Dim ls_ApprovalStatus As String
            Dim ls_EmpAutoApprove As String
            ' Filled by the rate lookup. When it is non-empty it is used as the classification
            ' ahead of gf_GetClassification, unless the user typed one.
            Dim lLoadClassification As String = ""
            Dim lLoadIncomeAccount As String = ""
            Dim lLoadExpenseAccount As String = ""
            Dim ls_RateActID As String = ""
            ' ClassID for the insert path; ls_After_ClassID plays the same role on the update
            ' path.
            Dim ls_ClassID As String = String.Empty
            Dim ls_After_ClassID As String = String.Empty

            ' Both raw GUIDs are captured before the block below rewrites the same session keys in
            ' place. ls_prevRowID, the bill line's ID, decides insert or update; an empty value
            ' forces the insert path.
            ls_prevRowID = gf_IsGuidMalformed(Session("ls_GridVBGuid"))
            ls_prevTEID = gf_IsGuidMalformed(Session("ls_GridGuid"))

            ' Rewrites the session GUIDs into literals for the provider in use, and only when a
            ' bill line GUID is present. For GUID abc, JET gives " {abc} " and "{abc}"; any other
            ' provider gives "'abc' " and "'{abc}' ". The UPDATE's WHERE clause later depends on
            ' these exact shapes.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                If Not Session("ls_GridVBGuid") Is Nothing AndAlso Session("ls_GridVBGuid") <> "" Then
                    Session("ls_GridVBGuid") = " {" & Session("ls_GridVBGuid").ToString & "} "
                    If Not Session("ls_GridGuid") Is Nothing Then
                        Session("ls_GridGuid") = "{" & Session("ls_GridGuid").ToString & "}"
                    End If
                End If
            Else
                If Not Session("ls_GridVBGuid") Is Nothing AndAlso Session("ls_GridVBGuid") <> "" Then
                    Session("ls_GridVBGuid") = "'" & Session("ls_GridVBGuid").ToString & "' "
                    If Not Session("ls_GridGuid") Is Nothing Then
                        Session("ls_GridGuid") = "'{" & Session("ls_GridGuid").ToString & "}' "
                    End If
                End If
            End If

            'Get Project AutoApprove Status.
            ls_ApprovalStatus = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT AutoApproveTE FROM Project WHERE ProjectID='" & gf_CleanString(txtProj.Text) & "';", Session("cnGlobal"))

            ' Strips the display suffix that the picker appends, so only the ID is stored. For
            ' example, "ACT1|.Consulting" becomes "ACT1". A marker at position 0 is left alone,
            ' because IndexOf must be greater than 0.
            If txtActivity.Text.Length > 0 And txtActivity.Text.IndexOf("|.") > 0 Then
                txtActivity.Text = txtActivity.Text.Substring(0, txtActivity.Text.IndexOf("|."))
            End If
            ' The project marker carries spaces on both sides: "P100 |. Main Office" becomes
            ' "P100".
            If txtProj.Text.Length > 0 And txtProj.Text.IndexOf(" |. ") > 0 Then
                txtProj.Text = txtProj.Text.Substring(0, txtProj.Text.IndexOf(" |. "))
            End If

            ' ls_VBdate is page-level state rather than a local. It holds the raw date text here,
            ' and the insert path later parses it with CDate.
            ls_VBdate = txtDate.Text.Trim


            ' Looks for a TimeEntry already tied to this bill line. This check tests for "SQL",
            ' while the quoting above tests for "JET". So for GUID X, SQL Server gets '{X}' and
            ' every other provider gets the escape form {guid {X}}.
            If ls_prevRowID <> "" Then
                ls_Sql = "SELECT TEID from TimeEntry WHERE VendorBillID="
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_Sql = ls_Sql & "'{" & ls_prevRowID & "}';"
                Else
                    ls_Sql = ls_Sql & "{guid {" & ls_prevRowID & "}};"
                End If
                ' Despite its name, this variable holds the linked TEID, or an empty string when
                ' none exists. Its emptiness chooses between UPDATE and INSERT below.
                ls_strTimeRate = mdlGDataAccess.gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))


                If ls_strTimeRate.Trim <> "" Then
                    ls_Sql = "SELECT * FROM TimeEntry WHERE VendorBillID="
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_Sql = ls_Sql & "'{" & ls_prevRowID & "}';"
                    Else
                        ls_Sql = ls_Sql & "{guid {" & ls_prevRowID & "}};"
                    End If


                Else
                    ' WHERE 1=2 returns no rows but still returns the full TimeEntry schema. The
                    ' insert path needs that schema for NewRow, and the command builder needs it
                    ' to generate its INSERT.
                    ls_Sql = "SELECT * FROM TimeEntry WHERE 1=2;"
                End If
            Else
                ls_Sql = "SELECT * FROM TimeEntry WHERE 1 = 2 ;"
            End If
            ' The adapter shares the session connection. Attaching the command builder gives
            ' lda_adapter.Update an INSERT command derived from this SELECT.
            lda_adapter = New OleDbDataAdapter(ls_Sql, CType(Session("cnGlobal"), OleDbConnection))

            lt_Table = New DataTable

            lcb_Builder = New OleDbCommandBuilder(lda_adapter)
            lda_adapter.Fill(lt_Table)
            ' These rate and tax locals are filled by the rate lookup call and read after it on
            ' both paths.
            Dim ldec_currentBillRate, ldec_OCM As Double

            Dim ldecTax1, ldecTax2, ldecTax3 As Decimal

            ' A linked entry exists, so the update path runs. The date literal built here is not
            ' placed in either UPDATE statement, so TEDate is left as stored.
            If ls_strTimeRate.Trim <> "" Then
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_VBdate = " #" & mdlGProc.MakeUSDATE(CDate(ls_VBdate), False) & "# "
                Else
                    ls_VBdate = "'" & mdlGProc.MakeUSDATE(CDate(ls_VBdate), False) & "'"
                End If
                ' The JET and non-JET UPDATE builders repeat the same steps. They differ in the
                ' WHERE quoting and in the non-JET branch also refreshing Other4 to Other6, so a
                ' change to one branch usually needs the same change in the other.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_Sql = "UPDATE TimeEntry SET "
                    ls_Sql = ls_Sql & "EmployeeID = '" & gf_CleanString(txtVendorID.Text) & "', "
                    ls_Sql = ls_Sql & "TEDescription = '" & gf_CleanString(TxtDescription.Text) & "', "
                    ls_Sql = ls_Sql & "ActivityID = '" & gf_CleanString(txtActivity.Text) & "', "
                    ' A blank or zero rate stores 0 and the literal text "Infinity" leaves
                    ' TECostRate untouched. Any other value goes out in US decimal format.
                    ' Non-numeric text makes CDbl or CDec throw, and the outer Catch then stops
                    ' the save before any SQL runs.
                    If txtrate.Text.Trim = "" OrElse CDbl(txtrate.Text) = 0 Then
                        ls_Sql = ls_Sql & "TECostRate = 0 , "
                    ElseIf Not txtrate.Text = "Infinity" Then
                        If (IsNumeric(CDec(txtrate.Text))) Then ls_Sql = ls_Sql & "TECostRate = " + gf_ConvertNumToUSDecimal(txtrate.Text) & ", "
                    End If
                    ' Cell 4 must contain the "|." marker. Without it IndexOf returns -1,
                    ' Substring throws, and the outer handler ends the save.
                    ls_actID = (gridVendorBillsItems.SelectedItem.Cells(4).Text.Trim.Substring(0, gridVendorBillsItems.SelectedItem.Cells(4).Text.Trim.IndexOf("|.")).Trim())

                    ' Boolean columns are written as -1 for true and 0 for false, matching the
                    ' insert path.
                    ls_Sql += "TEBill = " & IIf(chkBillable.Checked = True, -1, 0) & ", "

                    ls_Sql = ls_Sql & "aHours = '" & gf_ConvertNumToUSDecimal(gf_CleanString(txtUnits.Text)) & "', "
                    ls_Sql = ls_Sql & "isSub ='-1',"
                    ' CInt(True) is -1 in VB, so a checked box stores '-1' and an unchecked one
                    ' stores '0'.
                    ls_Sql = ls_Sql & "TEXtraWork ='" & CInt(chkXtra.Checked) & "',"
                    ' The value is concatenated without quotes, so
                    ' gf_GetBackendCompatibleGuidString must return a complete literal for the
                    ' provider. The entry is re-linked to the bill held in ViewState.
                    ls_Sql = ls_Sql & "VendorBillID = " & gf_GetBackendCompatibleGuidString(ViewState("VendorBillGuidID")) & ","

                    ls_Sql = ls_Sql & "ProjectID = '" & gf_CleanString(txtProj.Text) & "', "
                    ' The project name is looked up again, so it follows the project typed in
                    ' txtProj.
                    ls_Sql = ls_Sql & "ProjectName = '" & gf_CleanString(mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & gf_CleanString(txtProj.Text) & "';", Session("cnGlobal"))) & "', "
                    ' When the project auto-approves ("-1"), the approval columns are left as
                    ' stored. Otherwise they are reset only when grid cell 17 is blank ("&nbsp;")
                    ' or "0". Both of those cases write ApprovalStatus '0', hand ApprovedBy to the
                    ' project's EmployeeID and clear TEPosted. Any other status keeps its
                    ' approval.
                    If ls_ApprovalStatus.Trim = "-1" Then
                    ElseIf gridVendorBillsItems.SelectedItem.Cells(17).Text.Trim.Replace("&nbsp;", "") = "" OrElse gridVendorBillsItems.SelectedItem.Cells(17).Text.Trim = "0" Then
                        ls_Sql += "ApprovalStatus = '" & IIf(gridVendorBillsItems.SelectedItem.Cells(17).Text.Trim.Replace("&nbsp;", "") = "", 0, gridVendorBillsItems.SelectedItem.Cells(17).Text.Trim()) & "', "
                        ls_Sql = ls_Sql & "ApprovedBy = '" & gf_CleanString(mdlGDataAccess.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & gf_CleanString(txtProj.Text) & "';", Session("cnGlobal"))) & "', "
                        ls_Sql = ls_Sql & "TEPosted = 0 , "
                    End If

                    ' A blank memo clears the text and sets the flag to '0'. The update therefore
                    ' always replaces the stored memo with the textbox contents.
                    If Not txtNewMemo.Text.Trim = "" Then
                        ls_Sql = ls_Sql & "TEMemo = '" & gf_CleanString(txtNewMemo.Text) & "', "
                        ls_Sql = ls_Sql & "TEMemoExists ='-1',"
                    Else
                        ls_Sql = ls_Sql & "TEMemo = '', "
                        ls_Sql = ls_Sql & "TEMemoExists ='0',"
                    End If

                    '09/17/2014 Get correct rate's
                    mdlTimeExpense.gp_GetCorrectTimeRates(txtVendorID.Text.Trim, gf_CleanString(txtActivity.Text.Trim), txtProj.Text.Trim, False, ldec_currentBillRate, ldec_OCM, ls_RateActID, lLoadClassification, "", "", Nothing, ldecTax1, ldecTax2, ldecTax3)
                    ' The bill rate is overwritten only when the stored TEBillRate is NULL or "0",
                    ' so an existing non-zero rate survives an edit. For example, a stored 0
                    ' becomes the looked-up rate, while a stored 85 stays 85.
                    If lt_Table IsNot Nothing AndAlso lt_Table.Rows.Count > 0 Then
                        If lt_Table.Rows(0).Item("TEBillRate") Is System.DBNull.Value OrElse lt_Table.Rows(0).Item("TEBillRate") & "" = "0" Then
                            ls_Sql = ls_Sql & "TEBillRate = " & gf_ConvertNumToUSDecimal(ldec_currentBillRate) & ", "
                        End If
                    End If

                    ' For a tax-exempt project, taxes are zeroed only when the project differs
                    ' from the grid row's cell 3. Re-saving under the same project leaves the
                    ' stored taxes as they are.
                    If ff_IsProjectTaxExempted(txtProj.Text) Then
                        If gridVendorBillsItems.SelectedItem.Cells(3).Text.Trim() <> txtProj.Text.Trim Then
                            ls_Sql += "TETax1 = 0, "
                            ls_Sql += "TETax2 = 0, "
                            ls_Sql += "TETax3 = 0, "
                        End If
                    Else
                        ' If any tax came back other than -9999, all three are written, with each
                        ' -9999 replaced by 0. For example, 5, -9999, -9999 writes 5, 0, 0. When
                        ' all three are -9999, the Activity table's Tax rates are used, but only
                        ' if the activity changed.
                        If ldecTax1 <> -9999 OrElse ldecTax2 <> -9999 OrElse ldecTax3 <> -9999 Then
                            ls_Sql = ls_Sql & "TETax1 = " & If(ldecTax1 = -9999, 0, ldecTax1) & ", "
                            ls_Sql = ls_Sql & "TETax2 = " & If(ldecTax2 = -9999, 0, ldecTax2) & ", "
                            ls_Sql = ls_Sql & "TETax3 = " & If(ldecTax3 = -9999, 0, ldecTax3) & ", "
                        Else
                            If ls_actID <> txtActivity.Text.Trim() Then
                                ls_Sql = ls_Sql & "TETax1 = " & fp_getELMarkup("Tax1_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                                ls_Sql = ls_Sql & "TETax2 = " & fp_getELMarkup("Tax2_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                                ls_Sql = ls_Sql & "TETax3 = " & fp_getELMarkup("Tax3_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                            End If
                        End If
                    End If
                    'PT#48746882 Copy issue
                    If ls_actID <> txtActivity.Text.Trim() Then
                        ' The Other fields are copied from the Activity row only when the activity
                        ' changed, so manual values on an unchanged activity are kept.
                        ls_Sql = ls_Sql & "Other1 = '" + fp_getELMarkup("Other1", "Activity", "ActivityID", txtActivity.Text) & "', "
                        ls_Sql = ls_Sql & "Other2 = '" + fp_getELMarkup("Other2", "Activity", "ActivityID", txtActivity.Text) & "', "
                        ls_Sql = ls_Sql & "Other3 = '" + fp_getELMarkup("Other3", "Activity", "ActivityID", txtActivity.Text) & "', "
                    End If

                    ' Classification is rewritten when either the project or the activity changed.
                    ' The order of choice is the typed value, then the classification from the
                    ' rate lookup, then gf_GetClassification.
                    If gridVendorBillsItems.SelectedItem.Cells(3).Text.Trim() <> txtProj.Text.Trim Or ls_actID <> txtActivity.Text.Trim Then
                        If txtClassification.Text.Trim = "" Then
                            If lLoadClassification = "" Then
                                ls_Sql = ls_Sql & "Classification = '" & gf_CleanString(mdlTimeExpense.gf_GetClassification("", txtProj.Text, txtVendorID.Text)) & "', "
                            Else
                                ls_Sql = ls_Sql & "Classification = '" & gf_CleanString(lLoadClassification) & "', "
                            End If
                        Else
                            ls_Sql = ls_Sql & "Classification = '" & gf_CleanString(txtClassification.Text) & "', "
                        End If
                    End If

                    ' Both accounts are refreshed only on an activity change. Each uses the
                    ' project's account first, then the activity's account, and writes NULL when
                    ' neither has one.
                    If ls_actID <> txtActivity.Text.Trim Then
                        lLoadIncomeAccount = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM PROJECT WHERE ProjectID = '" & gf_CleanString(txtProj.Text) & "';", Session("cnGlobal"))
                        lLoadExpenseAccount = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM PROJECT WHERE ProjectID = '" & gf_CleanString(txtProj.Text) & "';", Session("cnGlobal"))
                        If lLoadIncomeAccount <> "" Then
                            ls_Sql = ls_Sql & " IncomeAccountID = '" & gf_CleanString(lLoadIncomeAccount) & "',"
                        Else
                            lLoadIncomeAccount = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM Activity WHERE ActivityID = '" & gf_CleanString(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                            If lLoadIncomeAccount <> "" Then
                                ls_Sql = ls_Sql & " IncomeAccountID = '" & gf_CleanString(lLoadIncomeAccount) & "',"
                            Else
                                ls_Sql += " IncomeAccountID=NULL,"
                            End If
                        End If
                        If lLoadExpenseAccount <> "" Then
                            ls_Sql = ls_Sql & " ExpenseAccountID = '" & gf_CleanString(lLoadExpenseAccount) & "',"
                        Else
                            lLoadExpenseAccount = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM Activity WHERE ActivityID = '" & gf_CleanString(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                            If lLoadExpenseAccount <> "" Then
                                ls_Sql = ls_Sql & " ExpenseAccountID = '" & gf_CleanString(lLoadExpenseAccount) & "',"
                            Else
                                ls_Sql += " ExpenseAccountID=NULL,"
                            End If
                        End If
                    End If

                    ' ClassID is written on every update. A class chosen in ddClassList wins;
                    ' otherwise the project's ClassID is used, then the activity's, else NULL. JET
                    ' gets a {guid {...}} literal and other providers get a quoted string.
                    If ddClassList.SelectedValue = "" Then
                        ls_After_ClassID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ClassID FROM Project WHERE ProjectID = '" & gf_CleanString(txtProj.Text.Trim) & "';", Session("cnGlobal"))
                        If ls_After_ClassID <> "" Then
                            If UCase(Session("gs_DataProvider")) = "JET" Then
                                ls_Sql = ls_Sql & " ClassID = {guid {" & ls_After_ClassID & "}},"
                            Else
                                ls_Sql = ls_Sql & " ClassID = '" & ls_After_ClassID & "',"
                            End If
                        Else
                            ls_After_ClassID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ClassID FROM Activity WHERE ActivityID = '" & gf_CleanString(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                            If ls_After_ClassID <> "" Then
                                If UCase(Session("gs_DataProvider")) = "JET" Then
                                    ls_Sql = ls_Sql & " ClassID = {guid {" & ls_After_ClassID & "}},"
                                Else
                                    ls_Sql = ls_Sql & " ClassID = '" & ls_After_ClassID & "',"
                                End If
                            Else
                                ls_Sql += " ClassID=NULL,"
                            End If
                        End If
                    Else
                        ls_After_ClassID = ddClassList.SelectedValue
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_Sql = ls_Sql & " ClassID = {guid {" & ls_After_ClassID & "}},"
                        Else
                            ls_Sql = ls_Sql & " ClassID = '" & ls_After_ClassID & "',"
                        End If
                    End If

                    ' LastUpdated is the only assignment without a trailing comma. It must stay
                    ' last, because every earlier fragment ends with a comma that this one closes.
                    ls_Sql = ls_Sql & "LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    ' In the JET branch the session TEID is already wrapped as "{abc}", so the
                    ' quotes here complete the literal as '{abc}'.
                    ls_Sql = ls_Sql & " WHERE TEID ='" & Session("ls_GridGuid").ToString() & "';"
                Else
                    ls_Sql = "UPDATE TimeEntry SET "
                    ls_Sql = ls_Sql & "EmployeeID = '" & gf_CleanString(txtVendorID.Text) & "', "
                    ls_Sql = ls_Sql & "TEDescription = '" & gf_CleanString(TxtDescription.Text) & "', "
                    ls_Sql = ls_Sql & "ActivityID = '" & gf_CleanString(txtActivity.Text) & "', "
                    If txtrate.Text.Trim = "" OrElse CDbl(txtrate.Text) = 0 Then
                        ls_Sql = ls_Sql & "TECostRate = 0 , "
                    ElseIf Not txtrate.Text = "Infinity" Then
                        If (IsNumeric(CDec(txtrate.Text))) Then ls_Sql = ls_Sql & "TECostRate = " + gf_ConvertNumToUSDecimal(txtrate.Text) & ", "
                    End If
                    ' Same cell-4 parsing as the JET branch; a cell without "|." throws here as
                    ' well.
                    ls_actID = (gridVendorBillsItems.SelectedItem.Cells(4).Text.Trim.Substring(0, gridVendorBillsItems.SelectedItem.Cells(4).Text.Trim.IndexOf("|.")).Trim())
                    ls_Sql += "TEBill = " & IIf(chkBillable.Checked = True, -1, 0) & ", "

                    ls_Sql = ls_Sql & "aHours = '" & gf_ConvertNumToUSDecimal(gf_CleanString(txtUnits.Text.Trim)) & "', "
                    ls_Sql = ls_Sql & "TEXtraWork ='" & CInt(chkXtra.Checked) & "',"
                    ls_Sql = ls_Sql & "isSub ='-1',"
                    ' Like the JET branch, the VendorBillID literal comes from ViewState through
                    ' gf_GetBackendCompatibleGuidString and is not quoted here.
                    ls_Sql = ls_Sql & "VendorBillID = " & gf_GetBackendCompatibleGuidString(ViewState("VendorBillGuidID")) & ", "

                    ls_Sql = ls_Sql & "ProjectID = '" & gf_CleanString(txtProj.Text) & "', "
                    ls_Sql = ls_Sql & "ProjectName = '" & gf_CleanString(mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & gf_CleanString(txtProj.Text) & "';", Session("cnGlobal"))) & "', "
                    If ls_ApprovalStatus.Trim = "-1" Then
                    ElseIf gridVendorBillsItems.SelectedItem.Cells(17).Text.Trim.Replace("&nbsp;", "") = "" OrElse gridVendorBillsItems.SelectedItem.Cells(17).Text.Trim = "0" Then
                        ' Same reset rule as the JET branch: a blank or "0" status in cell 17
                        ' always writes '0'.
                        ls_Sql += "ApprovalStatus = '" & IIf(gridVendorBillsItems.SelectedItem.Cells(17).Text.Trim.Replace("&nbsp;", "") = "", 0, gridVendorBillsItems.SelectedItem.Cells(17).Text.Trim()) & "' , "
                        ls_Sql = ls_Sql & "ApprovedBy = '" & gf_CleanString(mdlGDataAccess.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & gf_CleanString(txtProj.Text) & "';", Session("cnGlobal"))) & "', "
                        ls_Sql = ls_Sql & "TEPosted = 0 , "
                    End If

                    If Not txtNewMemo.Text.Trim = "" Then
                        ls_Sql = ls_Sql & "TEMemo = '" & gf_CleanString(Me.txtNewMemo.Text) & "', "
                        ls_Sql = ls_Sql & "TEMemoExists ='-1',"
                    Else
                        ls_Sql = ls_Sql & "TEMemo = '', "
                        ls_Sql = ls_Sql & "TEMemoExists ='0',"
                    End If

                    '09/17/2014 Get correct rate's
                    mdlTimeExpense.gp_GetCorrectTimeRates(txtVendorID.Text.Trim, gf_CleanString(txtActivity.Text.Trim), txtProj.Text.Trim, False, ldec_currentBillRate, ldec_OCM, ls_RateActID, lLoadClassification, "", "", Nothing, ldecTax1, ldecTax2, ldecTax3)
                    ' As in the JET branch, an existing non-zero bill rate is preserved.
                    If lt_Table IsNot Nothing AndAlso lt_Table.Rows.Count > 0 Then
                        If lt_Table.Rows(0).Item("TEBillRate") Is System.DBNull.Value OrElse lt_Table.Rows(0).Item("TEBillRate") & "" = "0" Then
                            ls_Sql = ls_Sql & "TEBillRate = " & gf_ConvertNumToUSDecimal(ldec_currentBillRate) & ", "
                        End If
                    End If
                    If ff_IsProjectTaxExempted(txtProj.Text) Then
                        If gridVendorBillsItems.SelectedItem.Cells(3).Text.Trim() <> txtProj.Text.Trim Then
                            ls_Sql += "TETax1 = 0, "
                            ls_Sql += "TETax2 = 0, "
                            ls_Sql += "TETax3 = 0, "
                        End If
                    Else
                        ' Unlike the JET branch, this uses ElseIf, but the outcome is the same:
                        ' the Activity tax rates are read only when the lookup gave all -9999 and
                        ' the activity changed.
                        If ldecTax1 <> -9999 OrElse ldecTax2 <> -9999 OrElse ldecTax3 <> -9999 Then
                            ls_Sql = ls_Sql & "TETax1 = " & If(ldecTax1 = -9999, 0, ldecTax1) & ", "
                            ls_Sql = ls_Sql & "TETax2 = " & If(ldecTax2 = -9999, 0, ldecTax2) & ", "
                            ls_Sql = ls_Sql & "TETax3 = " & If(ldecTax3 = -9999, 0, ldecTax3) & ", "
                        ElseIf ls_actID <> txtActivity.Text.Trim() Then
                            ls_Sql = ls_Sql & "TETax1 = " & fp_getELMarkup("Tax1_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                            ls_Sql = ls_Sql & "TETax2 = " & fp_getELMarkup("Tax2_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                            ls_Sql = ls_Sql & "TETax3 = " & fp_getELMarkup("Tax3_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                        End If
                    End If
                    ' The non-JET branch copies all six Other fields on an activity change; the
                    ' JET branch copies three.
                    If ls_actID <> txtActivity.Text.Trim() Then
                        ls_Sql = ls_Sql & "Other1 = '" + fp_getELMarkup("Other1", "Activity", "ActivityID", txtActivity.Text) & "', "
                        ls_Sql = ls_Sql & "Other2 = '" + fp_getELMarkup("Other2", "Activity", "ActivityID", txtActivity.Text) & "', "
                        ls_Sql = ls_Sql & "Other3 = '" + fp_getELMarkup("Other3", "Activity", "ActivityID", txtActivity.Text) & "', "
                        ls_Sql = ls_Sql & "Other4 = '" + fp_getELMarkup("Other4", "Activity", "ActivityID", txtActivity.Text) & "', "
                        ls_Sql = ls_Sql & "Other5 = '" + fp_getELMarkup("Other5", "Activity", "ActivityID", txtActivity.Text) & "', "
                        ls_Sql = ls_Sql & "Other6 = '" + fp_getELMarkup("Other6", "Activity", "ActivityID", txtActivity.Text) & "', "
                    End If

                    ' Or, not OrElse, so both comparisons are always evaluated. Neither has side
                    ' effects.
                    If gridVendorBillsItems.SelectedItem.Cells(3).Text.Trim() <> txtProj.Text.Trim Or ls_actID <> txtActivity.Text.Trim Then
                        If txtClassification.Text.Trim = "" Then
                            If lLoadClassification = "" Then
                                ls_Sql = ls_Sql & "Classification = '" & gf_CleanString(mdlTimeExpense.gf_GetClassification("", txtProj.Text, txtVendorID.Text)) & "', "
                            Else
                                ls_Sql = ls_Sql & "Classification = '" & gf_CleanString(lLoadClassification) & "', "
                            End If
                        Else
                            ls_Sql = ls_Sql & "Classification = '" & gf_CleanString(txtClassification.Text) & "', "
                        End If

                    End If

                    ' Same precedence as the JET branch: project account first, then activity
                    ' account, then NULL.
                    If ls_actID <> txtActivity.Text.Trim Then
                        lLoadIncomeAccount = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM PROJECT WHERE ProjectID = '" & gf_CleanString(txtProj.Text) & "';", Session("cnGlobal"))
                        lLoadExpenseAccount = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM PROJECT WHERE ProjectID = '" & gf_CleanString(txtProj.Text) & "';", Session("cnGlobal"))
                        If lLoadIncomeAccount <> "" Then
                            ls_Sql = ls_Sql & " IncomeAccountID = '" & gf_CleanString(lLoadIncomeAccount) & "',"
                        Else
                            lLoadIncomeAccount = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM Activity WHERE ActivityID = '" & gf_CleanString(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                            If lLoadIncomeAccount <> "" Then
                                ls_Sql = ls_Sql & " IncomeAccountID = '" & gf_CleanString(lLoadIncomeAccount) & "',"
                            Else
                                ls_Sql += " IncomeAccountID=NULL,"
                            End If
                        End If
                        If lLoadExpenseAccount <> "" Then
                            ls_Sql = ls_Sql & " ExpenseAccountID = '" & gf_CleanString(lLoadExpenseAccount) & "',"
                        Else
                            lLoadExpenseAccount = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM Activity WHERE ActivityID = '" & gf_CleanString(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                            If lLoadExpenseAccount <> "" Then
                                ls_Sql = ls_Sql & " ExpenseAccountID = '" & gf_CleanString(lLoadExpenseAccount) & "',"
                            Else
                                ls_Sql += " ExpenseAccountID=NULL,"
                            End If
                        End If
                    End If


                    ' Same ClassID precedence as the JET branch; the dropdown value is taken
                    ' as-is.
                    If ddClassList.SelectedValue = "" Then
                        ls_After_ClassID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ClassID FROM Project WHERE ProjectID = '" & gf_CleanString(txtProj.Text.Trim) & "';", Session("cnGlobal"))
                        If ls_After_ClassID <> "" Then
                            If UCase(Session("gs_DataProvider")) = "JET" Then
                                ls_Sql = ls_Sql & " ClassID = {guid {" & ls_After_ClassID & "}},"
                            Else
                                ls_Sql = ls_Sql & " ClassID = '" & ls_After_ClassID & "',"
                            End If
                        Else
                            ls_After_ClassID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ClassID FROM Activity WHERE ActivityID = '" & gf_CleanString(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                            If ls_After_ClassID <> "" Then
                                If UCase(Session("gs_DataProvider")) = "JET" Then
                                    ls_Sql = ls_Sql & " ClassID = {guid {" & ls_After_ClassID & "}},"
                                Else
                                    ls_Sql = ls_Sql & " ClassID = '" & ls_After_ClassID & "',"
                                End If
                            Else
                                ls_Sql += " ClassID=NULL,"
                            End If
                        End If
                    Else
                        ls_After_ClassID = ddClassList.SelectedValue
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_Sql = ls_Sql & " ClassID = {guid {" & ls_After_ClassID & "}},"
                        Else
                            ls_Sql = ls_Sql & " ClassID = '" & ls_After_ClassID & "',"
                        End If
                    End If

                    ls_Sql = ls_Sql & "LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    ' No quotes are added here, because the non-JET session value was already
                    ' stored as "'{abc}' " above.
                    ls_Sql = ls_Sql & " WHERE TEID =" & Session("ls_GridGuid").ToString() & ";"
                End If

                ' The update runs as a single statement. The grid is not refreshed and the edit
                ' panel stays open on this path.
                gf_ExecuteQuery(Session("cnGlobal"), ls_Sql)

            Else
                ' Insert path: the row comes from the empty schema loaded above and gets a fresh
                ' GUID for its TEID.
                lr_row = lt_Table.NewRow
                lr_row("TEID") = Guid.NewGuid
                lr_row("EmployeeID") = txtVendorID.Text
                ' The activity is trimmed again, although the suffix was already stripped above,
                ' so this leaves already-clean text unchanged.
                If txtActivity.Text.Length > 0 And txtActivity.Text.IndexOf("|.") > 0 Then
                    txtActivity.Text = txtActivity.Text.Substring(0, txtActivity.Text.IndexOf("|."))
                End If
                lr_row("ActivityID") = txtActivity.Text
                lr_row("TEDescription") = (TxtDescription.Text).Trim
                ' This TEBillRate is temporary and is replaced by the looked-up rate further down.
                ' TECostRate keeps the typed text.
                lr_row("TEBillRate") = txtrate.Text.Trim
                lr_row("TECostRate") = txtrate.Text.Trim
                mdlTimeExpense.gp_GetCorrectTimeRates(txtVendorID.Text.Trim, gf_CleanString(txtActivity.Text.Trim), txtProj.Text.Trim, False, ldec_currentBillRate, ldec_OCM, ls_RateActID, lLoadClassification, "", "", Nothing, ldecTax1, ldecTax2, ldecTax3)
                ' For a new entry, a tax-exempt project always zeroes all three taxes; there is no
                ' earlier project to compare with.
                If ff_IsProjectTaxExempted(txtProj.Text) Then
                    lr_row("TETax1") = 0
                    lr_row("TETax2") = 0
                    lr_row("TETax3") = 0
                Else
                    'Check If Marups exsists Get Proper Marup.
                    If ldecTax1 <> -9999 OrElse ldecTax2 <> -9999 OrElse ldecTax3 <> -9999 Then
                        ' Same -9999-to-0 substitution as the update path. For example, -9999, 7,
                        ' -9999 stores 0, 7, 0.
                        lr_row("TETax1") = If(ldecTax1 = -9999, 0, ldecTax1)
                        lr_row("TETax2") = If(ldecTax2 = -9999, 0, ldecTax2)
                        lr_row("TETax3") = If(ldecTax3 = -9999, 0, ldecTax3)
                    Else
                        ' When the lookup gave all -9999, the activity's tax rates are used
                        ' directly, with no activity-change test.
                        lr_row("TETax1") = fp_getELMarkup("Tax1_Rate", "Activity", "ActivityID", lr_row("ActivityID"))
                        lr_row("TETax2") = fp_getELMarkup("Tax2_Rate", "Activity", "ActivityID", lr_row("ActivityID"))
                        lr_row("TETax3") = fp_getELMarkup("Tax3_Rate", "Activity", "ActivityID", lr_row("ActivityID"))
                    End If
                End If

                ' The rate from gp_GetCorrectTimeRates overrides the typed rate assigned above.
                lr_row("TEBillRate") = ldec_currentBillRate
                lr_row("TEBill") = IIf(chkBillable.Checked = True, -1, 0)
                ' A new entry always copies all six Other fields from its activity.
                lr_row("Other1") = fp_getELMarkup("Other1", "Activity", "ActivityID", lr_row("ActivityID"))
                lr_row("Other2") = fp_getELMarkup("Other2", "Activity", "ActivityID", lr_row("ActivityID"))
                lr_row("Other3") = fp_getELMarkup("Other3", "Activity", "ActivityID", lr_row("ActivityID"))
                lr_row("Other4") = fp_getELMarkup("Other4", "Activity", "ActivityID", lr_row("ActivityID"))
                lr_row("Other5") = fp_getELMarkup("Other5", "Activity", "ActivityID", lr_row("ActivityID"))
                lr_row("Other6") = fp_getELMarkup("Other6", "Activity", "ActivityID", lr_row("ActivityID"))
                ' CDate parses the raw date text. On this path ls_VBdate was never wrapped in SQL
                ' delimiters, so text that is not a valid date throws and the outer Catch stops
                ' the save.
                lr_row("TEDate") = CDate(ls_VBdate)
                ' Both hour columns start from the same typed units.
                lr_row("aHours") = txtUnits.Text.Trim
                lr_row("TEHours") = txtUnits.Text.Trim
                lr_row("isSub") = -1
                ' Uses ViewState's string form of the bill GUID, while the update path passes the
                ' GUID through gf_GetBackendCompatibleGuidString.
                lr_row("VendorBillID") = ViewState("VendorBillGuidID_AsString")

                lr_row("ProjectID") = txtProj.Text.Trim
                lr_row("ProjectName") = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & gf_CleanString(txtProj.Text) & "';", Session("cnGlobal"))
                lr_row("LastUpdated") = DateTime.UtcNow
                lr_row("TEXtraWork") = CInt(chkXtra.Checked)
                lr_row("WUD") = 1
                lr_row("TEBillStatus") = "N" 'N No Busted Bill
                'Auto Approve Employees 
                ls_EmpAutoApprove = mdlGDataAccess.gf_ExecuteQueryScalar("select AutoApproveTime from employee WHERE employeeID='" & gf_CleanString(txtVendorID.Text) & "' and Employee.IsSub=-1 AND Employee.Status='Active';", Session("cnGlobal"))
                ' Employee auto-approval is checked first, then project auto-approval. Either one
                ' marks the entry approved (status 2) by the current user and posted. A project
                ' value of "" is not "0", so it also approves. Only a project value of "0" leaves
                ' the entry unapproved, with the project's EmployeeID as approver.
                If ls_EmpAutoApprove <> "0" AndAlso ls_EmpAutoApprove <> "" Then
                    lr_row("ApprovalStatus") = 2
                    lr_row("ApprovedBy") = Session("gs_UserID")
                    lr_row("TEPosted") = -1
                ElseIf ls_ApprovalStatus <> "0" Then
                    lr_row("ApprovalStatus") = 2
                    lr_row("ApprovedBy") = Session("gs_UserID")
                    lr_row("TEPosted") = -1
                Else
                    lr_row("ApprovalStatus") = 0
                    lr_row("ApprovedBy") = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & gf_CleanString(txtProj.Text) & "';", Session("cnGlobal"))
                    lr_row("TEPosted") = 0
                End If

                ' A blank memo leaves TEMemo unassigned and only clears the flag.
                If txtNewMemo.Text.Trim <> "" Then
                    lr_row("TEMemo") = txtNewMemo.Text
                    lr_row("TEMemoExists") = -1
                Else
                    lr_row("TEMemoExists") = 0
                End If
                ' Overtime, the flags and comp time start at 0 for every new entry.
                lr_row("TEOT") = 0
                lr_row("TEFlag1") = 0
                lr_row("TEFlag2") = 0
                lr_row("TEFlag3") = 0
                lr_row("TECompTime") = 0 'PT 49815315

                'PT#169998121
                If mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "") Then
                    lr_row("ShowMemoOnInvoice") = -1
                Else
                    lr_row("ShowMemoOnInvoice") = 0
                End If

                If mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "") Then
                    lr_row("ShowMemoOnJournal") = -1
                Else
                    lr_row("ShowMemoOnJournal") = 0
                End If


                ' Same classification precedence as the update path, but it is always applied on
                ' insert.
                If txtClassification.Text = "" Then 'Pt#216247994
                    If lLoadClassification = "" Then
                        lr_row("Classification") = mdlTimeExpense.gf_GetClassification("", lr_row("ProjectID") & "", txtVendorID.Text)
                    Else
                        lr_row("Classification") = lLoadClassification
                    End If
                Else
                    lr_row("Classification") = txtClassification.Text
                End If

                ' Accounts are always filled on insert. The project's account is used first, then
                ' the activity's, else DBNull.
                lLoadIncomeAccount = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM Project WHERE ProjectID = '" & gf_CleanString(txtProj.Text.Trim) & "';", Session("cnGlobal"))
                If lLoadIncomeAccount <> "" Then
                    lr_row("IncomeAccountID") = lLoadIncomeAccount
                Else
                    lLoadIncomeAccount = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM Activity WHERE ActivityID = '" & gf_CleanString(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                    If lLoadIncomeAccount <> "" Then
                        lr_row("IncomeAccountID") = lLoadIncomeAccount
                    Else
                        lr_row("IncomeAccountID") = System.DBNull.Value
                    End If
                End If

                ' Expense account follows the same project-then-activity fallback, ending in
                ' DBNull.
                lLoadExpenseAccount = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM Project WHERE ProjectID = '" & gf_CleanString(txtProj.Text.Trim) & "';", Session("cnGlobal"))
                If lLoadExpenseAccount <> "" Then
                    lr_row("ExpenseAccountID") = lLoadExpenseAccount
                Else
                    lLoadExpenseAccount = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM Activity WHERE ActivityID = '" & gf_CleanString(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                    If lLoadExpenseAccount <> "" Then
                        lr_row("ExpenseAccountID") = lLoadExpenseAccount
                    Else
                        lr_row("ExpenseAccountID") = System.DBNull.Value
                    End If
                End If

                ' The ClassID is assigned as a plain string. The command builder's INSERT passes
                ' it as a parameter, so no provider-specific GUID literal is built here.
                If ddClassList.SelectedValue = "" Then
                    ls_ClassID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ClassID FROM Project WHERE ProjectID = '" & gf_CleanString(txtProj.Text.Trim) & "';", Session("cnGlobal"))
                    If ls_ClassID <> "" Then
                        lr_row("ClassID") = ls_ClassID
                    Else
                        ls_ClassID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ClassID FROM Activity WHERE ActivityID = '" & gf_CleanString(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                        If ls_ClassID <> "" Then
                            lr_row("ClassID") = ls_ClassID
                        Else
                            lr_row("ClassID") = System.DBNull.Value
                        End If
                    End If
                Else
                    ls_ClassID = ddClassList.SelectedValue
                    lr_row("ClassID") = ls_ClassID
                End If

                ' Like LastUpdated, CreatedOn is recorded in UTC.
                lr_row("CreatedOn") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                ' Adding the row and then calling Update makes the command-builder INSERT write
                ' exactly one new TimeEntry.
                lt_Table.Rows.Add(lr_row)
                lda_adapter.Update(lt_Table)

                '24-Jan 2018
                fp_fillGridPreviousVendorBill(0, "", 10)
                ViewState("CheckPreviousTab_IsClickedFirstTime") = 0
                HideControls("Hide Edit Panel")
            End If
            ' These disposals are reached only when no step above throws.
            lda_adapter.Dispose()
            lt_Table.Dispose()
        Catch ex As Exception
            ' Every failure, including bad numeric or date text and malformed grid cells, goes to
            ' gp_ExceptionHandler. Nothing is rethrown, so the caller cannot tell a failed save
            ' from a successful one.
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

#End Region ' " Add TGrid Data "

End Class
