Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Serialization
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports WebSuite.BQENUMS

Partial Public Class MultiPurposeAJAXFunctions
    Inherits WebSuite.BasePage

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Page_Load first checks the session, then compares the upper-cased "operation" query value
    ''' against each known name, so the client may send it in any case. The matching branch writes
    ''' its plain-text or JSON answer straight into the response. A name that matches no branch, or
    ''' the GETEMAILIDSFORPATCHNOTIFICATION branch, leaves the body empty.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Work goes ahead only when the "ID" stored in the session equals the current SessionID.
        ' Otherwise an empty body is sent and Response.End stops the request before any operation
        ' runs.
        If Session("ID") <> Session.SessionID Then
            Response.Write("")
            Response.End()
        End If
        If Request.QueryString("operation").ToUpper() = "GETPTOHOURS" Then
            getPTOHours()
        ElseIf Request.QueryString("operation").ToUpper() = "GETFEESCHEDULEDETAIL" Then
            getFeeScheduleDetail()
        ElseIf Request.QueryString("operation").ToUpper() = "GETTIMEENTRYRATES" Then
            getTimeEntryRates()
        ElseIf Request.QueryString("operation").ToUpper() = "GETEXPENSECOST" Then
            getExpenseCost()
        ElseIf Request.QueryString("operation").ToUpper() = "GETELMOREOPTIONSISTTIME" Then
            getELMoreOptionsIstTime()
        ElseIf Request.QueryString("operation").ToUpper() = "GETTEMOREOPTIONSISTTIME" Then
            getTEMoreOptionsIstTime()
        ElseIf Request.QueryString("operation").ToUpper() = "GETREMINDERDATA" Then
            ' Reminder data is looked up relative to the server's current time.
            fp_getReminder(Now())

        ElseIf Request.QueryString("operation").ToUpper() = "GETMESSAGEDATA" Then
            fp_getMessage()

        ElseIf Request.QueryString("operation").ToUpper() = "GETMEMORIZEDINVOICES" Then
            fp_getMemorizedInvoices()

        ElseIf Request.QueryString("operation").ToUpper() = "GETPROJECTGROUPDATA" Then
            Dim qrs = Request.Params.AllKeys(3) 'TRUCO TO GET SESSION () ELSE TRY AGAIN
            gp_getProjectGroupsDetails()

        ElseIf Request.QueryString("operation").ToUpper() = "GETLOGGEDINUSERS" Then
            fp_getLoggedInUsers()

        ElseIf Request.QueryString("operation").ToUpper() = "SETLOGGEDINUSERSDATA" Then
            fp_SetLoggedInUsersData()

        ElseIf Request.QueryString("operation").ToUpper() = "GETEMAILIDSFORPATCHNOTIFICATION" Then

        ElseIf Request.QueryString("operation").ToUpper() = "GETREPORTDESCRIPTION" Then
            fp_getReportDescription()

        ElseIf Request.QueryString("operation").ToUpper() = "GETEXPENSEPARTOFCONTRACTAMOUNT" Then
            fp_GetExpensePartOfContractAmount()

        ElseIf Request.QueryString("operation").ToUpper() = "GETCONTROLHOURSSUMMARY" Then
            fp_GetControlHoursSummary()

        ElseIf Request.QueryString("operation").ToUpper() = "UPDATEINVOICETEMPLATE" Then
            fp_UpdateInvoiceTemplate()
        ElseIf Request.QueryString("operation").ToUpper() = "VALIDATESECURITYPROFILETEMPLATE" Then
            fp_ValidateSecurityProfileTemplate()

        ElseIf Request.QueryString("operation").ToUpper() = "UPDATEEMPLOYEESECURITY" Then
            fp_UpdateEmployeeSecurity()

        ElseIf Request.QueryString("operation").ToUpper() = "CHECKUSERSECURITYPROFILE" Then
            fp_checkUserSecurityProfile()

        ElseIf Request.QueryString("operation").ToUpper() = "GETCONTROLUNITSSUMMARY" Then
            fp_GetControlUnitsSummary()

        ElseIf Request.QueryString("operation").ToUpper() = "TEMPLATEDELETECONFIRMATION" Then
            fp_TemplateDeleteConfirmation()

        ElseIf Request.QueryString("operation").ToUpper() = "RESETCURRENTBRIDSESSION" Then
            mdlTimeExpense.gp_ResetTEEL(False)

        ElseIf Request.QueryString("operation").ToUpper() = "DELETELINKEDFILES" Then
            ' Linked files are deleted only when the session holds a "HasLinkedFiles" value, and
            ' that value is handed to the delete routine.
            If Not HttpContext.Current.Session("HasLinkedFiles") Is Nothing Then

                fp_DeleteLinkedFilesForUnsavedPayments(HttpContext.Current.Session("HasLinkedFiles"))

            End If

        ElseIf Request.QueryString("operation").ToUpper() = "GETDATES" Then
            fp_GetDateRangeOptions()

        ElseIf Request.QueryString("operation").ToUpper() = "GETSUMMARY" Then
            fp_CalculateAvgValuesForPayDetails()

        ElseIf Request.QueryString("operation").ToUpper() = "FP_SAVETODO_TE" Then
            ' All seven time-entry values are passed on as raw query-string text; a parameter the
            ' client leaves out arrives as Nothing.
            fp_SaveTODO(Request.QueryString("pTEdate"), Request.QueryString("pEmployeeID"), Request.QueryString("pActivityID"), Request.QueryString("paHours"), Request.QueryString("pProjectID"), Request.QueryString("pDescription"), Request.QueryString("pMemo"))
        ElseIf Request.QueryString("operation").ToUpper() = "FILTERSERVICEEXPENSE" Then
            fp_FillServiceExpenseItems(Request.QueryString("Option"), Request.QueryString("ProjectID"), Request.QueryString("Filters"))

        ElseIf Request.QueryString("operation").ToUpper() = "TYPEAHEAD" Then
            ' The lookup runs only when "sqlQuery" is present and non-empty; its text becomes the
            ' query executed by fp_GetTypeAheadList.
            If Not Request.QueryString("sqlQuery") Is Nothing AndAlso Request.QueryString("sqlQuery").Length > 0 Then
                fp_GetTypeAheadList(Request.QueryString("sqlQuery"))
            End If

        ElseIf Request.QueryString("operation").ToUpper() = "GETPROJECTLISTFORBR" Then
            GetProjectListBR()

        ElseIf Request.QueryString("operation").ToUpper() = "POSTUPDATESELECTIONFLAG" Then
            If Not Request.QueryString("action") Is Nothing Then
                PostUpdateSelectionFlag(Request.QueryString("action"))
            End If

        ElseIf Request.QueryString("operation").ToUpper() = "TEELLINKEDTOAP" Then
            If Not Request.QueryString("TEELID") Is Nothing Then
                checkIfTEELLinkedToAP(Request.QueryString("TEELID"))
            End If

        ElseIf Request.QueryString("operation").ToUpper() = "GETMINIMUMHOURS" Then
            fp_GetActivityHours()


        ElseIf Request.QueryString("operation").ToUpper() = "SETPROJECTCONTROLTODO" Then
            ' Both IDs must be present before the to-do session tables are rebuilt; if either is
            ' missing, nothing is written back.
            If Not Request.QueryString("currentEmployeeID") Is Nothing AndAlso
            Not Request.QueryString("currentProjectID") Is Nothing Then
                updateTODOSessions(Request.QueryString("currentEmployeeID"), Request.QueryString("currentProjectID"))
            End If

        ElseIf Request.QueryString("operation").ToUpper() = "STOPQBPROGRESSBAR" Then
            fpQBUpdateStopProgressBar(Request.QueryString("qbSessionID"))
        ElseIf Request.QueryString("operation").ToUpper() = "UPDATEPROGRESS" Then
            fpQBUpdateProgressBar(Request.QueryString("qbSessionID"))
        ElseIf Request.QueryString("operation").ToUpper() = "INITIALSYNCCANCEL" Then
            If Not Request.QueryString("InitialSyncCancelPressed") Is Nothing Then
                fpQInitialSyncCancelled(Request.QueryString("InitialSyncCancelPressed"))
            End If

        ElseIf Request.QueryString("operation").ToUpper() = "SAVEDONOTSHOWTEDIALOG" Then
            If Not Request.QueryString("userSetting") Is Nothing Then
                saveTEDialogSetting(Request.QueryString("userSetting"))
            End If
        ElseIf Request.QueryString("operation").ToUpper() = "GETDONOTSHOWTEDIALOGSETTING" Then
            getTEDialogSetting()

        ElseIf Request.QueryString("operation").ToUpper() = "POEXISTS" Then
            If Not Request.QueryString("PoNumber") Is Nothing Then
                CheckIfPOExists(Request.QueryString("PoNumber"))
            End If
        ElseIf Request.QueryString("operation").ToUpper() = "GETSECURITYTEMPLATE" Then
            If Not Request.QueryString("EmpID") Is Nothing Then
                GetSecurityTemplate(Request.QueryString("EmpID"))
            End If
        ElseIf Request.QueryString("operation").ToUpper() = "GETBUDGETID" Then
            If Not Request.QueryString("currentProjectID") Is Nothing Then
                GetBudgetAssignedToProject(Request.QueryString("currentProjectID"))
            End If
        ElseIf Request.QueryString("operation").ToUpper() = "FILLPHASECONTRACTAMT" Then
            If Not Request.QueryString("parentProject") Is Nothing AndAlso Not Request.QueryString("phasePercent") Is Nothing Then
                CalCulateContratAmtFromParent(Request.QueryString("parentProject"), Request.QueryString("phasePercent"))
            End If
        ElseIf Request.QueryString("operation").ToUpper() = "AUTOSTARTTIME" Then
            ' CBool turns "True"/"False" text, or a number where non-zero means True, into the
            ' flag passed to fp_SetAutoStartTime.
            If CBool(Request.QueryString("state")) = True Then
                fp_SetAutoStartTime(True)
            Else
                fp_SetAutoStartTime(False)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Writes the BudgetID of the given project as plain text. It writes "Failed" if the lookup
    ''' inside the Try throws. Single quotes in the ID are doubled so the value stays inside the SQL
    ''' string literal.
    ''' </summary>
    Private Sub GetBudgetAssignedToProject(ByVal pProjectID As String)
        Dim strQuery As String = gf_ExecuteQueryScalar("Select BudgetID From Project Where ProjectID='" & pProjectID.Replace("'", "''") & "'", Session("cnGlobal"))
        Try

            strQuery = gf_ExecuteQueryScalar("Select BudgetID From Project Where ProjectID='" & pProjectID.Replace("'", "''") & "'", Session("cnGlobal"))
            Response.Write(strQuery)


        Catch ex As Exception
            Response.Write("Failed")
        End Try
    End Sub
    

    Private Sub GetSecurityTemplate(ByVal pEmpID As String)
        Try
            ' The EMPNSS column of the matching employee is returned as the security template
            ' text; "Failed" is written if the query throws.
            Dim strSecurityTemplate As String = gf_ExecuteQueryScalar("SELECT EMPNSS FROM EMPLOYEE WHERE EMPLOYEEID='" & pEmpID.Replace("'", "''") & "'", Session("cnGlobal"))
            Response.Write(strSecurityTemplate)

        Catch ex As Exception
            Response.Write("Failed")
        End Try
    End Sub

    ''' <summary>
    ''' Answers "true" only when duplicate PO numbers are not allowed and at least one PurchaseOrder
    ''' row already has this number. Every other path, including an exception, answers "false", so
    ''' the client treats errors as no duplicate.
    ''' </summary>
    Private Sub CheckIfPOExists(ByVal pPONumber As String)
        Try
            ' CBool maps "0" to False and a non-zero number to True. When the setting is False the
            ' PO count is checked; when it is True the answer is "false" without querying.
            If Not CBool(gf_GetSettings(Session("cnGlobal"), "PO_ALLOW_DUPLICATE_PO_NUMBER", "0", False, "")) Then


                ' Val turns the scalar result into a number and treats empty or non-numeric text
                ' as 0. A count of 2 gives "true"; a count of 0 gives "false".
                If Val(gf_ExecuteQueryScalar("SELECT COUNT(*) FROM PurchaseOrder WHERE PONumber = '" & pPONumber.Replace("'", "''") & "';", Session("cnGlobal"))) > 0 Then
                    Response.Write("true")
                Else
                    Response.Write("false")
                End If
            Else
                Response.Write("false")
            End If
        Catch ex As Exception
            Response.Write("false")
        End Try
    End Sub
  
    ''' <summary>
    ''' Writes "yes" when gf_TEELLinkedToAP reports the entry as linked, and "no" otherwise.
    ''' </summary>
    Private Sub checkIfTEELLinkedToAP(ByVal TEELID As String)
        If gf_TEELLinkedToAP(TEELID, "") = True Then
            Response.Write("yes")
        Else
            Response.Write("no")
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the session tables used by the to-do AJAX lookups for the given employee and
    ''' project. It then confirms the project appears among the loaded projects. The result is one
    ''' of "success", "projectid_not_found" or "failed", the last for any exception outside the
    ''' inner validation Try.
    ''' </summary>
    Private Sub updateTODOSessions(ByVal currentEmployeeID As String, ByVal currentProjectID As String)
        Try
            Dim gdt As AJAXEngine.GetDataTables
            ' A "JET" data provider selects the MSAccess database type; any other provider selects
            ' SQL.
            If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then gdt = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess) Else gdt = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
            gdt.CurrentEmployeeID = currentEmployeeID.Trim()
            gdt.CurrentProjectID = currentProjectID.Trim()
            gdt.CurrentUserLoggedIn = Session("gs_UserID")
            ' Project display values join the ID and name with " |. ". That is why the fallback
            ' lookup below splits currentProjectID on "|." and keeps the part before it.
            gdt.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

            ' A session-level record cap takes precedence; without one the helper is limited to
            ' 10000 records.
            If Not Session("MaximumRecords") Is Nothing Then
                gdt.MaximumRecords = Session("MaximumRecords")
            Else
                gdt.MaximumRecords = 10000
            End If
            gdt.GetAllEmployeeData = True
            gdt.ProjectControl = Session("UseProjectCtrl")

            ' The "BAS" and "LITE" product flavors always skip employee control. Other flavors
            ' read TimeEntry security setting 22. Either way the choice is cached in
            ' Session("giTE_SkipEmployeeControl") for later requests.
            If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                gdt.SkipEmployeeControl = True
                Session("giTE_SkipEmployeeControl") = True
            Else
                Session("giTE_SkipEmployeeControl") = gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 22)
                gdt.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
            End If

            'get the dataTables for the ajax
            Session("TasksEmployeeTableAJAX") = gdt.GetDataTable(BQENUMS.BQWS_TableName.EmpVen, BQENUMS.BQWS_Status.Active, BQWS_CallingPage.TimeCardPage, "", 999)
            ' The project table is loaded with the same status, calling page and arguments as the
            ' employee table, so both reflect the same employee-control rules.
            Session("TasksProjectTableAJAX") = gdt.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQWS_CallingPage.TimeCardPage, "", 999)
            Session("TasksActivityTableAJAX") = gdt.GetDataTable(BQENUMS.BQWS_TableName.Activities, BQENUMS.BQWS_Status.Active, BQWS_CallingPage.TimeCardPage, "", 999)

            Dim validProjectIDForSelectedEmployee As Boolean
            ' The table just stored in the session is read back for validation; the session copy
            ' is what later AJAX calls use.
            Dim TasksProjectTable As System.Data.DataTable = Context.Session("TasksProjectTableAJAX")
            ' Starting at True means a missing or empty project table never blocks the user.
            validProjectIDForSelectedEmployee = True
            If TasksProjectTable IsNot Nothing AndAlso TasksProjectTable.Rows.Count > 0 Then
                Try
                    ' The project table comes in two column layouts, and each is filtered
                    ' differently. CBool of the matching-row count is True for one or more rows.
                    ' For example, "P100 |. Design" splits to "P100", and the filter ID LIKE
                    ' 'P100%' then also matches "P1001".
                    If TasksProjectTable.Columns.Contains("ProjectID") Then
                        ' the project data table is created with these columns and rows
                        ' SelectionFlag ProjectID ProjectName ProjectServiceCode ClientName	Category	Subcategory
                        validProjectIDForSelectedEmployee = CBool(TasksProjectTable.Select("ProjectID = '" + currentProjectID.Trim().Replace("'", "''") + "'").Length)
                    Else
                        ' the project data table is created with these columns and rows
                        ' ID		Description SelectionFlag
                        validProjectIDForSelectedEmployee = CBool(TasksProjectTable.Select("ID LIKE '" + Split(currentProjectID, "|.")(0).Trim().Replace("'", "''") + "%'").Length)
                    End If
                Catch ex As Exception
                    validProjectIDForSelectedEmployee = True ' so that it does not block the user
                Finally
                    ' Only the local reference is released; the table stays in the session.
                    TasksProjectTable = Nothing
                End Try
            End If

            ' A project absent from the employee's allowed list is reported to the client instead
            ' of "success".
            If validProjectIDForSelectedEmployee = False Then
                Response.Write("projectid_not_found")
                Exit Sub
            End If
            
            Response.Write("success")
        Catch ex As Exception
            Response.Write("failed")
        End Try
    End Sub

    ''' <summary>
    ''' Sets or clears the SelectionFlag of Project rows. The ProjectIds and UncheckedProjectIds
    ''' lists arrive URL-escaped and are unescaped before use; a missing or empty parameter leaves
    ''' its list empty.
    ''' </summary>
    Private Sub PostUpdateSelectionFlag(ByVal action As String)
        Dim selectionFlagQuery As String = String.Empty
        Dim selectionFlagResetQuery As String = String.Empty
        Dim ProjectIdList As String = ""
        Dim UncheckedProjectIdList As String = ""


        If Not Request.QueryString("ProjectIds") Is Nothing AndAlso
                                Request.QueryString("ProjectIds") <> "" Then
            ProjectIdList = Uri.UnescapeDataString(Request.QueryString("ProjectIds"))
        End If

        If Not Request.QueryString("UncheckedProjectIds") Is Nothing AndAlso
                                   Request.QueryString("UncheckedProjectIds") <> "" Then
            UncheckedProjectIdList = Uri.UnescapeDataString(Request.QueryString("UncheckedProjectIds"))
        End If

        ' Single quotes are doubled, and Chr(254) separators are replaced with commas, before each
        ' list is placed inside the IN clause.
        ProjectIdList = ProjectIdList.Replace("'", "''").Replace(Chr(254), ",")
        UncheckedProjectIdList = UncheckedProjectIdList.Replace("'", "''").Replace(Chr(254), ",")

        ' "ADD" builds a query that flags checked projects with -1 and a reset query that sets
        ' unchecked ones to 0. "CLEAR" sets every flagged project to 0 and leaves the reset query
        ' empty. Any other action leaves both queries empty.
        Select Case action
            Case "ADD"
                selectionFlagQuery = "UPDATE Project SET SelectionFlag=-1 WHERE ProjectID IN('" & ProjectIdList & "')"
                selectionFlagResetQuery = "UPDATE Project SET SelectionFlag=0 WHERE ProjectID IN('" & UncheckedProjectIdList & "')"
            Case "CLEAR"
                selectionFlagQuery = "UPDATE Project SET SelectionFlag=0 WHERE SelectionFlag <> 0"
        End Select

        Try
            ' The reset runs before the set. A project listed as both checked and unchecked is
            ' therefore cleared first and then flagged, so it ends at -1.
            gf_ExecuteQuery(Session("cnGlobal"), selectionFlagResetQuery)
            gf_ExecuteQuery(Session("cnGlobal"), selectionFlagQuery)
            Response.Write("success")
            Return
        Catch ex As Exception
            Response.Write("failed")
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Writes the active projects available to the current user as JSON. Projects whose status is
    ''' 'Main' or 'Inactive' are excluded, and rows are ordered by ProjectID. Nothing is written
    ''' when the query returns no rows.
    ''' </summary>
    Private Sub GetProjectListBR()
        Dim strSQL As String = ""
        Dim projectTable As DataTable = Nothing

        ' And, not AndAlso, is used here, so all three session values are evaluated. A user named
        ' "SUPERVISOR" always gets the unrestricted list, as does anyone when security is off or
        ' BR employee control is skipped.
        If Session("giBR_SkipEmployeeControl") = False And
           Session("gb_SecurityOn") = True And
           Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            'SECURE THE PROJECT/TASKS ASSIGNED TO THE LOGGED IN EMPLOYEE
            strSQL = "SELECT SelectionFlag, ProjectID, ProjectName, ClientID FROM Project "
            ' The join keeps only projects recorded in EmployeeControl with ControlType 1 for the
            ' logged-in user's ID.
            strSQL = strSQL & " INNER JOIN EmployeeControl ON EmployeeControl.ControlID = Project.ProjectID "
            strSQL += " WHERE EmployeeControl.ControlType=1 AND EmployeeControl.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "'"
            strSQL = strSQL & " AND ProjectStatus <> 'Main' AND ProjectStatus <> 'Inactive'"
            strSQL = strSQL & " ORDER BY ProjectID;"
        Else
            'GET ALL ACTIVE PROJECT/TASK
            strSQL = "SELECT SelectionFlag, ProjectID, ProjectName, ClientID FROM Project "
            strSQL = strSQL & " WHERE ProjectStatus <> 'Main' AND ProjectStatus <> 'Inactive'"
            strSQL = strSQL & " ORDER BY ProjectID;"
        End If

        'FILL DATATABLE OF ACTIVE AND SECURED PROJECTS
        projectTable = gf_GetDataTable2(Session("cnGlobal"), strSQL, True)

        If Not projectTable Is Nothing AndAlso projectTable.Rows.Count > 0 Then
            Context.Response.ContentType = "application/json"
            Dim projectDetail As JavaScriptSerializer = New JavaScriptSerializer()
            Dim projectDetailUnordered = JSONHelper.DataTableToJson(projectTable)
            ' Each key/value pair from DataTableToJson is serialized on its own and written back
            ' to back with no separator, so the client receives one JSON fragment per entry.
            For Each item As KeyValuePair(Of String, Object) In projectDetailUnordered
                Context.Response.Write(projectDetail.Serialize(item))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Executes the given SQL text as-is on the session connection. The rows are written in the
    ''' same per-pair JSON form as GetProjectListBR, and nothing is written when no rows come back.
    ''' </summary>
    Private Sub fp_GetTypeAheadList(ByVal pSearchSQL As String)
        Dim datTable As DataTable = Nothing
        datTable = gf_GetDataTable2(Session("cnGlobal"), pSearchSQL, True)
        If Not datTable Is Nothing AndAlso datTable.Rows.Count > 0 Then
            Context.Response.ContentType = "application/json"
            Dim projectDetail As JavaScriptSerializer = New JavaScriptSerializer()
            Dim projectDetailUnordered = JSONHelper.DataTableToJson(datTable)
            For Each item As KeyValuePair(Of String, Object) In projectDetailUnordered
                Context.Response.Write(projectDetail.Serialize(item))
            Next
        End If
    End Sub
End Class
