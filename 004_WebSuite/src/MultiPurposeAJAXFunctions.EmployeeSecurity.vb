Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Web
Imports System.Web.UI

Partial Public Class MultiPurposeAJAXFunctions
    Inherits BasePage

    ''' <summary>
    ''' Writes a new invoice template value into one of three Project columns, choosing the column
    ''' from the invoice kind in pIsInvStandardJointOrManual. It responds "Invoice Template Updated"
    ''' after the query runs, or "0" when the kind parameter is absent or any step throws.
    ''' </summary>
    Protected Sub fp_UpdateInvoiceTemplate()
        Dim lsSql As String = ""
        Dim lsType As String = ""
        Try
            ' VB.IsNothing catches a request where the parameter was never sent; an empty string
            ' still passes through to the Select.
            If VB.IsNothing(Request.Params("pIsInvStandardJointOrManual")) Then
                Response.Write("0")
                Exit Sub
            Else
                ' Only these three exact labels, compared case-sensitively, map to a column name;
                ' any other text leaves lsType empty. The column name in the statement below comes
                ' only from this mapping and never from request text.
                Select Case Request.Params("pIsInvStandardJointOrManual")
                    Case "Standard Invoice"
                        lsType = "ProjectInvoiceFile"
                    Case "Manual Invoice"
                        lsType = "ProjectMIFile"
                    Case "Joint Invoice"
                        lsType = "ProjectJointInvFile"
                End Select
                ' Single quotes in the template value and project ID are doubled so they stay
                ' inside the quoted SQL literals, e.g. O'Brien becomes O''Brien.
                lsSql = "UPDATE Project SET " & lsType & "='" & Replace(Request.Params("pNewInvTemplate"), "'", "''") & "'"
                lsSql = lsSql & " WHERE ProjectID='" & Replace(Request.Params("pProjectID"), "'", "''") & "';"
                ' The scalar result is ignored; the call is used only to run the UPDATE on the
                ' connection held in the session.
                gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
                Response.Write("Invoice Template Updated")
            End If
        Catch Excep As Exception
            Response.Write("0")
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a security template named txtTemplate already exists in EmpSecurityTemplate.
    ''' It writes "true" when at least one row matches, and "false" when none match or the lookup
    ''' throws, so an error reads the same as an unused name.
    ''' </summary>
    Protected Sub fp_ValidateSecurityProfileTemplate()
        Try
            ' Count(*) comes back through gf_ExecuteQueryScalar and is compared with zero through
            ' late binding; the extra "" argument is passed through as given.
            If gf_ExecuteQueryScalar("Select Count(*) From EmpSecurityTemplate WHERE SettingName='" & Replace(Context.Request.Form("txtTemplate"), "'", "''") & "';", Session("cnGlobal"), "") > 0 Then
                Response.Write("true")
            Else
                Response.Write("false")
            End If
        Catch Excep As Exception
            Response.Write("false")
        End Try
    End Sub

    ''' <summary>
    ''' Applies a pending security-settings change held in Session("Security_UpdateValues"), chosen
    ''' by pOperation and yesNo. It either rewrites SecurityTable rows from the stored values or
    ''' from EmpSecurityTemplate, or detaches employees from a template by setting EmpNSS to
    ''' 'Custom'. It responds "false" after any branch completes, including when no pOperation
    ''' matches, and "0" on any exception.
    ''' </summary>
    Protected Sub fp_UpdateEmployeeSecurity()
        Dim lSql As String = ""
        Dim PreviousValues() As String
        Dim NewValues() As String
        Dim lcDataAdapter As OleDbDataAdapter
        Dim lcDataSet As DataSet
        Dim loCommand As OleDbCommandBuilder
        Try
            lSql = ""

            Dim TempArray() As String
            ' The session string must hold two halves joined by Chr(251), each a
            ' Chr(254)-separated list. A missing session value throws here, and a string without
            ' Chr(251) throws at TempArray(1); both end in the "0" response with nothing written.
            TempArray = Session("Security_UpdateValues").ToString.Split(Chr(251))
            ' PreviousValues(0) is used as a numeric ModuleID in most branches but as a template
            ' name in SAVE_TEMPLATE. PreviousValues(1) is a whole module Settings string, and
            ' PreviousValues(2) a template name matched against EmpNSS.
            PreviousValues = TempArray(0).Split(Chr(254))
            ' NewValues(1) supplies the Settings tail copied into ModuleID 0 rows. NewValues(3) is
            ' matched against EmpNSS, or against EmployeeID in the last branch.
            NewValues = TempArray(1).Split(Chr(254))

            ' pOperation selects one of five branches; an unknown or missing value skips them all
            ' but still clears the session value and answers "false".
            If Context.Request.Form("pOperation") = "UPDATE" Then  '//UPDATE EMPLOYEE'S TEMPLATE WITH THE NEW SETTINGS
                If Context.Request.Form("yesNo") = "YES" Then '//MODIFIED A VALUE
                    lcDataSet = New DataSet()
                    ' Selects the module-0 row and the row of the module in PreviousValues(0) for
                    ' every employee whose EmpNss equals the template in PreviousValues(2).
                    ' lf_SqlNumber throws on a non-numeric module ID, which aborts the request
                    ' before any write.
                    lSql = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmpNss='" & lf_SqlText(PreviousValues(2)) & "' AND (SecurityTable.ModuleID=0 OR SecurityTable.ModuleID=" & lf_SqlNumber(PreviousValues(0)) & ");"
                    lcDataAdapter = New OleDbDataAdapter(lSql, CType(Session("cnGlobal"), OleDbConnection))
                    lcDataAdapter.Fill(lcDataSet, "SecurityUpdate")
                    If lcDataSet.Tables("SecurityUpdate").Rows.Count > 0 Then
                        Dim loDataAdapter As OleDbDataAdapter

                        ' WHERE 1=2 returns no rows but gives the command builder SecurityTable's
                        ' schema, since commands cannot be generated from the joined SELECT above.
                        ' The generated commands are then attached to the adapter holding the
                        ' joined rows.
                        loDataAdapter = New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", CType(Session("cnGlobal"), OleDbConnection))
                        loCommand = New OleDbCommandBuilder(loDataAdapter)
                        ' OverwriteChanges makes the generated UPDATE match rows by primary key
                        ' instead of by every original column value. A row changed elsewhere since
                        ' the Fill is therefore overwritten rather than raising a concurrency
                        ' error.
                        loCommand.ConflictOption = ConflictOption.OverwriteChanges

                        lcDataAdapter.InsertCommand = loCommand.GetInsertCommand
                        lcDataAdapter.UpdateCommand = loCommand.GetUpdateCommand
                        lcDataAdapter.DeleteCommand = loCommand.GetDeleteCommand

                        For Each lDataRow As DataRow In lcDataSet.Tables("SecurityUpdate").Rows
                            If lDataRow("ModuleID") = 0 Then
                                ' Keeps the row's own text before its first "|" and takes
                                ' everything from NewValues(1)'s first "|" to its end. For
                                ' example, "A|1|0" with NewValues(1) "B|0|1" becomes "A|0|1". If
                                ' either string lacks "|", IndexOf gives -1 and Substring throws,
                                ' ending the request with "0".
                                lDataRow("Settings") = lDataRow("Settings").ToString.Substring(0, lDataRow("Settings").ToString.IndexOf("|")) & NewValues(1).ToString.Substring(NewValues(1).ToString.IndexOf("|"), NewValues(1).ToString.Length - NewValues(1).ToString.IndexOf("|"))
                            Else
                                ' Each non-zero module row among the selected ones receives the
                                ' whole PreviousValues(1) string.
                                lDataRow("Settings") = PreviousValues(1)
                            End If
                            ' LastUpdated gets the current UTC time for each modified row; rows
                            ' change only in memory until the Update call below.
                            lDataRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        Next

                        ' Update sends one generated UPDATE per modified row; no transaction is
                        ' opened here, so a failure part-way leaves earlier rows written.
                        lcDataAdapter.Update(lcDataSet.Tables("SecurityUpdate"))
                    End If
                Else
                    ' When yesNo is not "YES", employees on the template lose it: EmpNSS becomes
                    ' 'Custom' and LastUpdated is refreshed.
                    lSql = "UPDATE Employee SET EmpNSS = 'Custom'"
                    ' The date literal depends on the session's provider: a quoted ISO string for
                    ' "SQL" in any letter case, otherwise an unquoted number from
                    ' gf_GetDecimalDate.
                    If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        lSql = lSql & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                    Else
                        lSql = lSql & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                    End If
                    lSql = lSql & " WHERE EmpNSS ='" & lf_SqlText(PreviousValues(2)) & "';"
                    gf_ExecuteQuery(Session("cnGlobal"), lSql)
                End If
            ElseIf Context.Request.Form("pOperation") = "SAVE_UPDATE" Then  '//SAVE THE CUSTOMIZED SETTINGS TO A NEW TEMPLATE
                If Context.Request.Form("yesNo") = "YES" Then '//MODIFIED A VALUE
                    lcDataSet = New DataSet()
                    ' Unlike UPDATE, this branch selects employees by the template named in
                    ' NewValues(3), but it still takes the module ID from PreviousValues(0).
                    lSql = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmpNss='" & lf_SqlText(NewValues(3)) & "' AND (SecurityTable.ModuleID=0 OR SecurityTable.ModuleID=" & lf_SqlNumber(PreviousValues(0)) & ");"
                    lcDataAdapter = New OleDbDataAdapter(lSql, CType(Session("cnGlobal"), OleDbConnection))
                    lcDataAdapter.Fill(lcDataSet, "SecurityUpdate")
                    If lcDataSet.Tables("SecurityUpdate").Rows.Count > 0 Then
                        Dim loDataAdapter As OleDbDataAdapter

                        loDataAdapter = New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", CType(Session("cnGlobal"), OleDbConnection))
                        loCommand = New OleDbCommandBuilder(loDataAdapter)
                        loCommand.ConflictOption = ConflictOption.OverwriteChanges

                        lcDataAdapter.InsertCommand = loCommand.GetInsertCommand
                        lcDataAdapter.UpdateCommand = loCommand.GetUpdateCommand
                        lcDataAdapter.DeleteCommand = loCommand.GetDeleteCommand

                        For Each lDataRow As DataRow In lcDataSet.Tables("SecurityUpdate").Rows
                            If lDataRow("ModuleID") = 0 Then
                                lDataRow("Settings") = lDataRow("Settings").ToString.Substring(0, lDataRow("Settings").ToString.IndexOf("|")) & NewValues(1).ToString.Substring(NewValues(1).ToString.IndexOf("|"), NewValues(1).ToString.Length - NewValues(1).ToString.IndexOf("|"))
                            Else
                                lDataRow("Settings") = PreviousValues(1)
                            End If
                            lDataRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        Next

                        lcDataAdapter.Update(lcDataSet.Tables("SecurityUpdate"))
                    End If

                    ' After the settings rows are written, every employee on the NewValues(3)
                    ' template moves to the template named in PreviousValues(2). This runs even
                    ' when no SecurityTable rows were found; when yesNo is not "YES", this branch
                    ' does nothing.
                    lSql = "UPDATE Employee SET EmpNSS = '" & lf_SqlText(PreviousValues(2)) & "'"
                    If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        lSql = lSql & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                    Else
                        lSql = lSql & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                    End If
                    lSql = lSql & " WHERE EmpNSS ='" & lf_SqlText(NewValues(3)) & "';"
                    gf_ExecuteQuery(Session("cnGlobal"), lSql)
                End If
            ElseIf Context.Request.Form("pOperation") = "SAVE_TEMPLATE" Then
                If Context.Request.Form("yesNo") = "YES" Then '//MODIFIED A VALUE
                    '//UPDATE ALL THE EMPLOYEES HAVING THE SAME TEMPLATE
                    Dim lsSQL As String = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmpNSS = '" & lf_SqlText(PreviousValues(0)) & "'"
                    lsSQL = lsSQL & " ;"
                    lcDataAdapter = New OleDbDataAdapter(lsSQL, CType(Session("cnGlobal"), OleDbConnection))
                    lcDataSet = New DataSet()
                    lcDataAdapter.Fill(lcDataSet, "SecurityUpdate")
                    If lcDataSet.Tables("SecurityUpdate").Rows.Count > 0 Then   '//EMPLOYEES HAVING THE SAME TEMPLATE EXIST
                        Dim loDataAdapter As OleDbDataAdapter

                        loDataAdapter = New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", CType(Session("cnGlobal"), OleDbConnection))
                        loCommand = New OleDbCommandBuilder(loDataAdapter)
                        loCommand.ConflictOption = ConflictOption.OverwriteChanges

                        lcDataAdapter.InsertCommand = loCommand.GetInsertCommand
                        lcDataAdapter.UpdateCommand = loCommand.GetUpdateCommand
                        lcDataAdapter.DeleteCommand = loCommand.GetDeleteCommand

                        '//GET THE NEW TEMPLATE SETTINGS
                        Dim lcDataTable As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM EmpSecurityTemplate WHERE SettingName = '" & lf_SqlText(PreviousValues(0)) & "';", True)
                        For Each lDataRowTemplate As DataRow In lcDataTable.Rows
                            ' DataTable.Select picks the employees' rows for this template row's
                            ' module, so modules absent from the template leave employee rows
                            ' untouched, and no missing rows are inserted. For example, template
                            ' rows for modules 0 and 5 update only the employees' module-0 and
                            ' module-5 rows.
                            Dim lDataRowEmployees() As DataRow = lcDataSet.Tables("SecurityUpdate").Select("ModuleID = " & lDataRowTemplate.Item("ModuleID"))
                            For Each lDataRow As DataRow In lDataRowEmployees
                                If lDataRowTemplate("ModuleID") = 0 Then
                                    ' Uses the same splice as above, but the tail after the first
                                    ' "|" comes from the template's module-0 Settings, so each
                                    ' employee keeps its own leading segment.
                                    lDataRow("Settings") = lDataRow("Settings").ToString.Substring(0, lDataRow("Settings").ToString.IndexOf("|")) & lDataRowTemplate("Settings").ToString.Substring(lDataRowTemplate("Settings").ToString.IndexOf("|"), lDataRowTemplate("Settings").ToString.Length - lDataRowTemplate("Settings").ToString.IndexOf("|"))
                                Else
                                    lDataRow("Settings") = lDataRowTemplate("Settings")
                                End If
                                lDataRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                            Next
                        Next

                        lcDataAdapter.Update(lcDataSet.Tables("SecurityUpdate"))
                    End If
                Else
                    ' When the template was saved without a changed value, its employees are
                    ' detached by setting EmpNSS to 'Custom'; LastUpdated is not touched here,
                    ' unlike the other 'Custom' updates.
                    gf_ExecuteQuery(Session("cnGlobal"), "Update Employee SET EmpNSS = 'Custom' WHERE EmpNSS='" & lf_SqlText(PreviousValues(0)) & "';")
                End If
            ElseIf Context.Request.Form("pOperation") = "SAVE_EMPLOYEE" Then  '//CHANGED TEMPLATE AND HAVE MODIFIED SETTINGS AFTER THAT AND CLICK ON SAVE
                Dim lsSql1 As String = ""
                If Context.Request.Form("yesNo") = "YES" Then '//MODIFIED A VALUE FROM THE SELECTED TEMPLATE

                    lcDataSet = New DataSet()
                    ' Selects by the template in NewValues(3) and the module in PreviousValues(0);
                    ' when yesNo is not "YES", this branch writes nothing.
                    lSql = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmpNss='" & lf_SqlText(NewValues(3)) & "' AND (SecurityTable.ModuleID=0 OR SecurityTable.ModuleID=" & lf_SqlNumber(PreviousValues(0)) & ");"
                    lcDataAdapter = New OleDbDataAdapter(lSql, CType(Session("cnGlobal"), OleDbConnection))
                    lcDataAdapter.Fill(lcDataSet, "SecurityUpdate")
                    If lcDataSet.Tables("SecurityUpdate").Rows.Count > 0 Then
                        Dim loDataAdapter As OleDbDataAdapter

                        loDataAdapter = New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", CType(Session("cnGlobal"), OleDbConnection))
                        loCommand = New OleDbCommandBuilder(loDataAdapter)
                        loCommand.ConflictOption = ConflictOption.OverwriteChanges

                        lcDataAdapter.InsertCommand = loCommand.GetInsertCommand
                        lcDataAdapter.UpdateCommand = loCommand.GetUpdateCommand
                        lcDataAdapter.DeleteCommand = loCommand.GetDeleteCommand

                        For Each lDataRow As DataRow In lcDataSet.Tables("SecurityUpdate").Rows
                            If lDataRow("ModuleID") = 0 Then
                                lDataRow("Settings") = lDataRow("Settings").ToString.Substring(0, lDataRow("Settings").ToString.IndexOf("|")) & NewValues(1).ToString.Substring(NewValues(1).ToString.IndexOf("|"), NewValues(1).ToString.Length - NewValues(1).ToString.IndexOf("|"))
                            Else
                                lDataRow("Settings") = PreviousValues(1)
                            End If
                            lDataRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        Next

                        lcDataAdapter.Update(lcDataSet.Tables("SecurityUpdate"))

                        ' Reached only when rows were found: the employees on the NewValues(3)
                        ' template, whose rows were just rewritten, are then marked 'Custom'.
                        lSql = "UPDATE Employee SET EmpNSS = 'Custom'"
                        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                            lSql = lSql & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                        Else
                            lSql = lSql & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                        End If
                        lSql = lSql & " WHERE EmpNSS ='" & lf_SqlText(NewValues(3)) & "';"

                        gf_ExecuteQuery(Session("cnGlobal"), lSql)
                    End If
                End If
            ElseIf Context.Request.Form("pOperation") = "UPDATE_EMPLOYEE_HAVING_SAME_TEMPLATE" Then
                ' YES pushes the stored template's own settings for one module to all its
                ' employees. Otherwise only the employee in NewValues(3) gets the edited values,
                ' and every other employee on the template is detached.
                If Context.Request.Form("yesNo") = "YES" Then
                    '//UPDATE ALL THE EMPLOYEES HAVING THE SAME TEMPLATE AS THE EMPLOYEE UNDER CONSIDERATION
                    Dim lsSQL As String = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmpNSS = '" & lf_SqlText(PreviousValues(2)) & "' AND (SecurityTable.ModuleID=0 OR SecurityTable.ModuleID=" & lf_SqlNumber(PreviousValues(0)) & ")"
                    lsSQL = lsSQL & " ;"
                    lcDataAdapter = New OleDbDataAdapter(lsSQL, CType(Session("cnGlobal"), OleDbConnection))
                    lcDataSet = New DataSet()
                    lcDataAdapter.Fill(lcDataSet, "SecurityUpdate")
                    If lcDataSet.Tables("SecurityUpdate").Rows.Count > 0 Then   '//EMPLOYEES HAVING THE SAME TEMPLATE EXIST
                        Dim loDataAdapter As OleDbDataAdapter

                        loDataAdapter = New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", CType(Session("cnGlobal"), OleDbConnection))
                        loCommand = New OleDbCommandBuilder(loDataAdapter)
                        loCommand.ConflictOption = ConflictOption.OverwriteChanges

                        lcDataAdapter.InsertCommand = loCommand.GetInsertCommand
                        lcDataAdapter.UpdateCommand = loCommand.GetUpdateCommand
                        lcDataAdapter.DeleteCommand = loCommand.GetDeleteCommand

                        '//GET THE NEW TEMPLATE SETTINGS
                        Dim lcDataTable As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM EmpSecurityTemplate WHERE SettingName = '" & lf_SqlText(PreviousValues(2)) & "' AND (ModuleID=0 OR ModuleID=" & lf_SqlNumber(PreviousValues(0)) & ");", True)
                        For Each lDataRowTemplate As DataRow In lcDataTable.Rows
                            Dim lDataRowEmployees() As DataRow = lcDataSet.Tables("SecurityUpdate").Select("ModuleID = " & lDataRowTemplate("ModuleID"))
                            For Each lDataRow As DataRow In lDataRowEmployees
                                If lDataRowTemplate("ModuleID") = 0 Then
                                    lDataRow("Settings") = lDataRow("Settings").ToString.Substring(0, lDataRow("Settings").ToString.IndexOf("|")) & lDataRowTemplate("Settings").ToString.Substring(lDataRowTemplate("Settings").ToString.IndexOf("|"), lDataRowTemplate("Settings").ToString.Length - lDataRowTemplate("Settings").ToString.IndexOf("|"))
                                Else
                                    lDataRow("Settings") = lDataRowTemplate("Settings")
                                End If
                                lDataRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                            Next
                        Next

                        lcDataAdapter.Update(lcDataSet.Tables("SecurityUpdate"))
                    End If

                Else
                    lcDataSet = New DataSet()
                    ' Here NewValues(3) is compared with Employee.EmployeeID, so only that
                    ' employee's module-0 row and module row are rewritten from the stored values.
                    lSql = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmployeeID='" & lf_SqlText(NewValues(3)) & "' AND (SecurityTable.ModuleID=0 OR SecurityTable.ModuleID=" & lf_SqlNumber(PreviousValues(0)) & ");"
                    lcDataAdapter = New OleDbDataAdapter(lSql, CType(Session("cnGlobal"), OleDbConnection))
                    lcDataAdapter.Fill(lcDataSet, "SecurityUpdate")
                    If lcDataSet.Tables("SecurityUpdate").Rows.Count > 0 Then
                        Dim loDataAdapter As OleDbDataAdapter

                        loDataAdapter = New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", CType(Session("cnGlobal"), OleDbConnection))
                        loCommand = New OleDbCommandBuilder(loDataAdapter)
                        loCommand.ConflictOption = ConflictOption.OverwriteChanges

                        lcDataAdapter.InsertCommand = loCommand.GetInsertCommand
                        lcDataAdapter.UpdateCommand = loCommand.GetUpdateCommand
                        lcDataAdapter.DeleteCommand = loCommand.GetDeleteCommand

                        For Each lDataRow As DataRow In lcDataSet.Tables("SecurityUpdate").Rows
                            If lDataRow("ModuleID") = 0 Then
                                lDataRow("Settings") = lDataRow("Settings").ToString.Substring(0, lDataRow("Settings").ToString.IndexOf("|")) & NewValues(1).ToString.Substring(NewValues(1).ToString.IndexOf("|"), NewValues(1).ToString.Length - NewValues(1).ToString.IndexOf("|"))
                            Else
                                lDataRow("Settings") = PreviousValues(1)
                            End If
                            lDataRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        Next

                        lcDataAdapter.Update(lcDataSet.Tables("SecurityUpdate"))
                    End If
                    ' Runs whether or not rows were found: all other employees on the
                    ' PreviousValues(2) template become 'Custom', while the employee in
                    ' NewValues(3) keeps its EmpNSS.
                    gf_ExecuteQuery(Session("cnGlobal"), "Update Employee SET EmpNSS = 'Custom' WHERE EmpNSS='" & lf_SqlText(PreviousValues(2)) & "' AND EmployeeID<>'" & lf_SqlText(NewValues(3)) & "';")
                End If
            End If

            ' The pending change is cleared only on this success path; after a caught exception
            ' the session value stays set.
            Session("Security_UpdateValues") = Nothing
            ' "false" is this method's success response; the caller sees "0" only from the Catch
            ' below.
            Response.Write("false")
        Catch Excep As Exception
            Response.Write("0")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the security template name stored in EmpNSS for employee txtEmployee. It writes "-1"
    ''' when that value is empty, equals Custom in any letter case, or the lookup throws.
    ''' </summary>
    Protected Sub fp_checkUserSecurityProfile()
        Try
            ' Appending "" turns a Nothing result into an empty string, so the comparisons below
            ' need no null check.
            Dim lsTemp As String = gf_ExecuteQueryScalar("Select EmpNSS From Employee WHERE EmployeeID='" & Replace(Context.Request.Form("txtEmployee"), "'", "''") & "';", Session("cnGlobal")) & ""
            If lsTemp <> "" And lsTemp.ToUpper <> "CUSTOM" Then
                Response.Write(lsTemp)
            Else
                Response.Write("-1")
            End If
        Catch ex As Exception
            Response.Write("-1")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a one-line summary of assigned, used and remaining units for the project and expense
    ''' in the query string, counting this entry's pELUnits as used. It writes "No Units have been
    ''' Allocated" when control does not apply or no units are assigned, and an empty string on any
    ''' error.
    ''' </summary>
    Protected Sub fp_GetControlUnitsSummary()
        Try
            Dim lsMessage, lsTempDate As String
            lsMessage = ""
            lsTempDate = Request.QueryString("pCurrentWeekDate").ToString & ""

            Dim lsUsedUnits() As String = Nothing
            ' The week date is parsed with CDate in the server culture and rebuilt through
            ' gf_ConvertDateToString from its day, month and year. A missing or unparseable date
            ' throws and yields the empty response.
            lsTempDate = gf_ConvertDateToString(CDate(lsTempDate).Day, CDate(lsTempDate).Month, CDate(lsTempDate).Year)
            Dim ldTotalUsedUnits As Double = 0
            ' A blank pELUnits becomes 0 so the additions below have a number; the value is then
            ' passed through gf_ConvertUSNumToGlobalDecimal and kept as a string.
            Dim lsELUnits As String = IIf(Request.QueryString("pELUnits").ToString & "" = "", 0, Request.QueryString("pELUnits").ToString)
            lsELUnits = gf_ConvertUSNumToGlobalDecimal(lsELUnits)
            Dim ldAssignedUnits As Double = 0
            Dim lbIsControlHoursUnitsApplicable As Boolean
            ' The code reads ldTotalUsedUnits, ldAssignedUnits and lbIsControlHoursUnitsApplicable
            ' after this call and relies on it to fill them; -1 is passed as a fixed argument.
            gp_CheckControlHoursUnits(HttpContext.Current.Session, Request.QueryString("pProjectID").ToString & "", Request.QueryString("pEmployeeID").ToString & "", Request.QueryString("pExpenseID").ToString & "", -1, ldTotalUsedUnits, ldAssignedUnits, lbIsControlHoursUnitsApplicable, Request.QueryString("pELID").ToString & "", lsTempDate & "")
            If lbIsControlHoursUnitsApplicable = True Then
                If ldAssignedUnits > 0 Then
                    ' ldTotalUsedUnits + lsELUnits adds a Double and a String, so VB converts the
                    ' string to Double under the current culture. For example, 40 assigned, 25
                    ' already used and pELUnits 5 give "Used = 30" and "Left = 10"; Left turns
                    ' negative when usage exceeds the assignment.
                    lsMessage = "For " & Request.QueryString("pProjectID").ToString & " and " & Request.QueryString("pExpenseID").ToString & " combination: " & _
                                " Assigned Units = " & ldAssignedUnits & ",  " & _
                                " Used = " & (ldTotalUsedUnits + lsELUnits) & ",  " & _
                                " Left = " & (ldAssignedUnits - (ldTotalUsedUnits + lsELUnits))
                End If
            End If
            If lsMessage <> "" Then
                Response.Write(lsMessage)
            Else
                Response.Write("No Units have been Allocated")
            End If
        Catch ex As Exception
            Response.Write("")
        End Try
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal, e.g. it's
    ''' becomes it''s; the text is otherwise unchanged.
    ''' </summary>
    Private Function lf_SqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Accepts only text that parses as a Long under the invariant culture and returns its
    ''' canonical form, so " 007" becomes "7" and "5x" throws FormatException. Callers place the
    ''' result unquoted in SQL, and the throw aborts the calling request.
    ''' </summary>
    Private Function lf_SqlNumber(ByVal value As String) As String
        Return Long.Parse(value, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
