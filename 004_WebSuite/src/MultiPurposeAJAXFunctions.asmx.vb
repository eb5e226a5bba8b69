Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Data.OleDb
Imports System.Web.Script.Services
Imports System.Web

Partial Public Class MultiPurposeAJAXFunctions
    Inherits BasePage

    ''' <summary>
    ''' Saves a single ToDo time entry after checking the time entry rules.
    ''' </summary>
    ''' <param name="pTEdate">Date of the time entry to be saved in string format</param>
    ''' <param name="pEmployeeID">Employee ID in String format</param>
    ''' <param name="pActivityID">Activity ID in string format</param>
    ''' <param name="paHours">Hours</param>
    ''' <param name="pProjectID">Project ID in string format</param>
    ''' <param name="pDescription">Description in string format</param>
    ''' <param name="pMemo">Memo in string format</param>
    ''' <returns>"True" if successfully saved, otherwise an error/warning message string</returns>
	<WebMethod(EnableSession:=True), System.Web.Script.Services.ScriptMethod(UseHttpGet:=False)> _
    Public Function saveTimeEntryTODO(pTEdate As String, pEmployeeID As String, pActivityID As String, paHours As String, pProjectID As String, pDescription As String, pMemo As String) As String
        '-- TimeEntry object, filled by the rule check
        Dim oTimeEntry As WebSuite.BQWS_TimeEntry.TimeEntry = Nothing
        Dim strSQL As String
        Dim strBillable As String
        Dim strProjectControlOff As String
        Dim sReturn As String

        ' Call the function which checks all TEX entries for warnings/errors
        sReturn = gf_CheckTimeEntryRules(oTimeEntry, pTEdate, pEmployeeID, pActivityID, paHours, pProjectID, pDescription, pMemo, "")

        ' A non-empty result is a warning or error from the rule check, and it is returned before
        ' anything is saved. Past this point the code relies on oTimeEntry having been filled by
        ' that check.
        If sReturn <> "" Then
            Return sReturn
        End If

        If Not oTimeEntry.ActivityTable Is Nothing Then
            If oTimeEntry.ActivityTable.Rows.Count > 0 Then
                oTimeEntry.Billable = oTimeEntry.ActivityTable.Rows(0)("ActivityBillable")
            End If
        End If

        strSQL = ""
        strBillable = ""

        '--Check the project control off field
        strProjectControlOff = oTimeEntry.ProjectTable.Select("ProjectID='" & Replace(pProjectID, "'", "''") & "'")(0)("ProjectControlOff") & ""
        '** Security for Activity only
        If gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 22) = False Then
            ' When security setting 22 is off, the billable override comes from the employee
            ' control row for pEmployeeID. Otherwise it comes from the
            ' project control row, but only when the project's control is not switched off ("-1").
            strSQL = "SELECT Billable FROM EmployeeControl WHERE ControlType=2 AND EmployeeID ='" & Replace(pEmployeeID, "'", "''") & "' AND ControlID = '" & Replace(pActivityID, "'", "''") & "';"
            strBillable = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

        ElseIf strProjectControlOff <> "-1" Then '** No projects are set to off
            strSQL = "SELECT Billable FROM ProjectControl WHERE ControlType=2 AND ProjectID ='" & Replace(pProjectID, "'", "''") & "' AND ControlID = '" & Replace(pActivityID, "'", "''") & "';"
            strBillable = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
        End If

        ' An empty result means no control row was found, so the activity's own billable flag
        ' stays.
        If Not strBillable = "" Then
            ' Any value other than "0" counts as billable. Billable is stored as 0 or -1.
            If strBillable = "0" Then
                oTimeEntry.Billable = CInt("0")
            Else
                oTimeEntry.Billable = CInt("-1")
            End If
        End If

        Session("MinTimeIncrement") = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TIMEINCR", "0.25", False, ""))
        '** Set Default
        If Session("MinTimeIncrement") = "" Then
            ' The setting can come back empty, so 0.25 is the fallback time increment.
            Session("MinTimeIncrement") = "0.25"
        End If

        oTimeEntry.MinimumTimeIncrement = (CDec(gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement"))))

        Dim strEvaluateApplyToBHoursOnly As String = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_B_HOURS_ONLY", 0, False, "")
        '--default to not override
        If Not IsNumeric(strEvaluateApplyToBHoursOnly) Then
            ' A non-numeric setting is treated as 0, which means EvaluateApplyToBHoursOnly is
            ' False.
            strEvaluateApplyToBHoursOnly = 0
        End If

        If CInt(strEvaluateApplyToBHoursOnly) = 0 Then
            oTimeEntry.EvaluateApplyToBHoursOnly = False
        Else
            oTimeEntry.EvaluateApplyToBHoursOnly = True
        End If

        If Not oTimeEntry.ProjectTable Is Nothing Then
            If oTimeEntry.ProjectTable.Rows.Count > 0 Then
                ' Project accounts take precedence. Appending "" turns a DBNull into an empty
                ' string, which the activity fallback below checks for.
                oTimeEntry.TEIncomeAccountID = oTimeEntry.ProjectTable.Rows(0)("IncomeAccountID") & ""
                oTimeEntry.TEExpenseAccountID = oTimeEntry.ProjectTable.Rows(0)("ExpenseAccountID") & ""
            End If
        End If

        If Not oTimeEntry.ActivityTable Is Nothing Then
            If oTimeEntry.ActivityTable.Rows.Count > 0 Then
                ' Activity accounts only fill accounts the project left blank.
                If oTimeEntry.TEIncomeAccountID = String.Empty Then
                    oTimeEntry.TEIncomeAccountID = oTimeEntry.ActivityTable.Rows(0)("IncomeAccountID") & ""
                End If

                If oTimeEntry.TEExpenseAccountID = String.Empty Then
                    oTimeEntry.TEExpenseAccountID = oTimeEntry.ActivityTable.Rows(0)("ExpenseAccountID") & ""
                End If

                '15-0505-1116 TTP 102
                oTimeEntry.Other1 = oTimeEntry.ActivityTable.Rows(0)("Other1") & ""
                oTimeEntry.Other2 = oTimeEntry.ActivityTable.Rows(0)("Other2") & ""
                oTimeEntry.Other3 = oTimeEntry.ActivityTable.Rows(0)("Other3") & ""
                oTimeEntry.Other4 = oTimeEntry.ActivityTable.Rows(0)("Other4") & ""
                oTimeEntry.Other5 = oTimeEntry.ActivityTable.Rows(0)("Other5") & ""
                oTimeEntry.Other6 = oTimeEntry.ActivityTable.Rows(0)("Other6") & ""
            End If
        End If

        oTimeEntry.TEClassification = gf_CheckSFSClassification(pProjectID, pActivityID, pEmployeeID)

        GetClassFromProjectActivityExpense(HttpContext.Current, pProjectID, pActivityID, oTimeEntry.ClassID, oTimeEntry.ClassName, False)
        ' gf_GetClassification is consulted only when the classification check returned nothing.
        If (oTimeEntry.TEClassification = "") Then
            oTimeEntry.TEClassification = gf_GetClassification(oTimeEntry.TEClassification, pProjectID, pEmployeeID)
        End If

        'Set other fields
        oTimeEntry.TEDate = "#" & If(pTEdate = String.Empty, Now.Date, pTEdate) & "#"
        oTimeEntry.EmployeeID = pEmployeeID.Trim
        oTimeEntry.ActivityID = pActivityID.Trim
        oTimeEntry.aHours = paHours.Trim
        oTimeEntry.TEHours = paHours.Trim
        oTimeEntry.ProjectID = pProjectID.Trim

        '/*  12-0216-1035 Don't put ToDo when already done */
        'Rev 11-1006-1472 TTP 1472
        If (pDescription.Contains("ToDo")) Then
            oTimeEntry.Description = pDescription.Trim
        Else
            oTimeEntry.Description = "ToDo : " & pDescription.Trim
        End If

        oTimeEntry.ShowMemoOnInvoice = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")
        oTimeEntry.ShowMemoOnJournal = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")

        '-- remove " character
        oTimeEntry.Memo = gf_CleanString(pMemo)

        Dim inserted As Boolean
        inserted = oTimeEntry.InsertTimeEntry("TODO")

        If inserted Then
            ' The Boolean True is returned as the string "True", which callers treat as success.
            Return inserted
        Else
            Return oTimeEntry.ReturnMessage
        End If

    End Function
End Class
