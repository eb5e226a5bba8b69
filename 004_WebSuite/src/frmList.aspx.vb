Imports System.Web.UI.WebControls
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web

Partial Public Class frmList : Inherits System.Web.UI.Page

#Region "Declaration Section"

#End Region 'Declaration Section

#Region "Page Load Routine"

	''' <summary>
	''' Runs on every request to check the session and copy query-string switches into the page's
	''' fields. Only on the first load (not a postback) does it build the selection list. The TxtBox
	''' code, and for some codes ViewBy, picks which list ff_Build_ddTables returns and sets the
	''' title and strVal. The rows are then sorted by the user's saved setting, stored in
	''' Session("ListTble") and bound to gridlist, whose ID column links back to the caller through
	''' updateWin.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

		' On postbacks DT is never assigned. On a first load it starts as an empty table, so an
		' unmatched TxtBox code leaves zero rows and nothing is bound.
		Dim DT As DataTable
		'  _______________________________
		' / LOADING QUERY STRING OR ARGS \
		'//---- for 2015 hot fixes
		'//---- 06/21/2011
		'//---- community ( WEB323 )
		If Session("ID") <> Session.SessionID Then
            ' Reached when the stored Session("ID") differs from the current SessionID, as happens
            ' when a fresh session replaces one that ran out. Response.End stops the request, so
            ' none of the query-string or list code below runs for it.
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
			Response.Write(gs_SessionExpireMessage)
			Response.End()
        End If
        '//----end community ( WEB323 )

		If Not Request.QueryString("frm") Is Nothing Then Reqfrm = Request.QueryString("frm")
		' The empty-string check keeps CBool from seeing "". A present value converts as VB text
		' does: "1" or "True" gives True, "0" or "False" gives False, and other text throws. An
		' absent key leaves the field's current value untouched.
		If Not Request.QueryString("EmpMNGR") Is Nothing Then
			If Request.QueryString("EmpMNGR") <> "" Then RUD_EmpMNGR = CBool(Request.QueryString("EmpMNGR"))
		End If
		If Not Request.QueryString("TERUDNUrTEs") Is Nothing Then
			If Request.QueryString("TERUDNUrTEs") <> "" Then TERUDNUrTEs = CBool(Request.QueryString("TERUDNUrTEs"))
		End If

		' The IDs stay strings. curr_ProjID drives the project-control lookup further down, and
		' both IDs are passed to every ff_Build_ddTables call.
		If Not Request.QueryString("cEID") Is Nothing Then curr_EmpID = Request.QueryString("cEID")
		If Not Request.QueryString("cPID") Is Nothing Then curr_ProjID = Request.QueryString("cPID")
		If Not Request.QueryString("status") Is Nothing Then
			If Request.QueryString("status") <> "" Then status = CBool(Request.QueryString("status"))
		End If
		' PC has three outcomes. Absent leaves projectcontrol as it was, present but empty forces
		' True, and "0" or "1" converts through CBool.
		If Not Request.QueryString("PC") Is Nothing Then
			If Request.QueryString("PC") = "" Then
				'// PC is empty
				projectcontrol = True
			Else
				'// PC containts 0/1
				projectcontrol = CBool(Request.QueryString("PC"))
			End If
		End If
		' The grid sort applied further down comes from gf_GetSettings, not from this value.
		If Not Request.QueryString("cSO") Is Nothing Then curr_SortOrder = Request.QueryString("cSO")
		If Not Request.QueryString("CRul") Is Nothing Then
			If Request.QueryString("CRul") <> "" Then clientRule = CBool(Request.QueryString("CRul"))
		End If

		If Not Request.QueryString("flts") Is Nothing Then
			If Request.QueryString("flts") <> "" Then filtersON = CBool(Request.QueryString("flts"))
		End If

		If Not Request.QueryString("reqtextbxName") Is Nothing Then reqtextbxName = Request.QueryString("reqtextbxName")


		' Only the key's presence is checked here and in the next few flags, so whatever text it
		' carries goes straight to CBool.
		If Not Request.QueryString("CLPS") Is Nothing Then ClientProjects = CBool(Request.QueryString("CLPS"))

		If Not Request.QueryString("ClntID") Is Nothing Then ClntID = Request.QueryString("ClntID")

		If Not Request.QueryString("SkipEmployeeControl") Is Nothing Then SkipEmployeeControl = CBool(Request.QueryString("SkipEmployeeControl"))

		If Not Request.QueryString("PConEcSecurity") Is Nothing Then PConEcSecurity = CBool(Request.QueryString("PConEcSecurity"))

		If Not Request.QueryString("MIProjStat") Is Nothing Then MIProjstatus = CBool(Request.QueryString("MIProjStat"))
        'PW-7024 Allow supervisor to be displayed as a column in the Project list
        If Not Request.QueryString("ShowSupervisor") Is Nothing Then ShowSupervisor = CBool(Request.QueryString("ShowSupervisor"))
        If Not Request.QueryString("ProjMngr") Is Nothing Then
			If Request.QueryString("ProjMngr") <> "" Then ProjMngr = CBool(Request.QueryString("ProjMngr"))
		End If
		' The IsGroup value is kept in CtrlID. CtrlID, Submit and Index are written into every
		' row's link as updateWin's last three arguments.
		If Not Request.QueryString("IsGroup") Is Nothing Then CtrlID = Request.QueryString("IsGroup")
		If Not Request.QueryString("Submit") Is Nothing Then Submit = Request.QueryString("Submit")
		' CShort takes numeric text within the Short range; anything else throws before the list
		' is built.
		If Not Request.QueryString("Index") Is Nothing Then Index = CShort(Request.QueryString("Index"))

		'//---- save the current user selected project to "UseProjectCtrl" Session
		'//---- to temporarily overwrite the default "UseProjectCtrl" Session
		'//---- 06/01/2011
		'//---- WEB312
		If curr_ProjID <> "" Then Session("UseProjectCtrl") = gf_IsProjectControlON(curr_ProjID, CType(Context.Session("cnGlobal"), OleDbConnection))
		'////---- end: WEB312

		If String.IsNullOrEmpty(Session("UseProjectCtrl")) Then
			' Session("UseProjectCtrl") is overwritten whenever a project ID came in. Without one,
			' an earlier stored value (even False, whose text is not empty) is kept, and only a
			' missing or empty value falls back to True.
			Session("UseProjectCtrl") = True
		End If
		If Context.Request.QueryString("showConsultants") IsNot Nothing Then
			ShowConsultants = CBool(Context.Request.QueryString("showConsultants"))
		End If
		' PageSize mirrors whatever page size the grid itself carries.
		PageSize = gridlist.PageSize

		' The whole list build, title, link format and sort only happen on the first load, so
		' paging or sorting postbacks never rebuild DT here.
		If Not Me.Page.IsPostBack Then
			DT = New DataTable
			Dim ViewBy As String = String.Empty
			Dim TxtBox As String = String.Empty
			If Request.QueryString("ReqObj") IsNot Nothing Then ViewBy = Request.QueryString("ReqObj")
			If Request.QueryString("txtBx") IsNot Nothing Then TxtBox = Request.QueryString("txtBx")


			' Both codes are stored in Session so the link format below can read them back. They
			' also stay available to later requests of this session.
			Session("TxtBox") = TxtBox
			Session("ViewBy") = ViewBy
			' Any exception from a builder or a label lookup is discarded. Processing then
			' continues to the headers and sort with DT as it stood: the empty starting table or
			' whatever was assigned before the failure.
			Try
				'//Fill DataTable
				If TxtBox = "1" Then
					Select Case ViewBy
						Case "0" 'Employee
							' For example, TxtBox "1" with ViewBy "0" fetches the "Employee" list
							' and titles it with the employee custom label, so the label text
							' shows between the brackets.
							DT = ff_Build_ddTables("Employee", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   CStr(UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
							Me.lblTitle.Text = " List of [ " & Session("gs_Employee_CusLabels_0") & " ]"
							strVal = "Employee"
						Case "1"  'Project 
							' strVal "Project" set here, by codes "2"/"0", "2"/"2" and by code
							' "17" is the one value that exempts the list from the client-ID sort
							' remapping below.
							DT = ff_Build_ddTables("Project", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
							Me.lblTitle.Text = " List of [ " & Session("gs_Project_CusLabels_0") & " ]"
							strVal = "Project"
						Case "2" 'Vendor
							DT = ff_Build_ddTables("Vendor", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
							Me.lblTitle.Text = " List of [ " & Session("VNDRCustonLabel") & " ]"
							strVal = "Vendor"
					End Select
				End If

				' For code "2", ViewBy "0" and "2" both give the project list, while "1" gives the
				' "EmpVen" list under the employee label. Any other ViewBy fetches nothing.
				If TxtBox = "2" Then
					Select Case ViewBy
						Case "0", "2"
							DT = ff_Build_ddTables("Project", filtersON, _
							CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
							(UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
							Me.lblTitle.Text = " List of [ " & Session("gs_Project_CusLabels_0") & " ]"
							strVal = "Project"
						Case "1"
							DT = ff_Build_ddTables("EmpVen", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
							Me.lblTitle.Text = " List of [ " & Session("gs_Employee_CusLabels_0") & " ]"
							strVal = "EmpVen"
					End Select
				End If

				If TxtBox = "3" Then
					Me.lblTitle.Text = " List of [ " & Session("Activity_CustomLabel") & " ]"
					DT = ff_Build_ddTables("Activity", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "Activity"
				End If
				If TxtBox = "4" Then
					Me.lblTitle.Text = " List of [ " & Session("EC_CustomLabel") & " ]"
					DT = ff_Build_ddTables("Expense", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "Expense"
				End If
				If TxtBox = "5" Then
					Me.lblTitle.Text = " List of [ " & Session("Client_CustomLabel") & " ]"
					DT = ff_Build_ddTables("Client", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "Client"
				End If
				If TxtBox = "6" Then 'Employee Groups
					Me.lblTitle.Text = " List of [ " & Session("gs_Employee_CusLabels_0") & " ] Groups"
					DT = ff_Build_ddTables("EG", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "EmployeeGroup"
				End If
				If TxtBox = "7" Then 'Activity Groups
					Me.lblTitle.Text = " List of [ " & Session("Activity_CustomLabel") & " ] Groups"
					DT = ff_Build_ddTables("AG", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "ActivityGroups"
				End If
				If TxtBox = "8" Then 'Expense Group
					Me.lblTitle.Text = " List of [ " & Session("EC_CustomLabel") & " ] Groups"
					DT = ff_Build_ddTables("ExG", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "ExpenseGroups"
				End If
				If TxtBox = "9" Then 'Project Groups
					Me.lblTitle.Text = " List of [ " & Session("gs_Project_CusLabels_0") & " ] Groups"
					DT = ff_Build_ddTables("PG", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "ProjectGroups"
				End If
				If TxtBox = "10" Then 'Client Groups
					Me.lblTitle.Text = " List of [ " & Session("Client_CustomLabel") & " ] Groups"
					DT = ff_Build_ddTables("CG", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "ClientGroups"
				End If

				If TxtBox = "11" Then 'Invoice Number (BILLS RECEIVABLE)
					Me.lblTitle.Text = " List of Invoice Number"
					DT = ff_Build_ddTables("INVNUM", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "InvoiceNumbers"
				End If

				If TxtBox = "12" Then 'CLIENT CONTACT
					Me.lblTitle.Text = " List of [ " & Session("Client_CustomLabel") & " Contact]"
					DT = ff_Build_ddTables("Client Contact", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "Client Contact"
				End If

				If TxtBox = "13" Then 'SFS
					Me.lblTitle.Text = " List of [ SFS ]"
					DT = ff_Build_ddTables("SFS", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "SFS"
				End If

				If TxtBox = "14" Then 'EFS
					Me.lblTitle.Text = " List of [ EFS ]"
					DT = ff_Build_ddTables("EFS", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "EFS"
				End If

				If TxtBox = "15" Then 'Budget
					Me.lblTitle.Text = " List of [ Budget ]"
					DT = ff_Build_ddTables("Budget", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "Budget"
				End If

				If TxtBox = "16" Then 'Estimate
					Me.lblTitle.Text = " List of [ Estimate ]"
					DT = ff_Build_ddTables("Estimate", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "Estimate"
				End If

				If TxtBox = "17" Then 'Budget&Estimate
					Me.lblTitle.Text = " List of [ " & Session("gs_Project_CusLabels_0") & " ]"
					' The "PARENTPROJECT" list is tagged as "Project", so it sorts like the
					' ordinary project list.
					DT = ff_Build_ddTables("PARENTPROJECT", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "Project"
				End If

				If TxtBox = "18" Then ' WEB USER
					Me.lblTitle.Text = " List of Web User"
					DT = ff_Build_ddTables("WebUsers", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "WebUsers"
				End If

				If TxtBox = "19" Then ' Activity - Expense Category
					Me.lblTitle.Text = " List of [ " & Session("Activity_CustomLabel") & " / " & Session("EC_CustomLabel") & " ]"
					DT = ff_Build_ddTables("POActExp", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "POActExp"
				End If

				If TxtBox = "20" Then ' PURCHASE ORDER
					Me.lblTitle.Text = " List of [ " & Session("PurchaseOrder_CustomLabel") & " ]"
					DT = ff_Build_ddTables("PONumbers", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "PuchaseOrder"
				End If

				If TxtBox = "21" Then ' Vendor Bills
					Me.lblTitle.Text = " List of " & Session("VNDRCustonLabel") & " Bills"
					DT = ff_Build_ddTables("VBNumbers", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "VendorBills"
				End If

				If TxtBox = "22" Then 'Billing Schedule Project
					Me.lblTitle.Text = " List of [ " & Session("gs_Project_CusLabels_0") & " ]"
					DT = ff_Build_ddTables("Billing Schedule Project", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "Billing Schedule Project"
				End If

				If TxtBox = "23" Then 'Control Activity
					Me.lblTitle.Text = "List of [ " & Session("Activity_CustomLabel") & " ]"
					DT = ff_Build_ddTables("ControlActivity", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					' strVal here reuses "Activity" rather than the list key.
					strVal = "Activity"
				End If

				If TxtBox = "24" Then 'Control Expenses
					Me.lblTitle.Text = "List of [ " & Session("Activity_CustomLabel") & " ]"
					DT = ff_Build_ddTables("ControlExpenses", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "Expenses"
				End If

				If TxtBox = "25" Then 'Control Projects
					Me.lblTitle.Text = "List of [ " & Session("gs_Project_CusLabels_0") & " ]"
					DT = ff_Build_ddTables("ControlProjects", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "Projects"
				End If

				' ViewBy is passed straight through as the list key and becomes strVal. Because
				' that text comes from the query string, the title HTML-encodes it, while other
				' titles are built from session labels.
				If TxtBox = "Reports" Then
					DT = ff_Build_ddTables(ViewBy, filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					Me.lblTitle.Text = " List of [ " & HttpUtility.HtmlEncode(ViewBy) & " ]"
					strVal = ViewBy
				End If

				'Vendor Groups
				'----start--- rollback Korean Customer
				If TxtBox = "26" Then
					Me.lblTitle.Text = " List of [ " & Session("VNDRCustonLabel") & " ]"
					DT = ff_Build_ddTables("VG", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "VendorGroup"
				End If


				If TxtBox = "27" Then ' EMPLOYEE VENDOR GROUP
					Me.lblTitle.Text = " List of [ " & Session("gs_Project_CusLabels_0") & " Manager Groups ]"
					DT = ff_Build_ddTables("Employee Vendor Group", filtersON, _
											CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
											(UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "EmployeeVendorGroup"
				End If

				If TxtBox = "28" Then 'Re-Assign Employee
					Me.lblTitle.Text = " List of [ Re-Assign " & Session("gs_Employee_CusLabels_0") & " ]"
					DT = ff_Build_ddTables("Assigned Employee", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "AssignedEmployee"
				End If

				'Employee and Groups
				If TxtBox = "29" Then
					' ViewBy is a string matched against numeric cases, so the texts "0" to "5"
					' select employee, client, vendor, project, activity and expense lists, each
					' with its groups.
					Select Case ViewBy
						Case 0
							Me.lblTitle.Text = " List of [" & Session("gs_Employee_CusLabels_0") & " and " & Session("gs_Employee_CusLabels_0") & " Groups ]"
							DT = ff_Build_ddTables("Employee and Groups", filtersON, _
													CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
													(UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
							strVal = "EmployeeAndGroups"
						Case 1
							Me.lblTitle.Text = " List of [" & Session("Client_CustomLabel") & " and " & Session("Client_CustomLabel") & " Groups ]"
							DT = ff_Build_ddTables("Client and Groups", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
							strVal = "ClientAndGroups"
						Case 2
							Me.lblTitle.Text = " List of [" & Session("VNDRCustonLabel") & " and " & Session("VNDRCustonLabel") & " Groups ]"
							DT = ff_Build_ddTables("Vendor and Groups", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
							strVal = "VendorAndGroups"
						Case 3
							Me.lblTitle.Text = " List of [" & Session("gs_Project_CusLabels_0") & " and " & Session("gs_Project_CusLabels_0") & " Groups ]"
							DT = ff_Build_ddTables("Project and Groups", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
							strVal = "ProjectAndGroups"
						Case 4
							Me.lblTitle.Text = " List of [" & Session("Activity_CustomLabel") & " and " & Session("Activity_CustomLabel") & " Groups ]"
							DT = ff_Build_ddTables("Activity and Groups", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
							strVal = "ActivityAndGroups"
						Case 5
							Me.lblTitle.Text = " List of [" & Session("EC_CustomLabel") & " and " & Session("EC_CustomLabel") & " Groups ]"
							DT = ff_Build_ddTables("Expense and Groups", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
							strVal = "ExpenseAndGroups"
					End Select
				End If

				If TxtBox = "30" Then 'Reference Number
					Me.lblTitle.Text = " List of Reference Numbers"
					' Concatenating with "" turns a missing parameter into an empty string, so
					' ToUpper below is only called on real text. Request.Params also looks in form
					' fields and cookies, and "rfnumber" in any case switches the title.
					If String.Concat(Request.Params("pReferenceField"), "") <> "" Then
						If Request.Params("pReferenceField").ToUpper = "RFNUMBER" Then Me.lblTitle.Text = " List of Referral Numbers"
					End If
					DT = ff_Build_ddTables("REFNUM", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "ReferenceNumbers"
				End If

				If TxtBox = "31" Then ' Classifications
					Me.lblTitle.Text = " List of Classifications"
					DT = ff_Build_ddTables("Classifications", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "Classifications"
				End If

				If TxtBox = "32" Then ' TIME/EXPENSE ENTRY EMPLOYEE-VENDOR PAIR
					Me.lblTitle.Text = " List of [" & Session("gs_Employee_CusLabels_0") & " and " & Session("VNDRCustonLabel") & " ]"
					DT = ff_Build_ddTables("TimeEntryEmployeeVendor", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "TimeEntryEmployeeVendor"
				End If

				If TxtBox = "33" Then ' TIME ENTRY ACTIVITY
					Me.lblTitle.Text = " List of [" & Session("Activity_CustomLabel") & " ]"
					DT = ff_Build_ddTables("TimeEntryActivity", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "TimeEntryActivity"
				End If

				If TxtBox = "34" Then ' SECURITY PROFILES
					Me.lblTitle.Text = " List of [ Security Profiles ]"
					DT = ff_Build_ddTables("SecurityProfiles", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "SecurityProfiles"
				End If

				'//Accounts List / Merge to Accounts
				If TxtBox = "35" Then
					' Only the title depends on ViewBy. Both "1" and "2" fetch the same
					' "AccountList", and any other ViewBy leaves the title as the page defines it.
					Select Case ViewBy
						Case "1"
							Me.lblTitle.Text = " List of [ Accounts ]"
						Case "2"
							Me.lblTitle.Text = " List of [ Merge to Accounts ]"
					End Select
					DT = ff_Build_ddTables("AccountList", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "AccountList"
				End If

				'//Items
				If TxtBox = "36" Then
					Me.lblTitle.Text = " List of [ Items ]"
					DT = ff_Build_ddTables("Items", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					' The items list is tagged "Activity" in strVal.
					strVal = "Activity"
				End If

				'//Income/Expense Account
				If TxtBox = "TEELIncomeExpenseAccountID" Then
					Me.lblTitle.Text = " List of [ Income Expense Accounts ]"
					DT = ff_Build_ddTables("TEELIncomeExpenseAccountID", filtersON, _
												   CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), _
												   (UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
					strVal = "TEELIncomeExpenseAccountID"
				End If

			Catch ex As System.Exception
			End Try

			'//Update Columns Header
			gridlist.Columns(0).HeaderText = "ID"
			' These headers and sorting are set on each first load, outside the Try, so they apply
			' even when the list fetch failed.
			gridlist.Columns(1).HeaderText = "Name"
			gridlist.AllowSorting = True

			'//Navigate Link back to TimeEntry
			Dim _navLink As HyperLinkColumn
			' The first column has to be a HyperLinkColumn; any other column type makes this cast
			' throw.
			_navLink = CType(gridlist.Columns(0), HyperLinkColumn)

			' The grid fills {0} with each row's link field through a format string, which is why
			' every inserted value goes through JsLinkText (braces doubled) or JsLinkLiteral. For
			' example, TxtBox "1", ViewBy "0", reqtextbxName "txtEmp", empty Submit and CtrlID and
			' Index 0 give: Javascript:updateWin("{0}",'1','0',
			' 'txtEmp',this,undefined,false,'',0);
			_navLink.DataNavigateUrlFormatString = "Javascript:updateWin(""{0}"",'" + JsLinkText(Session("TxtBox")) + _
					"','" + JsLinkText(Session("ViewBy")) + "', '" + _
					JsLinkText(reqtextbxName) + "',this,undefined," & _
					JsLinkLiteral(Submit) & ",'" & _
					JsLinkText(CtrlID) & _
					"'," & Index & ");"

			Dim SortOrder As String = ""
			' The saved per-user sort is read under the key "FrmList_GRID_SORTFLD", with "ID ASC"
			' passed as the fallback. It has the form column name, a space and ASC or DESC.
			SortOrder = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FrmList_GRID_SORTFLD", "ID ASC", True, Session("gs_UserID").ToUpper)
			' For lists other than projects, a saved sort on the client-label ID column is mapped
			' to plain ID with its direction kept. With a client label of "Client", "ClientID
			' DESC" becomes "ID DESC". Or evaluates both comparisons.
			If Not strVal = "Project" AndAlso (SortOrder = Session("Client_CustomLabel") & "ID ASC" Or SortOrder = Session("Client_CustomLabel") & "ID DESC") Then
				SortOrder = If(SortOrder.EndsWith("DESC"), "ID DESC", "ID ASC")
			End If
			' Any text containing "ASC" records "ASC" and everything else records "DESC", so "Name
			' DESC" stores "DESC".
			Session("TLIST_LastSortOrder") = IIf(SortOrder.Contains("ASC"), "ASC", "DESC")
			' This placeholder view is only replaced, and only sorted, when DT has rows.
			Dim dv As New DataView
			If Not DT Is Nothing Then
				If DT.Rows.Count > 0 Then
					dv = DT.DefaultView
					' Removing the direction words leaves the column name, so "Name DESC" checks
					' for a Name column. If the table lacks that column, the sort falls back to ID
					' ascending instead of failing on an unknown column.
					If Not DT.Columns.Contains(SortOrder.Replace("ASC", "").Replace("DESC", "").Trim) Then
						dv.Sort = "ID ASC"
					Else
						dv.Sort = SortOrder
					End If
					' ToTable copies the rows in view order. As a result, the table stored in
					' Session("ListTble") and the one bound to the grid are both already sorted.
					DT = dv.ToTable
					Session("ListTble") = DT
					' With no rows the grid is not bound and Session("ListTble") keeps whatever an
					' earlier list stored there.
					gridlist.DataSource = DT
					gridlist.DataBind()
				End If
			End If

			' The pager only appears when the bound rows fill at least two pages of PageSize.
			gridlist.PagerStyle.Visible = (gridlist.PageCount >= 2)
			' Only the local reference is cleared. The sorted table stays reachable through
			' Session("ListTble").
			DT = Nothing

		End If

	End Sub

#End Region

	Private Shared Function JsLinkText(ByVal value As Object) As String
		Return HttpUtility.JavaScriptStringEncode(CStr(value)).Replace("%", "\u0025").Replace("{", "{{").Replace("}", "}}")
	End Function

	''' <summary>
	''' Turns Submit into a bare script literal for updateWin: a boolean, a number, or a quoted
	''' string, in that order of checks.
	''' </summary>
	Private Shared Function JsLinkLiteral(ByVal value As Object) As String
		Dim text As String = CStr(value)
		Dim flag As Boolean
		Dim number As Double
		' A script literal: no value is false and a flag is written as the script's true/false
		' (an empty argument or VB's True would end the link's script in an error).
		If String.IsNullOrEmpty(text) Then Return "false"
		' Boolean.TryParse ignores case and surrounding spaces, so "True", "FALSE" and " true "
		' all map to script booleans.
		If Boolean.TryParse(text, flag) Then Return If(flag, "true", "false")
		' Invariant-culture Float parsing accepts a sign, a decimal point and an exponent but no
		' thousands separators. "-2.5e1" is therefore written unquoted exactly as given, while
		' "1,000" falls through to a quoted string. Note "1" stays the number 1 rather than
		' becoming true.
		If Double.TryParse(text, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, number) Then
			Return text
		End If
		' Any other text, such as Save, is written as the quoted and escaped string 'Save'.
		Return "'" & JsLinkText(text) & "'"
	End Function

End Class
