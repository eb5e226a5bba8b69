' Serves list data for dropdowns and lookup boxes in an ASP.NET handler that needs session state.
' ff_ParseRequest first checks that the request belongs to the current session and ends the
' response if it does not. It then copies many optional query-string values into values declared
' outside this method, where they stay for later code. Finally it maps the txtBx key, and for some
' keys the ReqObj view, to a list name for ff_Build_ddTables and records a label in strVal. The
' filter and ID values read first (filtersON, curr_ProjID, curr_EmpID) are passed to every build
' call, so the reading has to come before the Select.
Imports System
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.SessionState
Imports BQTimeLock2015Netx64.TimeLock.General.UserRights
Imports System.Web.UI.WebControls

Partial Public Class ListHandler
    Implements System.Web.IHttpHandler, IRequiresSessionState

    ''' <summary>
    ''' Builds the dropdown table chosen by the txtBx and ReqObj query values and records its label
    ''' in strVal. The result is never Nothing: an unknown key returns the empty table created
    ''' before the Try, and any exception raised while a list is built is passed on to the caller.
    ''' </summary>
    Private Function ff_ParseRequest(ByVal context As System.Web.HttpContext) As DataTable

        ' Holds the table that is returned; each matching case replaces it with the table that
        ' ff_Build_ddTables returns.
        Dim dt_SQLTable As Data.DataTable
        ' Key from txtBx that selects which list to build; it stays an empty string when txtBx is
        ' absent.
        Dim sID As String
        ' View from ReqObj, used only by keys "1", "2", "29" and "Reports" to pick among related
        ' lists.
        Dim sViewBy As String

        ' Both sides are Objects, so Visual Basic compares them late-bound. A missing
        ' Session("ID") is treated as an empty string, which differs from any real SessionID, so
        ' that request takes the expired-session path.
        If context.Session("ID") <> context.Session.SessionID Then
            ' Runs before gs_SessionExpireMessage is written, so whatever it does with that
            ' message happens before the text goes out.
            Call gp_DisplaySessionTimeOutMessage("")
            context.Response.Write(gs_SessionExpireMessage)
            ' Response.End stops this request here, so no query values are read, no session keys
            ' are written and no list is built for a mismatched session.
            context.Response.End()
        End If

        'Validate RUD requests and user session and handle session inavlidation appropriately

        If context.Request.QueryString("frm") IsNot Nothing Then Reqfrm = context.Request.QueryString("frm")
        ' Two styles of check appear below. "IsNot Nothing" accepts a parameter that is present
        ' but empty, so "cEID=" sets curr_EmpID to an empty string. IsNullOrWhiteSpace ignores a
        ' blank parameter, so "EmpMNGR=" keeps the value RUD_EmpMNGR already had. None of these
        ' targets are declared in this method, so an absent parameter leaves its earlier value in
        ' place rather than resetting it.
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("EmpMNGR")) Then RUD_EmpMNGR = context.Request.QueryString("EmpMNGR")
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("TERUDNUrTEs")) Then TERUDNUrTEs = context.Request.QueryString("TERUDNUrTEs")
        ' curr_EmpID and curr_ProjID set here are passed to every ff_Build_ddTables call below,
        ' and curr_ProjID also drives the project-control lookup further down.
        If context.Request.QueryString("cEID") IsNot Nothing Then curr_EmpID = context.Request.QueryString("cEID")
        If context.Request.QueryString("cPID") IsNot Nothing Then curr_ProjID = context.Request.QueryString("cPID")
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("status")) Then status = context.Request.QueryString("status")
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("PC")) Then projectcontrol = context.Request.QueryString("PC")

        If context.Request.QueryString("cSO") IsNot Nothing Then curr_SortOrder = context.Request.QueryString("cSO")
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("CRul")) Then clientRule = context.Request.QueryString("CRul")
        ' filtersON is the second argument of every list build below, so a blank flts parameter
        ' means the builds use whatever filtersON held before this request.
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("flts")) Then filtersON = context.Request.QueryString("flts")
        If context.Request.QueryString("reqtextbxName") IsNot Nothing Then reqtextbxName = context.Request.QueryString("reqtextbxName")
        If context.Request.QueryString("showInactive") IsNot Nothing Then showInactive = context.Request.QueryString("showInactive")
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("CLPS")) Then ClientProjects = context.Request.QueryString("CLPS")
        If context.Request.QueryString("ClntID") IsNot Nothing Then ClntID = context.Request.QueryString("ClntID")
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("SkipEmployeeControl")) Then SkipEmployeeControl = context.Request.QueryString("SkipEmployeeControl")
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("MIProjStat")) Then MIProjstatus = context.Request.QueryString("MIProjStat")
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("ShowSupervisor")) Then ShowSupervisor = context.Request.QueryString("ShowSupervisor")
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("PConEcSecurity")) Then PConEcSecurity = context.Request.QueryString("PConEcSecurity")
        ' Only the presence of checkAccountDisplayType matters; its text is never used.
        ' AccountDisplayType instead comes from the DISPLAY_ACCOUNTBYNAME setting, with "-1" as
        ' the default, read for the upper-cased gs_UserID from session, so that session value must
        ' be set whenever this parameter is sent.
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("checkAccountDisplayType")) Then AccountDisplayType = gf_GetSettings(context.Session("cnGlobal"), "DISPLAY_ACCOUNTBYNAME", "-1", True, context.Session("gs_UserID").ToUpper())
        ' Runs after cPID has been read into curr_ProjID, so the project-control flag reflects the
        ' project named in this request, or an earlier one if cPID was absent.
        If Not String.IsNullOrWhiteSpace(curr_ProjID) Then context.Session("UseProjectCtrl") = mdlTimeExpense.gf_IsProjectControlON(curr_ProjID, context.Session("cnGlobal"))
        ' Applies the default only when the flag is still blank. A Boolean False from the line
        ' above becomes "False" when converted to a string, which is not blank, so False is kept.
        ' Only a missing or empty flag is replaced with True.
        If String.IsNullOrWhiteSpace(context.Session("UseProjectCtrl")) Then context.Session("UseProjectCtrl") = True

        If context.Request.QueryString("showConsultants") IsNot Nothing Then ShowConsultants = context.Request.QueryString("showConsultants")
        If context.Request.QueryString("showemponly") IsNot Nothing Then ShowEmployeeOnly = context.Request.QueryString("showemponly")


        ' Starting from an empty table means an unmatched key returns an empty
        ' result.
        dt_SQLTable = New Data.DataTable
        ' Both selectors start as empty strings so that the Select statements below always compare
        ' a String, even when txtBx or ReqObj is missing.
        sViewBy = String.Empty
        sID = String.Empty
        ' Without ReqObj, sViewBy is an empty string. Keys "1" and "2" then select nothing and
        ' return the empty table, and key "29" fails the numeric conversion and raises an exception.
        If context.Request.QueryString("ReqObj") IsNot Nothing Then sViewBy = context.Request.QueryString("ReqObj")
        ' txtBx is the main selector. Matching is on the exact text, so "01" or " 1" matches no
        ' case and yields the empty table.
        If context.Request.QueryString("txtBx") IsNot Nothing Then sID = context.Request.QueryString("txtBx")
        ' The key and view are stored in session before any list is built. They are therefore
        ' saved even when no case matches or when a build fails.
        context.Session("TxtBox") = sID
        context.Session("ViewBy") = sViewBy

        ' The Catch only rethrows, so any exception from a build leaves this method unchanged and
        ' dt_SQLTable is not returned.
        Try
            Dim strKey As String = sID
            ' Cases are compared as strings, and each value appears once, so their order does not
            ' change which branch runs. Numeric keys "1" to "35" and "40" sit beside named keys
            ' such as "Reports" and "Items". Keys "36" to "39" have no case and return the empty
            ' table.
            Select Case strKey
                Case "1"
                    'View by Project
                    '
                    Select Case (sViewBy)

                        Case "0" 'View by Employee
                            ' Every build call passes the same arguments except the first, the
                            ' list name: filtersON, the upper-cased user ID, the record limit, the
                            ' upper-cased data provider, the global connection, curr_ProjID,
                            ' curr_EmpID and False. Changing the shared arguments means changing
                            ' each call.
                            dt_SQLTable = ff_Build_ddTables("Employee", filtersON, _
                                                            UCase(context.Session("gs_UserID")), _
                                                            context.Session("MaximumRecords"), _
                                                            UCase(context.Session("gs_DataProvider")), _
                                                            context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                            ' strVal is set only after the build returns, so a build that throws
                            ' leaves the label from any earlier call.
                            strVal = "Employee"

                        Case "1" 'View by Project
                            dt_SQLTable = ff_Build_ddTables("Project", filtersON, _
                                                            UCase(context.Session("gs_UserID")), _
                                                            context.Session("MaximumRecords"), _
                                                            UCase(context.Session("gs_DataProvider")), _
                                                            context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                            ' The label "Project" is also produced by key "2" with views "0" or
                            ' "2", and by key "17". Callers reading strVal cannot tell these lists
                            ' apart by label alone.
                            strVal = "Project"

                        Case "2" 'view by vendor
                            dt_SQLTable = ff_Build_ddTables("Vendor", filtersON, _
                                                            UCase(context.Session("gs_UserID")), _
                                                            context.Session("MaximumRecords"), _
                                                            UCase(context.Session("gs_DataProvider")), _
                                                            context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                            strVal = "Vendor"

                    End Select


                Case "2"
                    'Cost code bulit per Vendor or Employee
                    '
                    Select Case (sViewBy)
                        ' Views "0" and "2" share one branch. For example txtBx=2 with ReqObj=2
                        ' builds the "Project" list and sets strVal to "Project", the same result
                        ' as ReqObj=0.
                        Case "0", "2"

                            dt_SQLTable = ff_Build_ddTables("Project", filtersON, _
                                                            UCase(context.Session("gs_UserID")), _
                                                            context.Session("MaximumRecords"), _
                                                            UCase(context.Session("gs_DataProvider")), _
                                                            context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                            strVal = "Project"

                        ' Only view "1" gives the "EmpVen" list under key "2"; any other view
                        ' leaves the empty table.
                        Case "1"
                            'EmpVen Project or Vendor 

                            dt_SQLTable = ff_Build_ddTables("EmpVen", filtersON, _
                                                            UCase(context.Session("gs_UserID")), _
                                                            context.Session("MaximumRecords"), _
                                                            UCase(context.Session("gs_DataProvider")), _
                                                            context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                            strVal = "EmpVen"

                    End Select

                ' From here to key "28", each key maps to one fixed list name and label with no
                ' use of ReqObj, so sViewBy has no effect on these results.
                Case "3" 'Activity
                    dt_SQLTable = ff_Build_ddTables("Activity", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "Activity"

                Case "4"
                    'Expense (Item)
                    dt_SQLTable = ff_Build_ddTables("Expense", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "Expense"

                Case "5"
                    'View by Client
                    dt_SQLTable = ff_Build_ddTables("Client", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "Client"

                ' The list name passed in is the short form "EG", but the label stored in strVal
                ' is "EmployeeGroup". Callers that branch on strVal must use the label, not the
                ' list name. The same split applies to keys "7" to "10".
                Case "6"
                    'EmployeeGroup (Groups)
                    dt_SQLTable = ff_Build_ddTables("EG", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "EmployeeGroup"

                Case "7"
                    'Activities Group (Groups)
                    dt_SQLTable = ff_Build_ddTables("AG", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "ActivityGroups"

                Case "8"
                    'Expense Groups (Groups)
                    dt_SQLTable = ff_Build_ddTables("ExG", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "ExpenseGroups"

                Case "9"
                    'Project Groups (Groups)
                    dt_SQLTable = ff_Build_ddTables("PG", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "ProjectGroups"

                Case "10"
                    'Client Groups (Groups)
                    dt_SQLTable = ff_Build_ddTables("CG", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "ClientGroups"

                ' Lists from here on still use the shared arguments even when a project or
                ' employee ID is not obviously needed; curr_ProjID and curr_EmpID are always
                ' passed, empty or not.
                Case "11"
                    'Invoice numbers
                    dt_SQLTable = ff_Build_ddTables("INVNUM", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "InvoiceNumbers"

                ' The list name and label both contain a space, "Client Contact", and callers
                ' matching strVal must include it.
                Case "12"
                    'Client Contact
                    dt_SQLTable = ff_Build_ddTables("Client Contact", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "Client Contact"

                Case "13"
                    'SFS SubFields
                    dt_SQLTable = ff_Build_ddTables("SFS", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "SFS"

                Case "14"
                    'EFS SubFields
                    dt_SQLTable = ff_Build_ddTables("EFS", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "EFS"

                Case "15"
                    'Budget Numbers
                    dt_SQLTable = ff_Build_ddTables("Budget", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "Budget"

                Case "16"
                    'Estimate Numbers
                    dt_SQLTable = ff_Build_ddTables("Estimate", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "Estimate"

                ' Builds the "PARENTPROJECT" list but stores the label "Project", the same label
                ' as the plain project lists.
                Case "17"
                    'Parent ID Projects
                    dt_SQLTable = ff_Build_ddTables("PARENTPROJECT", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "Project"

                Case "18"
                    'WEB USERS 
                    dt_SQLTable = ff_Build_ddTables("WebUsers", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "WebUsers"

                Case "19"
                    'POActExp 
                    dt_SQLTable = ff_Build_ddTables("POActExp", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "POActExp"

                ' The label "PuchaseOrder" is spelled differently from the list name "PONumbers";
                ' code that tests strVal must match this exact spelling.
                Case "20"
                    'PONumbers  
                    dt_SQLTable = ff_Build_ddTables("PONumbers", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "PuchaseOrder"

                ' The list name "VBNumbers" is stored under the label "VendorBills".
                Case "21"
                    'BillVendors  
                    dt_SQLTable = ff_Build_ddTables("VBNumbers", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "VendorBills"

                Case "22"
                    'Billing Schedule Project
                    dt_SQLTable = ff_Build_ddTables("Billing Schedule Project", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "Billing Schedule Project"

                ' Keys "23", "24" and "25" build the "Control…" lists but store the shorter labels
                ' "Activity", "Expenses" and "Projects". "Activity" is also the label from key
                ' "3".
                Case "23"
                    'Activity Control
                    dt_SQLTable = ff_Build_ddTables("ControlActivity", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "Activity"

                Case "24"
                    dt_SQLTable = ff_Build_ddTables("ControlExpenses", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "Expenses"

                Case "25"
                    'Project Control
                    dt_SQLTable = ff_Build_ddTables("ControlProjects", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "Projects"

                ' Key "26" gives the vendor group list; unlike the other group keys ("6" to "10")
                ' it comes after the control lists.
                Case "26"
                    'vendor Groups (Groups)
                    dt_SQLTable = ff_Build_ddTables("VG", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "VendorGroup"

                Case "27"
                    'Employeevendor
                    dt_SQLTable = ff_Build_ddTables("Employee Vendor Group", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "EmployeeVendorGroup"

                Case "28"
                    'AssignedEmployee
                    dt_SQLTable = ff_Build_ddTables("Assigned Employee", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "AssignedEmployee"

                Case "29" 'ConsultantGroup names
                    ' The choice among six "… and Groups" lists depends on ReqObj. For example
                    ' txtBx=29 with ReqObj=4 builds "Activity and Groups" and sets strVal to
                    ' "ActivityAndGroups". A numeric view outside 0 to 5, such as "6", matches
                    ' nothing and returns the empty table.
                    Select Case (sViewBy)

                        ' sViewBy is a String but these labels are Integer literals, so Visual
                        ' Basic converts sViewBy to a number before comparing. "0" and "0.0" both
                        ' pick the employee-and-groups list. A non-numeric or empty value such as
                        ' "A" or "" raises an InvalidCastException, which the Catch below passes
                        ' on to the caller.
                        Case 0 'View by Employee and groups
                            ' Each "and Groups" list name has a space-free label, so "Employee and
                            ' Groups" becomes "EmployeeAndGroups".
                            dt_SQLTable = ff_Build_ddTables("Employee and Groups", filtersON, _
                                                            UCase(context.Session("gs_UserID")), _
                                                            context.Session("MaximumRecords"), _
                                                            UCase(context.Session("gs_DataProvider")), _
                                                            context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                            strVal = "EmployeeAndGroups"

                        Case 1 'View by Client and groups
                            dt_SQLTable = ff_Build_ddTables("Client and Groups", filtersON, _
                                                            UCase(context.Session("gs_UserID")), _
                                                            context.Session("MaximumRecords"), _
                                                            UCase(context.Session("gs_DataProvider")), _
                                                            context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                            strVal = "ClientAndGroups"

                        Case 2 'view by vendor and groups
                            dt_SQLTable = ff_Build_ddTables("Vendor and Groups", filtersON, _
                                                            UCase(context.Session("gs_UserID")), _
                                                            context.Session("MaximumRecords"), _
                                                            UCase(context.Session("gs_DataProvider")), _
                                                            context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                            strVal = "VendorAndGroups"

                        Case 3 'View by project and groups
                            dt_SQLTable = ff_Build_ddTables("Project and Groups", filtersON, _
                                                            UCase(context.Session("gs_UserID")), _
                                                            context.Session("MaximumRecords"), _
                                                            UCase(context.Session("gs_DataProvider")), _
                                                            context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                            strVal = "ProjectAndGroups"

                        Case 4 'view by Activity and groups
                            dt_SQLTable = ff_Build_ddTables("Activity and Groups", filtersON, _
                                                            UCase(context.Session("gs_UserID")), _
                                                            context.Session("MaximumRecords"), _
                                                            UCase(context.Session("gs_DataProvider")), _
                                                            context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                            strVal = "ActivityAndGroups"

                        Case 5 'View by Expense and groups
                            dt_SQLTable = ff_Build_ddTables("Expense and Groups", filtersON, _
                                                            UCase(context.Session("gs_UserID")), _
                                                            context.Session("MaximumRecords"), _
                                                            UCase(context.Session("gs_DataProvider")), _
                                                            context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                            strVal = "ExpenseAndGroups"

                    End Select

                Case "30"

                    'ReferenceNumbers
                    If CStr(context.Request.Params("pReferenceField") & "") <> "" Then

                    End If
                    ' The REFNUM list is built with the same shared arguments as every other key;
                    ' pReferenceField is not passed to ff_Build_ddTables.
                    dt_SQLTable = ff_Build_ddTables("REFNUM", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "ReferenceNumbers"

                Case "31"
                    'Classifications  'Classifications
                    dt_SQLTable = ff_Build_ddTables("Classifications", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "Classifications"

                ' Key "32" builds the "TimeEntryEmployeeVendor" list, and the list name and label
                ' are identical.
                Case "32"
                    'TimeEntryEmployee  
                    dt_SQLTable = ff_Build_ddTables("TimeEntryEmployeeVendor", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "TimeEntryEmployeeVendor"

                Case "33"
                    'TimeEntryActivity  
                    dt_SQLTable = ff_Build_ddTables("TimeEntryActivity", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "TimeEntryActivity"

                Case "34"
                    dt_SQLTable = ff_Build_ddTables("SecurityProfiles", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "SecurityProfiles"

                ' Unlike every other key, "Reports" lets the caller choose the list name directly
                ' through ReqObj.
                Case "Reports"

                    ' sViewBy is passed unchanged as the list name, so what is built depends
                    ' entirely on which names ff_Build_ddTables recognises. With no ReqObj an
                    ' empty name is passed.
                    dt_SQLTable = ff_Build_ddTables(sViewBy, filtersON, _
                                                   UCase(context.Session("gs_UserID")), _
                                                   context.Session("MaximumRecords"), _
                                                   UCase(context.Session("gs_DataProvider")), _
                                                   context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    ' The label echoes ReqObj, so for this key strVal is whatever text the request
                    ' supplied, including an empty string.
                    strVal = sViewBy

                ' A named key whose list name and label are both "TEELIncomeExpenseAccountID". It
                ' is matched as an exact string like the numeric keys.
                Case "TEELIncomeExpenseAccountID"
                    'TEELIncomeExpenseAccountID  
                    dt_SQLTable = ff_Build_ddTables("TEELIncomeExpenseAccountID", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "TEELIncomeExpenseAccountID"

                ' Appears after the named keys, but because every case value is distinct, its
                ' position has no effect on which branch runs.
                Case "35"
                    dt_SQLTable = ff_Build_ddTables("PROJECTINVOICES", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "PROJECTINVOICES"

                ' Key "40" follows "35" directly; a request with "36" to "39" matches no case.
                Case "40"
                    dt_SQLTable = ff_Build_ddTables("AccountList", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "AccountList"

                ' "TEELClass", "Items" and "PONumbersWithID" are named keys where the key, list
                ' name and label are all the same text.
                Case "TEELClass"
                    dt_SQLTable = ff_Build_ddTables("TEELClass", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "TEELClass"





                Case "Items"
                    dt_SQLTable = ff_Build_ddTables("Items", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "Items"

                ' "PONumbersWithID" is a separate key from "20". Both reach purchase-order lists,
                ' but this one keeps its own name as the label, while key "20" stores
                ' "PuchaseOrder".
                Case "PONumbersWithID"
                    dt_SQLTable = ff_Build_ddTables("PONumbersWithID", filtersON, _
                                                    UCase(context.Session("gs_UserID")), _
                                                    context.Session("MaximumRecords"), _
                                                    UCase(context.Session("gs_DataProvider")), _
                                                    context.Session("cnGlobal"), curr_ProjID, curr_EmpID, False)
                    strVal = "PONumbersWithID"


            End Select

        Catch ex As Exception
            ' A bare Throw rethrows the same exception with its original stack trace, so callers
            ' see the failure as it came from ff_Build_ddTables or from the view conversion under
            ' key "29".
            Throw
        End Try

        ' The returned table is either the one built by the matching case or the empty table from
        ' before the Try. The second applies when no case matched.
        ff_ParseRequest = dt_SQLTable

    End Function

    
End Class
