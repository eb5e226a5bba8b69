' Runs the bulk actions of the global settings page. Most buttons build an UPDATE from the page's
' text boxes or checkbox state, run it against Project or Client rows with gf_ExecuteQuery on
' Session("cnGlobal"), and then register a client-side message. The two security checkboxes go
' through fp_SetSpecificSecurity instead. It rewrites one position of a pipe-delimited Settings
' string in the security and template tables through a DataAdapter. The remaining links hand off
' to mdlOptimize routines or test the calendar connection, and PreRender attaches a keypress
' script.
Imports BQTimeLock2015Netx64
Imports System.Data.OleDb
Imports MeldaZa


Partial Public Class GlobalSettings
    Inherits BasePage

    ''' <summary>
    ''' Bulk-sets interest rate and/or grace days on projects. BothSwitch records which inputs were
    ''' filled (1 both, 2 rate only, 3 days only), so only those columns go into the SET clause.
    ''' </summary>
    Protected Sub cmdApplyRates_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdApplyRates.Click
        Dim BothSwitch As Integer
        Dim SQLStmnt As String = ""

        If Trim(txtInterestRate.Text) = "" And Trim(txtIntrestDays.Text) = "" Then
            Alert.Show("Both Interest Rate and Grace days cannot be blank", "", False, "", Page.Title)
            Exit Sub
        End If
        ' Starts at 1 because the both-blank case has already exited; the two tests below override
        ' it. Example: rate "1.5" with days blank gives 2, rate blank with days "30" gives 3.
        BothSwitch = 1

        ' Not applies only to the first comparison, so this reads as rate filled and days blank.
        If Not Trim(txtInterestRate.Text.Trim) = "" And Trim(txtIntrestDays.Text.Trim) = "" Then
            BothSwitch = 2
        End If

        If Trim(txtInterestRate.Text.Trim) = "" And Not Trim(txtIntrestDays.Text.Trim) = "" Then
            BothSwitch = 3
        End If

        ' Grace days are checked only when they were entered (switch 1 or 3). The converted value
        ' is thrown away; the call only tests that CInt accepts the text, so bad input stops here
        ' before any SQL is built.
        If BothSwitch <> 2 Then
            Try
                CInt(txtIntrestDays.Text).ToString()
            Catch ex As Exception
                Alert.Show("Grace days must be a whole number", "", False, "", Page.Title)
                Exit Sub
            End Try
        End If

        ' Both branches build the same SET clause and differ only in the WHERE filter. This one
        ' targets projects with no rate yet; the other targets projects whose grace days are above
        ' zero.
        If rdbApplyBlank.Checked = True Then
            SQLStmnt = "UPDATE Project SET "
            Select Case BothSwitch
                Case 1
                    SQLStmnt = SQLStmnt & "Project.ProjectIRate = " & gf_ConvertNumToUSDecimal(txtInterestRate.Text) & ", "
                    ' The grace days text was already converted once above, so CInt does not
                    ' throw here.
                    SQLStmnt = SQLStmnt & "Project.ProjectIRateDays = " & CInt(txtIntrestDays.Text)
                Case 2
                    SQLStmnt = SQLStmnt & "Project.ProjectIRate = " & gf_ConvertNumToUSDecimal(txtInterestRate.Text)
                Case 3
                    SQLStmnt = SQLStmnt & "Project.ProjectIRateDays = " & CInt(txtIntrestDays.Text)
            End Select
            ' The filter tests the rate column even in case 3, so days entered alone are written
            ' only to projects whose rate is null or zero.
            SQLStmnt = SQLStmnt & " WHERE (((Project.ProjectIRate) Is Null)) OR (((Project.ProjectIRate)=0));"
        Else
            SQLStmnt = "UPDATE Project SET "
            Select Case BothSwitch
                Case 1
                    SQLStmnt = SQLStmnt & "Project.ProjectIRate = " & gf_ConvertNumToUSDecimal(txtInterestRate.Text) & ", "
                    SQLStmnt = SQLStmnt & "Project.ProjectIRateDays = " & CInt(txtIntrestDays.Text)
                Case 2
                    SQLStmnt = SQLStmnt & "Project.ProjectIRate = " & gf_ConvertNumToUSDecimal(txtInterestRate.Text)
                Case 3
                    SQLStmnt = SQLStmnt & "Project.ProjectIRateDays = " & CInt(txtIntrestDays.Text)
            End Select
            ' Rows whose grace days are null or zero fail this test, so this branch never changes
            ' them, whatever was entered.
            SQLStmnt = SQLStmnt & " WHERE (Project.ProjectIRateDays>0);"
        End If
        ' Runs the one statement on the session connection; unlike the other handlers, no
        ' confirmation script is registered afterwards.
        gf_ExecuteQuery(Session("cnGlobal"), SQLStmnt)
    End Sub

    ''' <summary>
    ''' Writes service and/or expense tax to every Project row and every Client row, since neither
    ''' statement has a WHERE clause. The two strings are built side by side so both tables get the
    ''' same columns.
    ''' </summary>
    Protected Sub cmdApplyTaxes_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdApplyTaxes.Click
        Dim ProjectSQL As String = ""
        Dim ClientSQL As String = ""
        Try
            If txtMainServiceTax.Text.Trim() = "" And txtMainExpenseTax.Text.Trim() = "" Then
                Alert.Show("Both Main Service Tax and Main Expense Tax cannot be blank", "", False, "", Page.Title)
                Exit Sub
            End If

            If txtMainServiceTax.Text.Trim() <> "" Then
                ProjectSQL = "Update Project Set Project.MainServiceTax=" & gf_ConvertNumToUSDecimal(txtMainServiceTax.Text.Trim())
                ClientSQL = "Update Client Set Client.MainServiceTax=" & gf_ConvertNumToUSDecimal(txtMainServiceTax.Text.Trim())
            End If

            If txtMainExpenseTax.Text.Trim() <> "" Then
                ' An empty ProjectSQL means service tax was blank, so the expense column opens the
                ' SET clause. Otherwise it is appended after a comma, e.g. "...MainServiceTax=5,
                ' Project.MainExpenseTax=2".
                If ProjectSQL.Trim() = "" Then
                    ProjectSQL = "Update Project Set Project.MainExpenseTax=" & gf_ConvertNumToUSDecimal(txtMainExpenseTax.Text.Trim())
                    ClientSQL = "Update Client Set Client.MainExpenseTax=" & gf_ConvertNumToUSDecimal(txtMainExpenseTax.Text.Trim())
                Else
                    ProjectSQL = ProjectSQL & ", Project.MainExpenseTax=" & gf_ConvertNumToUSDecimal(txtMainExpenseTax.Text.Trim())
                    ClientSQL = ClientSQL & ", Client.MainExpenseTax=" & gf_ConvertNumToUSDecimal(txtMainExpenseTax.Text.Trim())
                End If
            End If

            ' Project and Client are updated in two separate calls. If the second throws, the
            ' first has already been applied and the Catch reports the error.
            gf_ExecuteQuery(Session("cnGlobal"), ProjectSQL)
            gf_ExecuteQuery(Session("cnGlobal"), ClientSQL)

            ' Registered only after both updates return, so any exception skips the success
            ' message.
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Taxes applied successfully.','MID') </script>")
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes -1 when checked and 0 when not to every project row; -1 is the value VB gives for
    ''' True. The next three handlers follow the same pattern for their own columns.
    ''' </summary>
    Protected Sub cmdUseRatesInActivityCodes_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdUseRatesInActivityCodes.Click
        Dim sqlstmnt As String = ""
        If chkUseRatesInActivityCodes.Checked Then
            sqlstmnt = "UPDATE PROJECT SET ACRateSwitch = -1;"
        Else
            sqlstmnt = "UPDATE PROJECT SET ACRateSwitch = 0;"
        End If
        gf_ExecuteQuery(Session("cnGlobal"), sqlstmnt)
        Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Setting applied successfully.','MID') </script>")
    End Sub

    Protected Sub cmdTEMemoRequired_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdTEMemoRequired.Click
        Dim sqlstmnt As String = ""
        If chkTEMemoRequired.Checked Then
            sqlstmnt = "UPDATE PROJECT SET TEMemoRequired = -1;"
        Else
            sqlstmnt = "UPDATE PROJECT SET TEMemoRequired = 0;"
        End If
        gf_ExecuteQuery(Session("cnGlobal"), sqlstmnt)
        Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Setting applied successfully.','MID') </script>")
    End Sub

    'used for approval
    Protected Sub cmdELMemoRequired_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdELMemoRequired.Click
        Dim sqlstmnt As String = ""
        If chkELMemoRequired.Checked Then
            sqlstmnt = "UPDATE PROJECT SET ELMemoRequired = -1;"
        Else
            sqlstmnt = "UPDATE PROJECT SET ELMemoRequired = 0;"
        End If
        gf_ExecuteQuery(Session("cnGlobal"), sqlstmnt)
        Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Setting applied successfully.','MID') </script>")
    End Sub

    ''' <summary>
    ''' One checkbox drives both skip columns, so this handler always writes the same value to both.
    ''' </summary>
    Protected Sub cmdTnEentryEval_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdTnEentryEval.Click
        Dim sqlstmnt As String = ""
        If chkTnEentryEval.Checked Then
            sqlstmnt = "UPDATE PROJECT SET skipTEEval = -1, SkipELEval = -1;"
        Else
            sqlstmnt = "UPDATE PROJECT SET skipTEEval = 0, SkipELEval = 0;"
        End If
        gf_ExecuteQuery(Session("cnGlobal"), sqlstmnt)
        Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Setting applied successfully.','MID') </script>")
    End Sub

    ''' <summary>
    ''' Maps the checkbox to 1 or 0 and passes it with fixed module and item positions to
    ''' fp_SetSpecificSecurity. The confirmation appears only when that call returns True; on False
    ''' the helper has already reported the exception.
    ''' </summary>
    Protected Sub chkTEAuto_CheckedChanged(sender As Object, e As EventArgs) Handles chkTEAuto.CheckedChanged

        Dim Value As Short
        If chkTEAuto.Checked = True Then
            Value = 1 'Security active, Checked = active
        Else
            Value = 0 'Security inactive, Checked = Not active
        End If
        If fp_SetSpecificSecurity(8, 16, Value) = True Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Security updated successfully.','MID') </script>")
        End If
    End Sub
    ''' <summary>
    ''' Same flow as chkTEAuto, with its own module and item positions.
    ''' </summary>
    Protected Sub chkAppExpLog_CheckedChanged(sender As Object, e As EventArgs) Handles chkAppExpLog.CheckedChanged

        Dim Value As Short
        If chkAppExpLog.Checked = True Then
            Value = 1 'Security active, Checked = active
        Else
            Value = 0 'Security inactive, Checked = Not active
        End If
        If fp_SetSpecificSecurity(10, 15, Value) = True Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Security updated successfully.','MID') </script>")
        End If
    End Sub
    ''' <summary>
    ''' Rewrites position pSecurityItem of the Settings string in two passes. The first covers every
    ''' SecurityTable row for the module except employee SUPERVISOR; the second covers
    ''' EmpSecurityTemplate rows outside the listed names. Each pass fills a DataSet, edits rows in
    ''' memory and saves them through a DataAdapter whose UPDATE comes from the command builder.
    ''' </summary>
    Private Function fp_SetSpecificSecurity(ByVal pModuleID As Short, ByVal pSecurityItem As Short, ByVal pValue As Short) As Boolean
        '----------------------------------------------------------------------------------------------
        ' Description : set the item in Security table
        ' Parameter   : pModuleId = the id of module in which we want to change security options
        '               pSecurityItem = item no
        '                               if checking security for a "complete module" pass 
        '                               pSecurityItem = 0
        '               pValue = 0 no access to the date
        '                      = 1 can access 
        '                      = 2 readonly
        ' Return      : True if settings applied successfully 
        '                       else return false 
        '----------------------------------------------------------------------------------------------
        Dim I, J As Integer
        Dim MyDr As DataRow
        Dim strInfo As String
        Dim strValue As String
        Dim SecurityItems() As String
        Dim arrCount As Integer
        Dim strSQLStatement As String
        Dim cmdCB As OleDbCommandBuilder
        Dim adpDA As OleDbDataAdapter
        Dim dstGlobal As DataSet
        Try
            '----------- set for every empolyee ID with pModuleID in Security Table 
            strSQLStatement = "SELECT * FROM SecurityTable Where EmployeeID <> 'SUPERVISOR' AND ModuleID = " & pModuleID & ";"
            dstGlobal = New DataSet
            adpDA = New OleDbDataAdapter(New OleDbCommand(strSQLStatement, Session("cnGlobal")))
            cmdCB = New OleDbCommandBuilder(adpDA)
            ' OverwriteChanges makes the generated UPDATE match rows by primary key only. The
            ' selected columns must therefore include a key, and changes made by others since Fill
            ' are overwritten without a concurrency error.
            cmdCB.ConflictOption = ConflictOption.OverwriteChanges
            adpDA.Fill(dstGlobal, "Security")
            For Each MyDr In dstGlobal.Tables("Security").Rows
                ' read all info stored in Settings
                strValue = ""
                ' A null Settings makes CStr throw, which goes to the Catch and returns False. A
                ' string ending in "|" splits into a final empty element, which the rebuild loop
                ' below handles.
                SecurityItems = Split(CStr(MyDr.Item("Settings")), "|")
                arrCount = SecurityItems.Length
                ' Grows the array when it has too few positions and fills the new slots with "0".
                ' Example: "1|0||" splits into 4 elements; for item 5 it grows to 6, and indices 4
                ' and 5 become "0" before index 5 is set.
                If pSecurityItem > (arrCount - 1) Then
                    ReDim Preserve SecurityItems(pSecurityItem)
                    ' put 0 in all new security items.
                    For J = arrCount To pSecurityItem
                        SecurityItems(J) = "0"
                    Next
                End If
                ' The index exists at this point because the array was grown above if needed.
                SecurityItems(pSecurityItem) = CStr(pValue)
                ' read strValue
                ' before read replace "" with "0" in all details.
                For I = 0 To SecurityItems.Length - 1
                    ' Skips only a blank last element, the one Split leaves after a trailing "|".
                    ' Example: "1|0||" with item 2 set to 1 gives ["1","0","1",""], which rebuilds
                    ' as "1|0|1|"; the result always ends with "|".
                    If (I = SecurityItems.Length - 1) And SecurityItems(I) = "" Then
                        Continue For
                    End If
                    ' Interior blanks become "0". In the grown example above, the old trailing
                    ' blank at index 3 is now interior, so the result is "1|0|0|0|0|1|".
                    If SecurityItems(I) = "" Then
                        SecurityItems(I) = "0"
                    End If
                    strValue = strValue & SecurityItems(I) & "|"
                Next I
                ' Every matched row gets the new string and a LastUpdated stamp, even if its
                ' Settings text did not change.
                MyDr.BeginEdit()
                MyDr.Item("Settings") = strValue
                MyDr.Item("LastUpdated") = Now
                MyDr.EndEdit()
            Next
            ' With no matching rows nothing was edited, HasChanges is False and no update is sent.
            If dstGlobal.HasChanges Then
                adpDA.Update(dstGlobal.Tables("Security"))
            End If
            ' Clears the locals so the template pass starts from a fresh DataSet, adapter and
            ' command builder. The loop that follows repeats the same rewrite on the other table.
            I = 0
            J = 0
            arrCount = 0
            MyDr = Nothing
            strInfo = Nothing
            Erase SecurityItems
            strValue = Nothing
            adpDA = Nothing
            cmdCB = Nothing
            dstGlobal = Nothing
            dstGlobal = New DataSet
            ' Template rows are filtered by SettingName, so the eight listed templates keep their
            ' stored Settings.
            strSQLStatement = "SELECT * FROM EmpSecurityTemplate " & _
                "Where SettingName NOT IN ('Billing and AP', 'Billing Only', 'Default', 'Full Access', 'Manager Level Access', 'Principal', 'Time and Expense Only', 'Time Entry Only')" & _
                " AND ModuleID = " & pModuleID & ";"
            adpDA = New OleDbDataAdapter(New OleDbCommand(strSQLStatement, Session("cnGlobal")))
            cmdCB = New OleDbCommandBuilder(adpDA)
            cmdCB.ConflictOption = ConflictOption.OverwriteChanges
            adpDA.Fill(dstGlobal, "SecurityTemplate")
            For Each MyDr In dstGlobal.Tables("SecurityTemplate").Rows
                ' read all info stored in Settings
                strValue = ""
                SecurityItems = Split(CStr(MyDr.Item("Settings")), "|")
                arrCount = SecurityItems.Length
                If pSecurityItem > (arrCount - 1) Then
                    ReDim Preserve SecurityItems(pSecurityItem)
                    ' put 0 in all new security items.
                    For J = arrCount To pSecurityItem
                        SecurityItems(J) = "0"
                    Next
                End If
                SecurityItems(pSecurityItem) = CStr(pValue)
                ' read strValue
                ' before read replace "" with "0" in all details.
                For I = 0 To SecurityItems.Length - 1
                    If (I = SecurityItems.Length - 1) And SecurityItems(I) = "" Then
                        Continue For
                    End If
                    If SecurityItems(I) = "" Then
                        SecurityItems(I) = "0"
                    End If
                    strValue = strValue & SecurityItems(I) & "|"
                Next I
                MyDr.BeginEdit()
                MyDr.Item("Settings") = strValue
                MyDr.Item("LastUpdated") = Now
                MyDr.EndEdit()
            Next
            If dstGlobal.HasChanges Then
                adpDA.Update(dstGlobal.Tables("SecurityTemplate"))
            End If
            '--------------------------------------------------------------------------

            fp_SetSpecificSecurity = True
        Catch Ex As Exception
            ' Reached on a failure in either pass. Employee rows already saved by the first Update
            ' stay saved when the template pass fails.
            gp_ExceptionHandler(Ex, False, "")
            fp_SetSpecificSecurity = False
        End Try
    End Function
    ''' <summary>
    ''' These link handlers pass straight to mdlOptimize and show no message of their own.
    ''' </summary>
    Protected Sub LnkOptimizeTimeEntryTable_Click(sender As Object, e As System.EventArgs) Handles LnkOptimizeTimeEntryTable.Click
        mdlOptimize.gp_OptimizeTimeEntries()
    End Sub
    Protected Sub LnkOptimizeExpLogTable_Click(sender As Object, e As System.EventArgs) Handles LnkOptimizeExpLogTable.Click
        mdlOptimize.gp_OptimizeExpenseEntries()
    End Sub

    Protected Sub LnkOptimizeOtherTables_Click(sender As Object, e As System.EventArgs) Handles LnkOptimizeOtherTables.Click
        mdlOptimize.gp_OptimizeOtherTables()
    End Sub

    Protected Sub LnkOptimizeViews_Click(sender As Object, e As System.EventArgs) Handles LnkOptimizeViews.Click
        mdlOptimize.gp_OptimizeViews(True, False)
    End Sub

    Private Sub btnTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestConnection.Click
        ' An empty return means success; any other text is treated as the error and shown in the
        ' failure alert.
        Dim strError As String = BRINOMEXCalendarEvent.TestConnection(True)
        If strError <> String.Empty Then
            Alert.Show("Connection failed : " & strError, "Test Connection", False, "", Page.Title)
        Else
            Alert.Show("Connection was successfully established with the exchange server.", "Test Connection", True, "", Page.Title)
        End If

    End Sub

    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The onkeypress attribute returns the handler's result, so a false return from
        ' checkPhoneFax cancels the keystroke in the browser.
        Me.txtSSTimeIncr.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
    End Sub

End Class
