' Builds one lookup list for a picker control and returns it as a DataTable. Implementing
' IRequiresSessionState gives the class access to Session. ff_ParseRequest first turns away
' requests whose stored session marker does not match the current session ID. It then copies
' optional query-string settings into class-level fields and records the requested list choice in
' Session. Next, txtBx and, for some values, ReqObj pick one named list for ff_Build_ddTables to
' build. That call uses the user, record limit, data provider and connection held in Session, plus
' the current project and employee IDs. The chosen label is left in strVal, and the table stays
' empty when no choice matches.
Imports System.Web
Imports System.Web.Services
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class ListHandler
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Reads the picker's options from the query string into class fields, checks the session,
    ''' then builds the lookup list named by txtBx and ReqObj. Returns an empty DataTable when
    ''' no case applies; an error while building the list is logged and rethrown.
    ''' </summary>
    Private Function ff_ParseRequest(ByVal context As HttpContext) As DataTable
        ' Session.Item returns an Object, so this is a late-bound comparison with the session ID
        ' string. If "ID" was never stored, Nothing compares as an empty string, which never
        ' equals a real session ID. That sends the request down the timeout path.
        If context.Session.Item("ID") <> context.Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("")
            ' gs_SessionExpireMessage is written after gp_DisplaySessionTimeOutMessage has run, so
            ' it goes out as it stands after that call.
            context.Response.Write(gs_SessionExpireMessage)
            ' In ASP.NET, Response.End ends the request by raising ThreadAbortException, so none
            ' of the code below runs for an expired session. Because this sits before the Try, the
            ' Catch further down never logs that exception.
            context.Response.End()
        End If

        ' The Is Nothing checks treat a present but empty parameter as a value. With "frm=" in the
        ' URL, Reqfrm becomes an empty string. If frm is absent, Reqfrm keeps whatever value the
        ' field already held, because nothing here resets these fields.
        If Not context.Request.QueryString("frm") Is Nothing Then
            Reqfrm = context.Request.QueryString("frm")
        End If

        ' The IsNullOrWhiteSpace checks work differently. With "EmpMNGR=" or "EmpMNGR=%20",
        ' RUD_EmpMNGR is left unchanged, so a blank value can never clear a value set earlier.
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("EmpMNGR")) Then
            RUD_EmpMNGR = (context.Request.QueryString("EmpMNGR"))
        End If

        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("TERUDNUrTEs")) Then
            TERUDNUrTEs = (context.Request.QueryString("TERUDNUrTEs"))
        End If

        If Not context.Request.QueryString("cEID") Is Nothing Then
            ' curr_EmpID and curr_ProjID go to every ff_Build_ddTables call below as the last two
            ' arguments, with curr_ProjID first. An empty cEID or cPID is therefore passed through
            ' as an empty string.
            curr_EmpID = context.Request.QueryString("cEID")
        End If
        If Not context.Request.QueryString("cPID") Is Nothing Then
            curr_ProjID = context.Request.QueryString("cPID")
        End If
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("status")) Then
            status = (context.Request.QueryString("status"))
        End If
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("PC")) Then
            projectcontrol = (context.Request.QueryString("PC"))
        End If
        If Not context.Request.QueryString("cSO") Is Nothing Then
            curr_SortOrder = context.Request.QueryString("cSO")
        End If
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("CRul")) Then
            clientRule = (context.Request.QueryString("CRul"))
        End If
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("flts")) Then
            ' filtersON is the second argument of every ff_Build_ddTables call, so a non-blank
            ' flts value applies to whichever list is built.
            filtersON = (context.Request.QueryString("flts"))
        End If
        If Not context.Request.QueryString("reqtextbxName") Is Nothing Then
            reqtextbxName = context.Request.QueryString("reqtextbxName")
        End If

        'Client And Employee paging
        'added ClientProject
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("CLPS")) Then
            ClientProjects = (context.Request.QueryString("CLPS"))
        End If
        'added Client
        If Not context.Request.QueryString("ClntID") Is Nothing Then
            ClntID = context.Request.QueryString("ClntID")
        End If

        'added for the new changes to remove the employee function in projects
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("SkipEmployeeControl")) Then
            SkipEmployeeControl = (context.Request.QueryString("SkipEmployeeControl"))
        End If

        'added status of the project status
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("MIProjStat")) Then
            MIProjstatus = (context.Request.QueryString("MIProjStat"))
        End If
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("ShowSupervisor")) Then
            ShowSupervisor = (context.Request.QueryString("ShowSupervisor"))
        End If
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("PConEcSecurity")) Then
            PConEcSecurity = (context.Request.QueryString("PConEcSecurity"))
        End If

        '01302015 - capture whether the new account name setting or account number is in play
        If Not String.IsNullOrWhiteSpace(context.Request.QueryString("checkAccountDisplayType")) Then
            ' Only the presence of a non-blank checkAccountDisplayType matters, because its value
            ' is never read. The setting is looked up under the upper-cased session user ID. If
            ' gs_UserID is not in Session, the late-bound ToUpper call throws here, before the
            ' Try, so that error is not traced.
            AccountDisplayType = gf_GetSettings(context.Session.Item("cnGlobal"), "DISPLAY_ACCOUNTBYNAME", "-1", True, context.Session.Item("gs_UserID").ToUpper)
        End If

        'Default to ON
        If String.IsNullOrWhiteSpace(context.Session.Item("UseProjectCtrl")) Then
            ' The item is read as an Object and converted to a String for the blank test. Once it
            ' holds the Boolean True, it converts to "True" and is never reset. The default is
            ' applied only when the key is absent or holds blank text.
            context.Session.Item("UseProjectCtrl") = True
        End If

        ' Starting from an empty table means the method never returns Nothing. Callers get
        ' zero rows when nothing matches.
        Dim dt As New DataTable()
        Dim viewBy As String = String.Empty
        Dim txt As String = String.Empty
        ' ReqObj is only consulted by the txtBx values "1", "2", "29" and "Reports". All other
        ' choices ignore it.
        If Not context.Request.QueryString("ReqObj") Is Nothing Then
            viewBy = context.Request.QueryString("ReqObj")
        End If
        If Not context.Request.QueryString("txtBx") Is Nothing Then
            txt = context.Request.QueryString("txtBx")
        End If
        ' Both values are stored in Session before any list is built. A later request therefore
        ' sees the last choice even when the build below throws or matches nothing.
        context.Session.Item("TxtBox") = txt
        context.Session.Item("ViewBy") = viewBy

        Try
            ' These are string comparisons, so "01" does not match "1" and an empty txtBx matches
            ' nothing. In those cases dt stays empty and strVal keeps its earlier value.
            Select Case txt
                'Employee------------------------------------------------------------
                Case "1"
                    ' Only ReqObj values "0", "1" and "2" build a list here. Any other value
                    ' returns an empty table, and strVal is left as it was.
                    Select Case viewBy
                        Case "0"
                            ' Every branch passes the same arguments and differs only in the
                            ' list name. MaximumRecords goes through CInt, so a stored value
                            ' that cannot convert throws, is logged below, and is rethrown.
                            dt = ff_Build_ddTables("Employee", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                            ' strVal is a class field that is set next to dt but is not returned.
                            ' It holds a label for the list just built, which is not always the
                            ' name passed to ff_Build_ddTables.
                            strVal = "Employee"

                        Case "1"
                            dt = ff_Build_ddTables("Project", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                            strVal = "Project"

                        Case "2"
                            dt = ff_Build_ddTables("Vendor", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                            strVal = "Vendor"
                    End Select

                    'Project ------------------------------------------------------------
                Case "2"
                    Select Case viewBy
                        ' ReqObj "0" and "2" both give the Project list. Only "1" switches to the
                        ' EmpVen list.
                        Case "0", "2"
                            dt = ff_Build_ddTables("Project", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                            strVal = "Project"


                            ' For percentage basis ---------------------------------------------------------------------------
                        Case "1"
                            dt = ff_Build_ddTables("EmpVen", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                            strVal = "EmpVen"
                    End Select


                    'Activity ------------------------------------------------------------
                Case "3"
                    dt = ff_Build_ddTables("Activity", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "Activity"

                    'Expense ------------------------------------------------------------
                Case "4"
                    dt = ff_Build_ddTables("Expense", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "Expense"

                    'Client ------------------------------------------------------------
                Case "5"
                    dt = ff_Build_ddTables("Client", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "Client"

                Case "6"
                    dt = ff_Build_ddTables("EG", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    ' Here the label differs from the list name: "EG" is built but strVal reads
                    ' "EmployeeGroup". The group cases that follow work the same way.
                    strVal = "EmployeeGroup"

                Case "7"
                    dt = ff_Build_ddTables("AG", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "ActivityGroups"

                Case "8"
                    dt = ff_Build_ddTables("ExG", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "ExpenseGroups"

                Case "9"
                    dt = ff_Build_ddTables("PG", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "ProjectGroups"

                Case "10"
                    dt = ff_Build_ddTables("CG", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "ClientGroups"

                Case "11"
                    dt = ff_Build_ddTables("INVNUM", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "InvoiceNumbers"

                Case "12"
                    dt = ff_Build_ddTables("Client Contact", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "Client Contact"

                Case "13"
                    dt = ff_Build_ddTables("SFS", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "SFS"

                Case "14"
                    dt = ff_Build_ddTables("EFS", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "EFS"

                Case "15"
                    dt = ff_Build_ddTables("Budget", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "Budget"

                Case "16"
                    dt = ff_Build_ddTables("Estimate", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "Estimate"

                Case "17"
                    dt = ff_Build_ddTables("PARENTPROJECT", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    ' The PARENTPROJECT list shares the label "Project" with the plain Project
                    ' list, so strVal alone cannot tell the two apart.
                    strVal = "Project"

                Case "18"
                    'Get list of enterprise users for the ECSecurity part
                    dt = ff_Build_ddTables("WebUsers", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "WebUsers"

                Case "19"
                    dt = ff_Build_ddTables("POActExp", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "POActExp"

                Case "20"
                    dt = ff_Build_ddTables("PONumbers", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "PuchaseOrder"

                Case "21"
                    dt = ff_Build_ddTables("VBNumbers", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "VendorBills"


                Case "22"
                    dt = ff_Build_ddTables("Billing Schedule Project", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "Billing Schedule Project"


                Case "23"
                    dt = ff_Build_ddTables("ControlActivity", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    ' ControlActivity is labelled "Activity", the same as txtBx "3", even though a
                    ' different list name is built.
                    strVal = "Activity"


                Case "24"
                    dt = ff_Build_ddTables("ControlExpenses", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "Expenses"

                Case "25"
                    dt = ff_Build_ddTables("ControlProjects", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "Projects"

                Case "26"
                    dt = ff_Build_ddTables("VG", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "VendorGroup"


                Case "27"
                    dt = ff_Build_ddTables("Employee Vendor Group", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "EmployeeVendorGroup"

                Case "28"
                    dt = ff_Build_ddTables("Assigned Employee", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "AssignedEmployee"

                Case "29"
                    ' Only the numbers 0 to 5 build a list. ReqObj "6" or higher converts without
                    ' error but matches no case, so the table comes back empty.
                    Select Case viewBy
                        ' viewBy is a String, but here it is compared with Integer literals,
                        ' unlike the string cases above, so Visual Basic converts it to a
                        ' number first. "0" and " 0" both match case 0. An empty or
                        ' non-numeric ReqObj throws InvalidCastException, which the Catch
                        ' below logs and rethrows.
                        Case 0
                            dt = ff_Build_ddTables("Employee and Groups", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                            strVal = "EmployeeAndGroups"

                        Case 1
                            dt = ff_Build_ddTables("Client and Groups", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                            strVal = "ClientAndGroups"

                        Case 2
                            dt = ff_Build_ddTables("Vendor and Groups", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                            strVal = "VendorAndGroups"

                        Case 3
                            dt = ff_Build_ddTables("Project and Groups", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                            strVal = "ProjectAndGroups"

                        Case 4
                            dt = ff_Build_ddTables("Activity and Groups", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                            strVal = "ActivityAndGroups"

                        Case 5
                            dt = ff_Build_ddTables("Expense and Groups", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                            strVal = "ExpenseAndGroups"

                    End Select

                Case "30"
                    ' Request.Params looks through the query string, form fields, cookies and
                    ' server variables. String.Concat with an empty string turns a missing value
                    ' into an empty string rather than Nothing.
                    Dim strControl As String = String.Concat(context.Request.Params("pReferenceField"), "")
                    If strControl <> "" Then

                    End If

                    dt = ff_Build_ddTables("REFNUM", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)

                    strVal = "ReferenceNumbers"


                Case "31"
                    dt = ff_Build_ddTables("Classifications", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "Classifications"

                Case "32"
                    dt = ff_Build_ddTables("TimeEntryEmployeeVendor", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "TimeEntryEmployeeVendor"

                Case "33"
                    dt = ff_Build_ddTables("TimeEntryActivity", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "TimeEntryActivity"

                Case "34"
                    dt = ff_Build_ddTables("SecurityProfiles", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "SecurityProfiles"

                Case "Reports"
                    ' For reports, ReqObj is passed straight through as the list name and also
                    ' becomes the label. For example, txtBx=Reports with ReqObj=Budget builds the
                    ' same list as txtBx "15", but strVal is set to "Budget". An absent ReqObj
                    ' passes an empty name.
                    dt = ff_Build_ddTables(viewBy, filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = viewBy

                Case "TEELIncomeExpenseAccountID"
                    ' This choice is matched by its full name rather than a number, so the caller
                    ' must send exactly this text in txtBx.
                    dt = ff_Build_ddTables("TEELIncomeExpenseAccountID", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "TEELIncomeExpenseAccountID"

                Case "35"
                    'PROJECT INVOICES are controled with project
                    dt = ff_Build_ddTables("PROJECTINVOICES", filtersON, CStr(UCase(context.Session.Item("gs_UserID"))), CInt(context.Session.Item("MaximumRecords")), CStr(UCase(context.Session.Item("gs_DataProvider"))), context.Session.Item("cnGlobal"), curr_ProjID, curr_EmpID)
                    strVal = "PROJECTINVOICES"

            End Select

        Catch ex As Exception
            ' ex.ToString() includes the exception type, message and stack trace, and TraceError
            ' sends them to the configured trace listeners.
            System.Diagnostics.Trace.TraceError(ex.ToString())
            ' A bare Throw rethrows the same exception with its stack trace intact. The caller
            ' never receives a partial table, but the Session values set above stay changed.
            Throw
        End Try


        ' dt is either the table from the matching build or the empty table created above. Callers
        ' can count rows without checking for Nothing.
        Return dt


    End Function

End Class
