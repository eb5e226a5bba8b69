' Loads the lookup lists for the project edit page and handles its save and client-change
' postbacks. fp_PopulateAjaxTable stores client, manager and project lists in Session (ClientData,
' ManagerData, ProjPhaseData) for the autosearch boxes. fp_PopulateCombos and
' fp_FillClientContactDropdown bind fee schedule, budget, estimate and contact lists straight to
' controls, each with a blank first row. Queries are built as text: the concatenation syntax
' depends on Session gs_DataProvider, and single quotes in user-derived values are doubled.
' fp_GetClientSecurity turns a pipe-delimited security string into Session
' AllowAddNew_ClientProjScreen, and lnkSave_Click chooses between updating an existing project and
' saving a new one.
Imports System.Data.OleDb
Imports System.Drawing

Partial Public Class Project_ProjectEdit
    Inherits BasePage


    ''' <summary>
    ''' When FloodClientOnly is True, only the client table is rebuilt, and the manager and project
    ''' queries are skipped by jumping to Cleanup.
    ''' </summary>
    Private Sub fp_PopulateAjaxTable(Optional ByVal FloodClientOnly As Boolean = False)
        'Make the datatable for Client filter based on security
        Dim myTable As System.Data.DataTable
        Dim lsSQL As String
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' Each row's ID column joins the client fields with ' |. ' separators, e.g. C001
                ' |. Smith |. Ann |. Acme |. E01. On SQL Server, coalesce stops one null field
                ' from turning the whole string null.
                lsSQL = "SELECT Client.ClientID, Client.ClientID + ' |. ' + coalesce(ClientLName,'') + ' |. ' + coalesce(ClientFName,'') + ' |. ' +  coalesce(ClientCompany,'') + ' |. ' + coalesce(EmployeeID,'') as ID FROM Client "
            Else
                ' Other providers build the same layout with & and doubled double quotes for the
                ' literal separators.
                lsSQL = "SELECT Client.ClientID, Client.ClientID & "" |. ""  & ClientLName & "" |. ""   & ClientFName & "" |. ""  & ClientCompany & "" |. ""  & EmployeeID  as ID  FROM Client "
            End If
            ' For non-supervisor users with security on and employee control not skipped, clients
            ' are narrowed to those owning a project the user controls (EmployeeControl rows with
            ' ControlType 1). DISTINCT stops a client with several such projects from matching
            ' more than once.
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And (Session("gs_UserID") & "").ToUpper <> "SUPERVISOR" Then
                lsSQL &= "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                lsSQL &= "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                lsSQL += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                lsSQL &= "ON Project.ProjectID = EC2.ControlID) EC "
                lsSQL &= "ON Client.ClientID = EC.ClientID "
            End If

            ' The WHERE clause comes after the optional join so the SQL is valid with or without
            ' it.
            lsSQL &= " WHERE (Status = 'Active'  OR Status Is Null) "

            'apply grid filters, if any.
            Dim filterString As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))
            ' The stored CLIENT_FILTERS text is spliced straight into IN(...), so it must already
            ' be a quoted, comma-separated list. It is applied only while chkFilters is ticked.
            If chkFilters.Checked AndAlso filterString <> "" Then
                lsSQL += "AND Client.ClientID IN(" + filterString + ") "
            End If


            lsSQL += " ORDER BY Client.ClientID;"

            myTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 0, 10, Session("MaximumRecords"), True)
            ' A blank row at index 0 gives the autosearch an empty choice ahead of the ordered
            ' clients.
            Dim newRow As DataRow = myTable.NewRow()
            newRow(0) = ""
            myTable.Rows.InsertAt(newRow, 0)
            ' The previous session table is emptied before the new one replaces it.
            If Session("ClientData") IsNot Nothing Then DirectCast(Session("ClientData"), System.Data.DataTable).Clear()
            Session("ClientData") = myTable
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
        If FloodClientOnly = True Then GoTo Cleanup
        Dim lsSQL_EMP As String
        Dim myTableEmp As System.Data.DataTable
        Dim lsManager As String
        'MANAGER TABLE
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSQL_EMP = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                lsSQL_EMP = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If

            lsSQL_EMP += " FROM Employee WHERE (  (Status IS NULL OR Status='Active')) "
            lsManager = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            ' A trailing comma would leave IN(...) with an empty last item, so it is cut, e.g.
            ' 'E01','E02', becomes 'E01','E02'.
            If lsManager.EndsWith(",") Then lsManager = lsManager.Substring(0, lsManager.Length - 1)
            If chkFilters.Checked AndAlso lsManager <> "" Then
                lsSQL_EMP += "AND EmployeeID IN(" + lsManager + ") "
            End If

            lsSQL_EMP += " ORDER BY EmployeeID;"

            myTableEmp = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsSQL_EMP, 1, 100, Session("MaximumRecords"), True)
            Session("ManagerData") = myTableEmp
            myTableEmp.Dispose()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

        'PROJECT PHASES
        Dim lsSQLProjPhase As String
        Dim myTableProjPhase As System.Data.DataTable
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSQLProjPhase = "SELECT ProjectID  AS ID FROM Project " 'Added ProjectID AS ID  27-Jan-2015
            Else
                lsSQLProjPhase = "SELECT ProjectID  AS ID   FROM Project " 'Added ProjectID AS ID 27-Jan-2015
            End If

            ' Unlike the client list, this join depends only on giProject_SkipEmployeeControl, not
            ' on gb_SecurityOn or the SUPERVISOR check.
            If Session("giProject_SkipEmployeeControl") = False Then
                lsSQLProjPhase += " INNER JOIN (SELECT ControlID FROM EmployeeControl " &
                                     "WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" &
                                     Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC " & " ON Project.ProjectID = EC.ControlID "
            End If

            lsSQLProjPhase += " WHERE ( ProjectStatus <> 'Inactive')"
            ' Without the read/update/delete-all right, non-supervisors see only projects whose
            ' EmployeeID is their own user ID.
            If Session("AllowReadUpdateDeleteAll_Proj") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
                lsSQLProjPhase += " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'"
            End If
            lsSQLProjPhase += "  ORDER BY ProjectID;"

            myTableProjPhase = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsSQLProjPhase, 1, 100, Session("MaximumRecords"), True)
            Session("ProjPhaseData") = myTableProjPhase
            myTableProjPhase.Dispose()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

' This is the jump target when FloodClientOnly is True.
Cleanup:

    End Sub

    ''' <summary>
    ''' Each list has its own Try, so a failing query leaves only its own control unbound and the
    ''' others still load.
    ''' </summary>
    Private Sub fp_PopulateCombos()
        Dim lsSQL As String = ""
        Dim lrwTable As System.Data.DataRow

        ' Fill in AutoSearch Fee Schedule
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSQL = "SELECT FSID, FSID + ' |. ' + coalesce(FSName,'')  as myText "
            Else
                lsSQL = "SELECT FSID, FSID & "" |. ""  & FSName   as myText "
            End If
            lsSQL += " FROM FeeSchedule WHERE (status IS NULL OR status = 'Active') ORDER BY FSID;"

            Dim myTable As System.Data.DataTable
            myTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 0, 10, Session("MaximumRecords"), True)
            lrwTable = myTable.NewRow()
            lrwTable.Item(0) = ""
            myTable.Rows.InsertAt(lrwTable, 0)
            cmbFS2.DataSource = myTable
            cmbFS2.DataBind()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

        'BRINGS IN DEFAULT FEESCHEDULE AUTOSEARCH
        Try
            ' dt is class-level state shared with the other fillers and is replaced on every use.
            dt = Nothing
            ' This reuses the fee schedule query still held in lsSQL, so this block must stay
            ' after the first one. cmbDFS2 gets its own table of the same rows.
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 0, 10, Session("MaximumRecords"), True)
            lrwTable = dt.NewRow()
            lrwTable.Item(0) = ""
            dt.Rows.InsertAt(lrwTable, 0)
            cmbDFS2.DataSource = dt
            cmbDFS2.DataBind()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try


        ' Fill in AutoSearch Expense Fee Schedule
        Try
            lsSQL = String.Empty
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSQL = "SELECT FSExpID, FSExpID + ' |. ' + coalesce(FSName,'')  as myText "
            Else
                lsSQL = "SELECT FSExpID, FSExpID & "" |. ""  & FSName   as myText "
            End If
            lsSQL += " FROM FeeScheduleExp WHERE (status IS NULL OR status = 'Active') ORDER BY FSExpID;"
            dt = Nothing
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 0, 10, Session("MaximumRecords"), True)
            lrwTable = dt.NewRow()
            lrwTable.Item(0) = ""
            dt.Rows.InsertAt(lrwTable, 0)
            cmbFSExp2.DataSource = dt
            cmbFSExp2.DataBind()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

        ' AutoSearch Budget   31-Dec-2014
        Try
            lsSQL = String.Empty
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSQL = "SELECT BudgetID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  as myText "
            Else
                lsSQL = "SELECT BudgetID, BudgetID & "" |. ""  & BudgetGroupDesc   as myText "
            End If
            ' Budget rows are split on IsEstimate: 0 feeds cmbBudget here, and -1 feeds
            ' ddlEstimate below.
            lsSQL += " FROM Budget WHERE IsEstimate = 0 AND (status IS NULL OR status = 'Active') ORDER BY BudgetID;"
            dt = Nothing
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 0, 10, Session("MaximumRecords"), True)
            lrwTable = dt.NewRow()
            lrwTable.Item(0) = ""
            dt.Rows.InsertAt(lrwTable, 0)
            cmbBudget.DataSource = dt
            cmbBudget.DataBind()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

        'Fill in Autosearch Estimate  02-Sep-2015
        Try
            lsSQL = String.Empty
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSQL = "SELECT BudgetID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  as myText "
            Else
                lsSQL = "SELECT BudgetID, BudgetID & "" |. ""  & BudgetGroupDesc   as myText "
            End If
            lsSQL += " FROM Budget WHERE IsEstimate = -1 AND (status IS NULL OR status = 'Active') ORDER BY BudgetID;"
            dt = Nothing
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 0, 10, Session("MaximumRecords"), True)
            lrwTable = dt.NewRow()
            lrwTable.Item(0) = ""
            dt.Rows.InsertAt(lrwTable, 0)
            ddlEstimate.DataSource = dt
            ddlEstimate.DataBind()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    Private Sub fp_FillClientContactDropdown()

        Dim lrwTable As DataRow

        '--field comment: Type:datalist Name:cmbContact
        '--field comment: Type:datafield Name:CliConID Table:ClientContact Length:6
        Try
            ' Contacts are listed for the client in hdnOldClient, with quotes doubled so the ID
            ' stays one literal.
            lsSQL = "SELECT CliConID FROM ClientContact WHERE ClientID = '" & hdnOldClient.Value.Replace("'", "''") & "' ORDER BY CliConID;"
            dt = Nothing
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 0, 10, Session("MaximumRecords"), True)
            lrwTable = dt.NewRow()
            lrwTable.Item(0) = ""
            dt.Rows.InsertAt(lrwTable, 0)
            cmbContact2.DataSource = dt
            cmbContact2.DataBind()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    Private Sub fp_GetClientSecurity(ByVal UID As String)
        'Simply poll the security list and set form control properties
        'to match security
        Dim lsStr As String
        ' a1 holds 17 flags (indexes 0 to 16), and all are preset to 1 so any flag the security
        ' string doesn't supply stays allowed.
        Dim a1(16) As Byte
        Dim i As Int16
        Dim li As Int16
        ' Any error is swallowed, leaving AllowAddNew_ClientProjScreen at the True set first.
        Try
            'SECURITY BLOCK STARTS
            Session("AllowAddNew_ClientProjScreen") = True
            For i = 0 To a1.Length - 1
                a1(i) = "1"
            Next
            'Check the security setting.
            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then

                ' The security string is looked up for the UID argument, while the gate above
                ' checks the session user.
                lsStr = gf_GetSecuritySettings(6, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)
                ' Replace does not rescan its own output, so one pass can leave empty slots.
                ' Example: |0|||1| becomes |0|1||1| after one pass and |0|1|1|1| after two, so
                ' each empty slot defaults to 1.
                lsStr = lsStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")


                'NOW PARSE THE SECURITY SETTINGS STRING (lsStr) THAT WAS PASSED
                If Left(lsStr, 1) = "|" Then lsStr = Mid(lsStr, 2, lsStr.Length - 2)
                ' After the outer pipes are stripped, flags sit at even positions, e.g. 1|1|1|0
                ' gives i = 0, 2, 4, 6 and fills a1(0) to a1(3) with 1, 1, 1, 0.
                For i = 0 To Len(Trim(lsStr)) - 1 Step 2
                    ' The empty Catch blocks absorb an li past 16 or a character that won't
                    ' convert to Byte, so parsing carries on.
                    Try
                        a1(li) = "1"
                    Catch
                    End Try
                    Try
                        ' The one-character string converts to a Byte, so "0" stores 0.
                        a1(li) = lsStr.Substring(i, 1)
                    Catch
                    End Try
                    li = li + 1
                Next

                ' The fourth flag controls adding new records from the client project screen.
                If a1(3) = 0 Then Session("AllowAddNew_ClientProjScreen") = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        ' In VB, comparing a String with <> Nothing is True only for a non-empty value, so this
        ' path needs a real ProjectID, not the literal '', in Edit mode.
        If Request.Params("ProjectID") <> Nothing And Request.Params("ProjectID") <> "''" And Session("ProjectMode") = "Edit" Then
            If hdnParentOnly.Value = "True" Then
                Session("ProjectID") = lblID.Text
                ' fp_Update runs only while fs_isUpdate is False.
                If fs_isUpdate = False Then
                    fp_Update()
                End If
                lblID.BackColor = Color.LightGray
                lnkSave.Enabled = Session("AllowUpdate_Proj")
            End If

            ' This check is separate from the parent-only one, so both can run in one click and
            ' share the same fs_isUpdate guard.
            If hdnPrjPhasesStatusChange.Value <> "False" Then
                'Only when the Contract Amount link was clicked are the phases saved immediately.

                If hdnContractAmountPhaseChanged.Value <> "False" Then

                    Session("ProjectID") = lblID.Text
                    If fs_isUpdate = False Then
                        fp_Update()
                    End If
                    lblID.BackColor = Color.LightGray
                    lnkSave.Enabled = Session("AllowUpdate_Proj")

                End If
            End If
        Else
            ' This branch saves a new record, locks the ID once it has a value and enables New
            ' according to AllowAddNew_Proj.
            Session("ProjectID") = lblID.Text
            fp_SaveRecord()

            If lblID.Text <> "" Then lblID.Enabled = False
            lnkNew.Enabled = Session("AllowAddNew_Proj")
        End If
        'Adding Project Status warning into consideration when making new edits
        txtBufferState.Value = "0"
    End Sub
    ''' <summary>
    ''' The client box posts back when a client is picked, and the count below is taken for the
    ''' previous client held in hdnPrevClient.
    ''' </summary>
    Protected Sub txtClientAjax_TextChanged(sender As Object, e As EventArgs) Handles txtClientAjax.TextChanged
        'in AutoPostBack mode for client search textbox. Fires on client select
        Dim lsSQL As String = ""

        '-- Check if Client has any PO
        lsSQL = "Select COUNT(PurchaseOrder.PONumber) FROM PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID=PurchaseOrderDetail.POID "

        '-- In AJAX Mode the page needs to load again, therefore the old client value comes from the hidden field hdnPrevClient
        lsSQL += "WHERE PurchaseOrder.ClientID='" + hdnPrevClient.Value.Replace("'", "''") + "' AND PurchaseOrderDetail.ProjectID='" + Replace(CStr(Session("ProjectID")), "'", "''") + "';"
        ' txtTemp receives the number of purchase order detail lines that tie the previous client
        ' to this project.
        txtTemp.Text = gf_ExecuteQueryScalar(lsSQL, CType(Session("cnGlobal"), OleDbConnection))
        If Session("ProjectMode") = "Edit" Then
            ' In Edit mode a zero count is raised to "1", so txtTemp never reads "0" for an
            ' existing project.
            If txtTemp.Text = "0" Then
                txtTemp.Text = "1"
            End If
        End If
        '-- Check if the Client has the current Manager
        fp_checkClientManager()

        If HiddenField1.Text <> "" Then
            Dim strMessage As String = "You have associated a new client to an existing project. "
            strMessage &= "would you like to update previous invoices and payments  "
            strMessage &= "and assigned to this new client? "
        End If
        ' hdnSetFocus.Value is a string that VB converts to compare with 3, and focus then returns
        ' to the manager box.
        If hdnSetFocus.Value = 3 Then
            txtMangr.Focus()
        End If
    End Sub
End Class
