Imports System.Configuration.ConfigurationManager
Imports System.Math
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports BQCore.DesignUtilities

Imports BQNetCore.AccountingUtils

Partial Public Class frmProjectChange
    Inherits System.Web.UI.Page


#Region "Page Load"
    ''' <summary>
    ''' Edits many Project rows at once from a single form. On the first load, Page_Load applies
    ''' labels from the session and fills the lookup combos. It also stores employee, client and
    ''' project-group tables in the session, where the client-side autocomplete boxes find them by
    ''' key name. It then binds the project grid and ticks the grid rows whose IDs arrive in the
    ''' PIDs query string. Every request re-applies the update permission to the save link. Saving
    ''' calls fp_ApplyBatchChange, which validates the form, selects the target projects from either
    ''' the ticked grid rows or a project group, writes each requested value into every selected
    ''' row, and sends all rows back through one adapter Update. f_dsProject holds the grid's
    ''' Project table for the current request only.
    ''' </summary>
    Private f_dsProject As New DataSet

    ''' <summary>
    ''' The session check runs before anything else. When the stored ID no longer matches the
    ''' current SessionID, the timeout text is written and Response.End stops the request, so no
    ''' session-dependent code below runs. Order matters on the first load: fp_FillDropDownLists
    ''' binds the project grid through GetProjects, so it must run before
    ''' fp_GetProjectIDsForBatchChange ticks rows in that grid.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        'Protect against Session variable being null
        If Session("ID") <> Session.SessionID Then
            ' Scroll restoration is turned off because the page will not render normally after the
            ' timeout message.
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Me.Page) 'First Time Function has to be called
        If Not Page.IsPostBack Then
            ' Apply Custom Labels
            fp_ApplyCustomLabels()

            ' Besides the combos, this call fills the session lookup tables and binds gridProject,
            ' which the steps below rely on.
            fp_FillDropDownLists()
            ' The handler ignores its arguments, so passing Nothing works. This puts the form into
            ' project-list mode as its initial state.
            optProjects_CheckedChanged(Nothing, Nothing)
            ' The decoded PIDs value is split on the Chr(254) character and the resulting array is
            ' kept in view state for later postbacks.
            ViewState("SelectedProjectIDs") = Server.UrlDecode(Request.QueryString("PIDs")).Split(Chr(254))

            ' This must follow the grid binding above, because it ticks checkboxes in rows that
            ' already exist in gridProject.
            fp_GetProjectIDsForBatchChange()
        End If
        'Security Checks
        fp_SecurityCheckProject()
         
    End Sub
    ''' <summary>
    ''' Runs on every request, including postbacks, so the save link always reflects the current
    ''' session permission rather than the value from the first load.
    ''' </summary>
    Sub fp_SecurityCheckProject()

        ' CBool turns an unset session value (Nothing) into False, so a missing permission
        ' disables saving.
        lnkSave.Enabled = CBool(Session("AllowUpdate_Proj"))
    End Sub
    ''' <summary>
    ''' Custom label slot 0 holds the display name of the project entity. If it holds "Job", the
    ''' title becomes "Job Batch Change" and the radio button reads "Select Job(s):". Slots 1 to 7
    ''' label the seven Other fields that fp_ApplyBatchChange writes to ProjectOther1 to
    ''' ProjectOther7.
    ''' </summary>
    Public Sub fp_ApplyCustomLabels()
        Dim DisplayName As String = Session("gs_Project_CusLabels_0") & " Batch Change"
        Page.Title = DisplayName
        optProjects.Text = "Select " & Session("gs_Project_CusLabels_0") & "(s):"
        lblOther1.Text = Session("gs_Project_CusLabels_1")
        lblOther2.Text = Session("gs_Project_CusLabels_2")
        lblOther3.Text = Session("gs_Project_CusLabels_3")
        lblOther4.Text = Session("gs_Project_CusLabels_4")
        lblOther5.Text = Session("gs_Project_CusLabels_5")
        lblOther6.Text = Session("gs_Project_CusLabels_6")
        lblOther7.Text = Session("gs_Project_CusLabels_7")
    End Sub
    ''' <summary>
    ''' Employee and client lists are stored as session DataTables instead of being bound to
    ''' controls. The fee schedule, budget and expense fee schedule queries are each bound to a
    ''' combo, inside their own Try, so a failure in one leaves the others filled. The method ends
    ''' by filling project groups, the grid, terms, currency, client-side attributes and classes.
    ''' The outer Catch swallows errors, so a failure early on can leave the later controls
    ''' unfilled.
    ''' </summary>
    Public Sub fp_FillDropDownLists()
        Dim daEmp As OleDbDataAdapter
        Dim dsGlobal As New DataSet
        Dim strSQLQuery As String
        Dim dtblTemp As DataTable = Nothing

        Try
            'Employee
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' The SQL branch joins the parts with + and coalesce, so a null part becomes an
                ' empty string. The other branch uses the & operator. Either way each item reads
                ' like "E01 |. Smith |. Ann |. B |. Mgr", with " |. " separating the parts.
                strSQLQuery = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                strSQLQuery = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If
            ' Inactive employees are excluded, while a null Status counts as active.
            strSQLQuery = strSQLQuery & " FROM Employee WHERE (  (Status IS NULL OR Status='Active')) "
            strSQLQuery = strSQLQuery & " ORDER BY EmployeeID;"
            daEmp = New OleDbDataAdapter(strSQLQuery, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            daEmp.Fill(dsGlobal, "Employee")
            ' The key 'ProjChangeEmployeeID' is the same string that fp_ControlAttributes passes
            ' to GetItemsGeneral for txtEmpID, so the two must stay in step.
            Session("ProjChangeEmployeeID") = dsGlobal.Tables("Employee")

            'Client
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' Unlike the employee query, this one also returns a bare ClientID column next to
                ' the combined display text.
                strSQLQuery = "SELECT Client.ClientID, Client.ClientID + ' |. ' + coalesce(ClientLName,'') + ' |. ' + coalesce(ClientFName,'') + ' |. ' +  coalesce(ClientCompany,'') + ' |. ' + coalesce(EmployeeID,'') as ID FROM Client "
            Else
                strSQLQuery = "SELECT Client.ClientID, Client.ClientID & "" |. ""  & ClientLName & "" |. """ & "   & ClientFName & "" |. ""  & ClientCompany & "" |. ""  & EmployeeID  as ID  FROM Client "
            End If
            ' When employee control applies (not skipped, security on, user not SUPERVISOR), only
            ' clients owning at least one project linked to the current user through
            ' EmployeeControl rows of ControlType 1 are listed. In every other case all active
            ' clients are returned.
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQLQuery = strSQLQuery & "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                strSQLQuery = strSQLQuery & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                ' Single quotes in the user ID are doubled so the value stays inside the SQL
                ' literal. For example, A'B becomes A''B.
                strSQLQuery = strSQLQuery & "EmployeeControl.EmployeeID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "') EC2 "
                strSQLQuery = strSQLQuery & "ON Project.ProjectID = EC2.ControlID) EC "
                strSQLQuery = strSQLQuery & "ON Client.ClientID = EC.ClientID "
            End If
            strSQLQuery = strSQLQuery & " WHERE (Status = 'Active'  OR Status Is Null) "
            strSQLQuery = strSQLQuery & " ORDER BY Client.ClientID;"
            ' The employee adapter is reused by swapping only its command text, so the client list
            ' is read over the same session connection.
            If daEmp Is Nothing Then
                daEmp = New OleDbDataAdapter(strSQLQuery, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            Else
                daEmp.SelectCommand.CommandText = strSQLQuery
            End If
            ' The client list is filled into the same DataSet under a second table name, next to
            ' "Employee".
            daEmp.Fill(dsGlobal, "Client")
            Session("ProjChangeClientID") = dsGlobal.Tables("Client")

            Try
                ' Fee Schedule
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    strSQLQuery = "SELECT FSID, FSID + ' |. ' + coalesce(FSName,'')  as myText "
                Else
                    strSQLQuery = "SELECT FSID, FSID & "" |. ""  & FSName   as myText "
                End If
                strSQLQuery = strSQLQuery & " FROM FeeSchedule WHERE (status IS NULL OR status = 'Active') ORDER BY FSID;"
                ' A blank row is inserted at index 0 of each lookup table, so the combo starts
                ' empty. fp_ApplyBatchChange skips a field whose combo text is blank, so leaving
                ' it empty means "do not change".
                dtblTemp = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLQuery, 0, 10, CInt(Session("MaximumRecords")), True)
                Dim drRow As DataRow
                drRow = dtblTemp.NewRow
                drRow.Item(0) = ""
                dtblTemp.Rows.InsertAt(drRow, 0)
                cmbFeeSchd.DataSource = dtblTemp
                cmbFeeSchd.DataBind()
            Catch ex As Exception

            Finally
                ' Only the reference is dropped. The combo has already copied its items during
                ' DataBind.
                dtblTemp = Nothing
            End Try
            Try
                ' Budget
                strSQLQuery = String.Empty
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    strSQLQuery = "SELECT BudgetID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  as myText "
                Else
                    strSQLQuery = "SELECT BudgetID, BudgetID & "" |. ""  & BudgetGroupDesc   as myText "
                End If
                ' IsEstimate = 0 keeps estimate budgets out of the list, so only regular active
                ' budgets can be assigned.
                strSQLQuery = strSQLQuery & " FROM Budget WHERE IsEstimate = 0 AND (status IS NULL OR status = 'Active') ORDER BY BudgetID;"
                dtblTemp = Nothing
                dtblTemp = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLQuery, 0, 10, CInt(Session("MaximumRecords")), True)
                Dim drRow As DataRow
                drRow = dtblTemp.NewRow
                drRow.Item(0) = ""
                dtblTemp.Rows.InsertAt(drRow, 0)
                cmbBudget.DataSource = dtblTemp
                cmbBudget.DataBind()
            Catch ex As Exception
            Finally
                dtblTemp = Nothing
            End Try
            Try
                ' Expense Fee Schedule
                strSQLQuery = String.Empty
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    strSQLQuery = "SELECT FSExpID, FSExpID + ' |. ' + coalesce(FSName,'')  as myText "
                Else
                    strSQLQuery = "SELECT FSExpID, FSExpID & "" |. ""  & FSName   as myText "
                End If
                ' Expense fee schedules come from their own table, keyed by FSExpID, and are
                ' written to the FSExpID column during a save.
                strSQLQuery = strSQLQuery & " FROM FeeScheduleExp WHERE (status IS NULL OR status = 'Active') ORDER BY FSExpID;"
                dtblTemp = Nothing
                dtblTemp = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLQuery, 0, 10, CInt(Session("MaximumRecords")), True)
                Dim drRow As DataRow
                drRow = dtblTemp.NewRow
                drRow.Item(0) = ""
                dtblTemp.Rows.InsertAt(drRow, 0)
                cmbExpFeeSchd.DataSource = dtblTemp
                cmbExpFeeSchd.DataBind()

            Catch ex As Exception
            End Try

            Try
                ' The contact combo depends on a client ID already being typed. With the box
                ' empty, it is left unfilled until cmbClientID_TextChanged runs.
                If txtClientID.Text.Trim <> "" Then
                    fp_FillClientsContactCombo()
                End If
            Catch ex As Exception

            End Try

            fp_FillProjGroups()
            ' Binds gridProject with the projects this user may see.
            ' fp_GetProjectIDsForBatchChange later ticks rows in it.
            GetProjects()
            gp_FillTermsCombo(cboTerms, False, True)
            fp_CurrencyCombo()
            fp_FillProjGroups()
            ' Wires the client-side handlers that read the session tables stored above, so it runs
            ' after they are filled.
            fp_ControlAttributes()
            gp_FillClassList(ddClassChng, False)

        Catch ex As Exception

        Finally
            'Release resource
            daEmp = Nothing
            dsGlobal = Nothing

        End Try

    End Sub
    ''' <summary>
    ''' Lists the contacts of the client typed in txtClientID, with a blank first entry so that no
    ''' contact change is the default. It is called on the first load and whenever the client box
    ''' text changes. Any error is swallowed, which leaves the combo with whatever it held before.
    ''' </summary>
    Private Sub fp_FillClientsContactCombo()
        Dim strSQL As String = String.Empty
        Dim dtblContact As DataTable = Nothing
        Dim drRow As DataRow
        Try
            ' The typed client ID is trimmed and its quotes are doubled before being placed inside
            ' the SQL literal.
            strSQL = "SELECT CliConID FROM ClientContact WHERE ClientID = '" & txtClientID.Text.Trim.Replace("'", "''") & "' ORDER BY CliConID;"
            dtblContact = Nothing
            dtblContact = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, CInt(Session("MaximumRecords")), True)
            drRow = dtblContact.NewRow
            drRow.Item(0) = ""
            dtblContact.Rows.InsertAt(drRow, 0)
            cmbCliConID.DataSource = dtblContact
            cmbCliConID.DataBind()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The currency combo shows country names as both value and text. fp_ApplyBatchChange maps the
    ''' chosen country back to its CurrencyID with a separate query at save time.
    ''' </summary>
    Private Sub fp_CurrencyCombo()
        Dim strSQL As String = String.Empty
        Dim dtblTemp As DataTable = Nothing
        Dim drRow As DataRow = Nothing

        Try
            'Currency Combo
            strSQL = "SELECT Country FROM CurrencyMultiplier;"
            cboCurrency.DataValueField = "Country"
            cboCurrency.DataTextField = "Country"
            dtblTemp = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), strSQL, 1, 10, CInt(Session("MaximumRecords")), True)
            drRow = dtblTemp.NewRow
            drRow.Item(0) = ""
            dtblTemp.Rows.InsertAt(drRow, 0)
            cboCurrency.DataSource = dtblTemp
            cboCurrency.DataBind()

            ' The table can be disposed here because DataBind has already copied its rows into the
            ' combo's item list.
            dtblTemp.Dispose()
            dtblTemp = Nothing
            drRow = Nothing

        Catch ex As Exception
            dtblTemp.Dispose()
            dtblTemp = Nothing
            drRow = Nothing
        Finally
            strSQL = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Chooses one of three project scopes, in this order. First, when employee control applies,
    ''' only projects linked to the user through EmployeeControl rows of ControlType 1 are shown.
    ''' Second, without read/update/delete-all rights, only projects whose EmployeeID is the user
    ''' are shown, unless the user is SUPERVISOR. Otherwise every project is shown. Each query adds
    ''' a constant SEL column of 0.
    ''' </summary>
    Private Sub GetProjects()
        Dim da As OleDbDataAdapter
        Dim sSQLQuery As String


        If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
            sSQLQuery = "SELECT ProjectID, ProjectName, ClientID, Project.EmployeeID,0 AS SEL FROM Project "
            sSQLQuery = sSQLQuery & " INNER JOIN EmployeeControl ON EmployeeControl.ControlID = Project.ProjectID "
            sSQLQuery = sSQLQuery & " WHERE EmployeeControl.ControlType=1 AND EmployeeControl.EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "' "
            sSQLQuery = sSQLQuery & " ORDER BY ProjectID ;"
        ElseIf Session("AllowReadUpdateDeleteAll_Proj") = False Then
            If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                ' Here the project manager column itself limits the list. For example, user U1
                ' sees only rows where Project.EmployeeID = 'U1'.
                sSQLQuery = "SELECT ProjectID, ProjectName, ClientID, EmployeeID,0 AS SEL FROM Project WHERE EmployeeID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "' ORDER BY ProjectID;"
            Else
                sSQLQuery = "SELECT ProjectID, ProjectName, ClientID, EmployeeID,0 AS SEL FROM Project ORDER BY ProjectID;"
            End If
        Else
            sSQLQuery = "SELECT ProjectID, ProjectName, ClientID, EmployeeID,0 AS SEL FROM Project ORDER BY ProjectID;"
        End If
        If da Is Nothing Then
            da = New OleDbDataAdapter(sSQLQuery, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        Else
            da.SelectCommand.CommandText = sSQLQuery
        End If
        ' Fill appends into an existing table of the same name, so the table is cleared first to
        ' keep a repeated call from doubling the rows.
        If Not f_dsProject.Tables("Project") Is Nothing Then
            f_dsProject.Tables("Project").Clear()
        End If
        da.Fill(f_dsProject, "Project")

        ' The data source is reset before the new table is assigned and bound.
        gridProject.DataSource = Nothing
        gridProject.DataSource = f_dsProject.Tables("Project")
        gridProject.DataBind()
    End Sub
    ''' <summary>
    ''' Ticks the grid rows for the IDs passed in PIDs. The value must be present and must begin
    ''' with one separator character, which Remove(0, 1) drops. For example,
    ''' "&lt;sep&gt;P1&lt;sep&gt;P2" becomes "P1&lt;sep&gt;P2", which splits into two IDs and shows
    ''' "2 Selected". Each ID is compared with every grid row, so the cost grows with IDs times
    ''' rows, and IDs that are not in the user's grid are simply not ticked.
    ''' </summary>
    Private Sub fp_GetProjectIDsForBatchChange()
        Dim arrProjIDs() As String
        Dim iProjCount As Integer
        Dim Count As Integer
        Dim strProjIDs As String
        strProjIDs = Uri.UnescapeDataString(Request.QueryString("PIDs"))
        strProjIDs = strProjIDs.Remove(0, 1)
        arrProjIDs = strProjIDs.Split(Chr(254))
        ' The count comes from the query string, not from how many rows were actually ticked, so
        ' it can differ when some IDs are outside the grid.
        CountHiddenField.Value = arrProjIDs.Length
        txtSelectProj.Text = Convert.ToString(arrProjIDs.Length) & " Selected"

        For iProjCount = 0 To arrProjIDs.Length - 1
            For Count = 0 To gridProject.Items.Count - 1
                ' Cell 1 holds the project ID text and control 1 of cell 0 is the row's checkbox.
                ' fp_ApplyBatchChange reads the same layout, so both must change together if the
                ' grid columns move.
                If arrProjIDs(iProjCount) = gridProject.Items(Count).Cells(1).Text Then
                    CType(gridProject.Items(Count).Cells(0).Controls(1), CheckBox).Checked = True
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Builds the project-group lookup as "PGID |. PGNAME |. flag" and stores it under the session
    ''' key that txtProjGroups' keyup handler requests. The SQL branch reduces IsInActive to the
    ''' text '-1' or '0', so the flag part always has one of those two forms. A failed query is
    ''' swallowed, leaving any earlier session value in place.
    ''' </summary>
    Private Sub fp_FillProjGroups()
        Dim dtTemp As DataTable
        Dim strSQL As String = String.Empty
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strSQL = "SELECT  PGID + ' |. ' +coalesce(PGNAME,'') + ' |. ' + (CASE WHEN ProjectGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, PGNAME AS NAME from ProjectGroup ;"
        Else
            strSQL = "SELECT  PGID & "" |. ""  & PGNAME& "" |. ""  & IsInActive AS ID, PGNAME AS NAME from ProjectGroup ;"
        End If
        Try

            dtTemp = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 100, CInt(Session("MaximumRecords")), False)
            Session("ProjChangeProjGroupData") = dtTemp

        Catch ex As Exception
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Adds client-side script attributes only, with no server state. The three autocomplete boxes
    ''' pass the session key names filled by fp_FillDropDownLists and fp_FillProjGroups, so renaming
    ''' a key requires the same change in both places. Turning browser autocomplete off keeps
    ''' browser suggestions from covering the lstMatch list.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        'lnkHelp
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_batch_change.htm',false);return false;")
        ' List Linkages
        imgListGroups.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=9&ReqObj=0&reqtextbxName=txtProjGroups&flts=True','divFullList','txtProjGroups');")
        imgListEmpID.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtEmpID&flts=False','divFullList','txtEmpID');")
        ' The session flag for skipping employee control is written into the query string as text,
        ' so the full client list can apply the same restriction as the server-side client query.
        imgListClientID.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=5&ReqObj=&reqtextbxName=txtClientID&flts=True&ShowActiveClientsOnly=yes&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "','divFullList','txtClientID');")


        txtProjGroups.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','ProjChangeProjGroupData','false');")
        txtProjGroups.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjGroups')")
        txtProjGroups.Attributes.Add("autocomplete", "off")

        txtEmpID.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','ProjChangeEmployeeID','false');")
        txtEmpID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpID');")
        txtEmpID.Attributes.Add("autocomplete", "off")

        txtClientID.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','ProjChangeClientID','false');")
        txtClientID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtClientID')")
        txtClientID.Attributes.Add("autocomplete", "off")

        txtContractAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' A negative amount is reset to 0 in the browser before fp_contractAmt runs. The server
        ' still rejects negatives and zero when the amount change is ticked.
        txtContractAmt.Attributes.Add("onblur", "javascript:if (parseFloat(document.getElementById('txtContractAmt').value) < 0) " & _
                                                "{document.getElementById('txtContractAmt').value=0;} fp_contractAmt();")

        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtMST.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMST.Attributes.Add("onblur", "javascript:RatesEdited('txtMST')")
        txtMET.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMET.Attributes.Add("onblur", "javascript:RatesEdited('txtMET')")

        txtOther1.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther2.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtPerComp.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtPerComp.Attributes.Add("onblur", "javascript:RatesEdited('txtPerComp')")

        txtRecrAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtRecrAmt.Attributes.Add("onblur", "javascript:RatesEdited('txtRecrAmt')")

        lnkClose.Attributes.Add("onclick", "javascript:window.close();")

        cmdBrowseInv.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtInvFile');")
        cmdBrowseJoint.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtJointFile');")
        cmdBrowseStat.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../FolderList.aspx?frm=Statements&txtBox=txtStatFile&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseMI.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtMIFile');")

        ' Each template box passes its matching checkbox (ddMIType, ddStatType, ddJointType,
        ' ddInvType). During a save, those checkboxes decide whether the related file column is
        ' written.
        txtMIFile.Attributes.Add("onfocus", "javascript:chkAutoChk(this,ddMIType)")
        txtMIFile.Attributes.Add("onblur", "javascript:chkAutoChk(this,ddMIType)")

        txtStatFile.Attributes.Add("onfocus", "javascript:chkAutoChk(this,ddStatType)")
        txtStatFile.Attributes.Add("onblur", "javascript:chkAutoChk(this,ddStatType)")

        txtJointFile.Attributes.Add("onfocus", "javascript:chkAutoChk(this,ddJointType)")
        txtJointFile.Attributes.Add("onblur", "javascript:chkAutoChk(this,ddJointType)")

        txtInvFile.Attributes.Add("onfocus", "javascript:chkAutoChk(this,ddInvType)")
        txtInvFile.Attributes.Add("onblur", "javascript:chkAutoChk(this,ddInvType)")
    End Sub
#End Region

#Region "CheckChange"
    ''' <summary>
    ''' Switches to project-group mode. Both radios are set explicitly so that exactly one is on,
    ''' and fp_ApplyBatchChange reads them to choose where the target project list comes from.
    ''' </summary>
    Protected Sub optPG_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optPG.CheckedChanged

        txtSelectProj.Enabled = False
        Image1.Enabled = False
        txtProjGroups.Enabled = True
        imgListGroups.Visible = True
        txtProjGroups.BackColor = Color.White
        optPG.Checked = True
        optProjects.Checked = False

    End Sub
    ''' <summary>
    ''' Mirror of optPG_CheckedChanged. It enables the selected-projects box and hides the group
    ''' list button.
    ''' </summary>
    Protected Sub optProjects_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optProjects.CheckedChanged
        txtProjGroups.Enabled = False
        Image1.Enabled = True
        txtSelectProj.Enabled = True
        imgListGroups.Visible = False
        txtSelectProj.BackColor = Color.White
        optProjects.Checked = True
        optPG.Checked = False

    End Sub

#End Region
#Region "Validation"
    ''' <summary>
    ''' Returns False only when the new status differs from the current one and either side is
    ''' "Archived". For example, Active to Archived gives False, Archived to Active gives False,
    ''' Active to On Hold gives True, and Archived to Archived gives True. A False result makes the
    ''' caller skip the status change for that row only.
    ''' </summary>
    Private Function Validate_cmbProjStatus(ByVal strStatus As String) As Boolean
        '66 Batch Run Verifications for all projects modified

        Validate_cmbProjStatus = True
        If cmbProjStatus.Text = strStatus Then
            Validate_cmbProjStatus = True
        Else

            If cmbProjStatus.Text = "Archived" Or strStatus = "Archived" Then
                Validate_cmbProjStatus = False

            End If

        End If
    End Function
    'Check Contract Amount
    Private Function Validate_txtContAmt() As Boolean

        ' A blank amount passes, because whether it is required is decided in fp_ApplyBatchChange
        ' from chkContAmt and the contract type.
        If txtContractAmt.Text.Trim = "" Then
            Validate_txtContAmt = True
            Exit Function
        End If
        Validate_txtContAmt = False
        Try
            Dim flng_ContrAmt As Decimal
            ' NumberStyles.Currency accepts currency symbols, thousands separators and
            ' parentheses, so "(5)" parses as -5 and is then rejected by the negative check.
            flng_ContrAmt = Decimal.Parse(txtContractAmt.Text.Trim, System.Globalization.NumberStyles.Currency)
            If flng_ContrAmt < 0 Then
                Alert.Show("You need to specify a contract amount greater than zero.", "", False, "", Page.Title)
                ' Leaving the Try here keeps the result False, so the focus step below still runs.
                Exit Try
            End If
            ' On success the box is rewritten in currency form with the session's decimal count.
            ' For example, with 2 decimals, 1250.5 becomes 1,250.50 with the culture's currency
            ' symbol. The zero check in fp_ApplyBatchChange compares against text formatted the
            ' same way.
            txtContractAmt.Text = FormatCurrency(CStr(txtContractAmt.Text.Trim), CInt(Session("No_Decimals")), , , )
            Validate_txtContAmt = True
        Catch ex As OverflowException

            Alert.Show("Value is too large.", "", False, "", Page.Title)
        Catch Ex As Exception

            Alert.Show("Value is not Valid.", "", False, "", Page.Title)
        End Try
        If Not Validate_txtContAmt Then
            txtContractAmt.Focus()
        End If
    End Function
#End Region

#Region "Batch Apply"
    ''' <summary>
    ''' Runs the save. Each validation failure registers a client alert and returns before any
    ''' database work. The target rows are loaded with SELECT Project.*, and for each row a field is
    ''' changed only when its checkbox is ticked and its input is not blank. Several flag columns
    ''' are written on every row whatever their checkbox state. All Project rows are then sent in
    ''' one adapter Update at the end, while TimeEntry name changes are executed immediately inside
    ''' the loop.
    ''' </summary>
    Private Sub fp_ApplyBatchChange()
        Dim strEmp As String
        Dim blnChgStatus As Boolean

        Dim daModify As OleDbDataAdapter = Nothing
        If optProjects.Checked = True Then
            If txtSelectProj.Text = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(frmProjectChange), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please select Project to be changed.' ); </script>")
                Exit Sub
            End If
        End If
        If optPG.Checked = True Then
            If txtProjGroups.Text.Trim = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(frmProjectChange), "Alert Message", "<script language=Javascript>  BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please select Project Group to be changed.' ); </script>")
                Exit Sub
            End If
        End If
        ' Applies only when the amount change is ticked. A literal "0" or a blank box is refused
        ' before parsing.
        If chkContAmt.Checked = True And (txtContractAmt.Text = "0" Or txtContractAmt.Text.Trim = "") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmProjectChange), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','Contract Amount cannot be set to zero.' ); </script>")
            txtContractAmt.Focus()
            Exit Sub
        End If

        ' Besides validating, this call rewrites txtContractAmt in currency form, which the zero
        ' test in the next check depends on.
        If Validate_txtContAmt() = False Then
            Exit Sub
        End If
        ' Contract types other than the seven listed here need a nonzero amount when the type
        ' change is ticked. The third comparison catches a zero that Validate_txtContAmt has
        ' already reformatted to currency text, which the plain "0" test would miss.
        If chkConType.Checked = True And (cmbContType.Text.Trim <> "Recurring" And cmbContType.Text.Trim <> "Hourly" And cmbContType.Text.Trim <> "Marketing" And cmbContType.Text.Trim <> "Overhead" And cmbContType.Text.Trim <> "Recurring + Expense" And cmbContType.Text.Trim <> "Recurring + Hourly" And cmbContType.Text.Trim <> "Cost + Percentage") And (txtContractAmt.Text.Trim = "" Or txtContractAmt.Text.Trim = "0" Or txtContractAmt.Text.Trim = FormatCurrency("0", CInt(Session("No_Decimals")), , , )) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmProjectChange), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','You need to specify a contract amount greater than zero.' ); </script>")
            Exit Sub
        End If

        ' Every contract type starting with "Recurring", including "Recurring + Expense" and
        ' "Recurring + Hourly", needs both the frequency and recurring-amount changes ticked and
        ' filled. The amount box gets focus last, so it wins when both are empty.
        If (chkConType.Checked = True And cmbContType.Text.Trim.StartsWith("Recurring") AndAlso (chkRecrrFreq.Checked = False Or cmbRecrFreq.Text = "" Or txtRecrAmt.Text = "" Or chkRecrrAmt.Checked = False)) Then

            Page.ClientScript.RegisterClientScriptBlock(GetType(frmProjectChange), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','For Recurring Projects you need to specify frequency and recurring amount.' ); </script>")
            If cmbRecrFreq.Text = String.Empty Then
                cmbRecrFreq.Focus()
            End If
            If txtRecrAmt.Text = String.Empty Then
                txtRecrAmt.Focus()
            End If
            Exit Sub
        End If

        Image1.Focus()
        Dim cbADQ As OleDbCommandBuilder

        Dim strSQL As String = ""

        Dim strCondition As New System.Text.StringBuilder()
        Dim j As Integer
        Dim Table As New DataTable
        Dim blnFilterOff As Boolean
        ' CBool turns an unset session value into False, which leaves the employee-control filter
        ' on.
        blnFilterOff = CBool(Session("giProject_SkipEmployeeControl"))
        Try
            ' In project mode, each ticked grid row adds a quoted ID followed by a comma, and
            ' Substring drops the final comma. For example, ticked P1 and P2 give "...ProjectID
            ' IN('P1','P2')". In group mode the ticks are ignored.
            strCondition.Append("SELECT Project.* FROM Project WHERE ProjectID IN(")
            If optProjects.Checked Then
                For j = 0 To gridProject.Items.Count - 1
                    If CType(gridProject.Items(j).Cells(0).Controls(1), CheckBox).Checked Then
                        strCondition.Append("'" & gridProject.Items(j).Cells(1).Text.Replace("'", "''") & "',")
                    End If
                Next
                strSQL = strCondition.ToString.Substring(0, strCondition.ToString.Length - 1) & ")"
            Else
                ' The group-mode subquery sits inside the opened IN( and is closed by the last of
                ' the three parentheses at the end. The whole txtProjGroups text is used as one
                ' PGID, and the same EmployeeControl restriction as GetProjects limits which group
                ' members are updated.
                strCondition.Append("SELECT ProjectGroupDetail.ProjectID")
                strCondition.Append(" FROM ProjectGroupDetail")
                'generate query for project with select list
                If blnFilterOff = False And Session("gb_SecurityOn") = True And (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                    strCondition.Append(" INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "') EC ")
                    strCondition.Append("ON ProjectGroupDetail.ProjectID = EC.ControlID ")
                End If
                strCondition.Append(" WHERE (ProjectGroupDetail.PGID IN('" & txtProjGroups.Text.Replace("'", "''") & "')))")
                strSQL = strCondition.ToString
            End If
            daModify = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            ' The builder derives the UPDATE statement from the SELECT's table metadata.
            ' OverwriteChanges makes it match rows on their key only, so rows changed by someone
            ' else since the Fill are still overwritten. The bracket quote characters let column
            ' names with special characters be used safely in the generated SQL.
            cbADQ = New OleDbCommandBuilder(daModify)
            cbADQ.ConflictOption = ConflictOption.OverwriteChanges
            daModify.SelectCommand.CommandText = strSQL
            cbADQ.QuotePrefix = "["
            cbADQ.QuoteSuffix = "]"

            ' Fills an untyped table, so every assignment below must use the exact Project column
            ' names.
            daModify.Fill(Table)

            Dim cmb As New OleDbCommand()
            cmb.Connection = Session("cnGlobal")

            ' Each selected project gets the same set of changes. Only the status change can be
            ' refused per row, and that leaves the row's other changes in place.
            For j = 0 To Table.Rows.Count - 1

                'Changes on Project
                If chkProjStatus.Checked = True And cmbProjStatus.Text <> "" Then
                    ' A null current status is compared as an empty string, so changing a project
                    ' with no status to Archived is refused.
                    If Validate_cmbProjStatus(CStr(IIf(IsDBNull(Table.Rows(j)("ProjectStatus")), "", Table.Rows(j)("ProjectStatus")))) = False Then
                        ' blnChgStatus limits the warning to one alert per save, however many rows
                        ' are refused.
                        If blnChgStatus = False Then
                            strEmp = "In One or More Projects you have changed the status either\n"
                            strEmp = strEmp & "from \'Archived\' to Other Status or Vice Versa.\n"
                            strEmp = strEmp & "This is automatically done by Archive utility.\n"
                            strEmp = strEmp & "This change was not applied"

                            ' The \n and \' sequences are escapes inside the JavaScript string
                            ' literal, not VB escapes.
                            Page.ClientScript.RegisterClientScriptBlock(GetType(frmProjectChange), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','" & strEmp & "' ); </script>")
                            blnChgStatus = True
                        End If
                    Else

                        Table.Rows(j)("ProjectStatus") = cmbProjStatus.Text.Trim
                    End If
                End If
                If chkContAmt.Checked = True And txtContractAmt.Text <> "" Then
                    'Update Contract Labor Amt for compatibility 

                    Table.Rows(j)("ProjectConAmt") = Decimal.Parse(txtContractAmt.Text.Trim, System.Globalization.NumberStyles.Currency)
                    ' The same parsed amount is written to both ProjectConAmt and
                    ' ContractLaborAmount, so the two stay equal after a batch change.
                    Table.Rows(j)("ContractLaborAmount") = Decimal.Parse(txtContractAmt.Text.Trim, System.Globalization.NumberStyles.Currency)
                End If
                If chkConType.Checked = True And cmbContType.Text <> "" Then
                    Table.Rows(j)("ProjectConType") = cmbContType.Text.Trim
                End If
                If chkFeeSchd.Checked = True And cmbFeeSchd.Text <> "" Then

                    Table.Rows(j)("FSID") = cmbFeeSchd.Text.Trim
                End If
                If chkExpFeeSchd.Checked = True And cmbExpFeeSchd.Text <> "" Then

                    Table.Rows(j)("FSExpID") = cmbExpFeeSchd.Text.Trim
                End If
                If chkBudID.Checked = True And cmbBudget.Text <> "" Then

                    Table.Rows(j)("BudgetID") = cmbBudget.Text.Trim
                End If

                If chkName.Checked = True And txtName.Text <> "" Then
                    'Update TimeEntry Name if Project Name is changed
                    Table.Rows(j)("ProjectName") = txtName.Text.Trim
                    ' This UPDATE runs right away through gf_ExecuteQuery, outside the adapter's
                    ' final Update. It therefore stays in effect even if a later row or the Update
                    ' itself fails.
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE TimeEntry SET ProjectName = '" & txtName.Text.Trim.Replace("'", "''") & "' WHERE ProjectID = '" & Table.Rows(j)("ProjectID").ToString.Replace("'", "''") & "';")

                End If

                'Due Date
                If txtDueDate.Text.Length < 1 Then
                    'if DueDate is empty set value as DBNULL.Value for update.
                    Table.Rows(j)("DueDate") = DBNull.Value
                Else
                    ' When the due-date box is blank, the branch above sets DueDate to null for
                    ' every selected row whether or not ChkDue is ticked. A date is written only
                    ' when the box has text and ChkDue is ticked.
                    If ChkDue.Checked = True Then
                        ' declaring variables for converting date 
                        Dim dtCmdDueDate As DateTime

                        ' The text is read with CDate under the current culture, split into day,
                        ' month and year, rebuilt as a string by gf_ConvertDateToString, and
                        ' converted back with CDate.
                        dtCmdDueDate = CDate(mdlGProc.gf_ConvertDateToString(CStr(CDate(txtDueDate.Text).Day), CStr(CDate(txtDueDate.Text).Month), CStr(CDate(txtDueDate.Text).Year)))

                        Table.Rows(j)("DueDate") = dtCmdDueDate

                    End If
                End If
                ' There are three memo modes. With existing memo "A" and new text "B", Append
                ' Bottom gives "A B", Overwrite gives "B", and any other option gives "B A". A
                ' null memo becomes "" through ToString, so appending to it leaves a leading
                ' space.
                If chkMemo.Checked = True And txtMemo.Text <> "" Then
                    Dim strTmp As String = Table.Rows(j)("ProjectMemo").ToString

                    If MemoTextOptions.SelectedItem.Text = "Append Bottom" Then
                        strTmp = strTmp & " " & txtMemo.Text.Trim
                        Table.Rows(j)("ProjectMemo") = strTmp
                    ElseIf MemoTextOptions.SelectedItem.Text = "Overwrite" Then
                        Table.Rows(j)("ProjectMemo") = txtMemo.Text.Trim
                    Else
                        strTmp = txtMemo.Text.Trim & " " & strTmp
                        Table.Rows(j)("ProjectMemo") = strTmp
                    End If
                End If
                If chkContact.Checked = True And cmbCliConID.Text.Trim <> "" Then
                    Table.Rows(j)("CliConID") = cmbCliConID.Text.Trim
                End If
                If chkSkipTEEval.Checked = True Then
                    ' CInt(True) is -1 in VB, so a ticked flag is stored as -1. The reset block
                    ' further down stores 0 for unticked flags.
                    Table.Rows(j)("SkipTEEval") = CInt(chkSkipTEEval.Checked)
                End If
                If chkSkipELEval.Checked = True Then
                    Table.Rows(j)("SkipELEval") = CInt(chkSkipELEval.Checked)
                End If
                If chkStopatLimit.Checked = True Then
                    Table.Rows(j)("StopatLimit") = CInt(chkStopatLimit.Checked)
                End If
                If chkACRateSwitch.Checked = True Then
                    Table.Rows(j)("ACRateSwitch") = CInt(chkACRateSwitch.Checked)
                End If
                If chkUseEmpfromBudg.Checked = True Then
                    Table.Rows(j)("Use_EmpfromBudgetOnly") = CInt(chkUseEmpfromBudg.Checked)
                End If
                If chkUse_ACfromBudgetOnly.Checked = True Then
                    Table.Rows(j)("Use_ACfromBudgetOnly") = CInt(chkUse_ACfromBudgetOnly.Checked)
                End If

                If chkUse_ECfromBudgetOnly.Checked = True Then
                    Table.Rows(j)("Use_ECfromBudgetOnly") = CInt(chkUse_ECfromBudgetOnly.Checked)
                End If

                If chkJointInv.Checked = True Then
                    Table.Rows(j)("Joint_Invoice") = CInt(chkJointInv.Checked)
                End If
                If chkInvoiceEmail.Checked = True Then
                    Table.Rows(j)("Email_Invoice") = CInt(chkInvoiceEmail.Checked)
                End If
                If chkUnPostEL.Checked = True Then
                    ' chkUnPostEL drives two columns, PreventTEEL here and PreventEL further down,
                    ' so both always hold the same value.
                    Table.Rows(j)("PreventTEEL") = CInt(chkUnPostEL.Checked)
                End If
                If chkautoappTE.Checked = True Then
                    Table.Rows(j)("AutoApproveTE") = CInt(chkautoappTE.Checked)
                End If
                If chkautoappEL.Checked = True Then
                    Table.Rows(j)("AutoApproveEL") = CInt(chkautoappEL.Checked)
                End If
                If chkTEMemoRequired.Checked = True Then
                    Table.Rows(j)("TEMemoRequired") = CInt(chkTEMemoRequired.Checked)
                End If
                If chkELMemoRequired.Checked = True Then
                    Table.Rows(j)("ELMemoRequired") = CInt(chkELMemoRequired.Checked)
                End If
                If chkUnPostEL.Checked = True Then
                    Table.Rows(j)("PreventEL") = CInt(chkUnPostEL.Checked)
                End If
                If ChkShowAccountSummaryOnInvoices.Checked = True Then
                    Table.Rows(j)("ShowACTSummary") = CInt(ChkShowAccountSummaryOnInvoices.Checked)
                End If
                If chkShowGSTOnInvoices.Checked = True Then
                    Table.Rows(j)("ShowGST") = CInt(chkShowGSTOnInvoices.Checked)
                End If
                If chkTElnkInv.Checked = True Then
                    ' Unlike the flags above, these two link columns are set in both branches, to
                    ' -1 or 0.
                    Table.Rows(j)("LinkTEToInvoices") = CInt(chkTElnkInv.Checked)
                Else
                    Table.Rows(j)("LinkTEToInvoices") = 0
                End If
                If chkELlnkInv.Checked = True Then
                    Table.Rows(j)("LinkELToInvoices") = CInt(chkELlnkInv.Checked)
                Else
                    Table.Rows(j)("LinkELToInvoices") = 0
                End If

                'Resetting for batch update
                If chkSkipTEEval.Checked = False Then
                    ' Together with the block above, each of these flags is written on every row:
                    ' -1 when ticked and 0 when not. Leaving a box unticked therefore clears that
                    ' flag on all selected projects instead of leaving it as it was.
                    Table.Rows(j)("SkipTEEval") = 0
                End If

                If chkSkipELEval.Checked = False Then
                    Table.Rows(j)("SkipELEval") = 0
                End If

                If chkStopatLimit.Checked = False Then
                    Table.Rows(j)("StopatLimit") = 0
                End If

                If chkACRateSwitch.Checked = False Then
                    Table.Rows(j)("ACRateSwitch") = 0
                End If

                If chkUseEmpfromBudg.Checked = False Then
                    Table.Rows(j)("Use_EmpfromBudgetOnly") = 0
                End If

                If chkUse_ACfromBudgetOnly.Checked = False Then
                    Table.Rows(j)("Use_ACfromBudgetOnly") = 0
                End If

                If chkUse_ECfromBudgetOnly.Checked = False Then
                    Table.Rows(j)("Use_ECfromBudgetOnly") = 0
                End If

                If chkJointInv.Checked = False Then
                    Table.Rows(j)("Joint_Invoice") = 0

                End If
                If chkInvoiceEmail.Checked = False Then
                    Table.Rows(j)("Email_Invoice") = 0

                End If
                If chkUnPostEL.Checked = False Then
                    Table.Rows(j)("PreventTEEL") = 0
                End If
                If chkautoappTE.Checked = False Then
                    Table.Rows(j)("AutoApproveTE") = 0
                End If
                If chkautoappEL.Checked = False Then
                    Table.Rows(j)("AutoApproveEL") = 0
                End If
                If chkTEMemoRequired.Checked = False Then
                    Table.Rows(j)("TEMemoRequired") = 0
                End If
                If chkELMemoRequired.Checked = False Then
                    Table.Rows(j)("ELMemoRequired") = 0
                End If
                If chkUnPostEL.Checked = False Then
                    Table.Rows(j)("PreventEL") = 0
                End If
                If ChkShowAccountSummaryOnInvoices.Checked = False Then
                    Table.Rows(j)("ShowACTSummary") = 0
                End If
                If chkShowGSTOnInvoices.Checked = False Then
                    Table.Rows(j)("ShowGST") = 0
                End If

                ' These columns are copied straight from their checkboxes on every row, with no
                ' separate "change" option, so each save sets them to the form's current state.
                Table.Rows(j)("ProjectControlOff") = CInt(ChkPCOff.Checked)
                Table.Rows(j)("UseProjectMemoOnInv") = CInt(chkProjectMemo.Checked)
                Table.Rows(j)("AlwaysInBR") = CInt(chkAlwaysShowBR.Checked)

                Table.Rows(j)("StopatCtrlHrs") = CInt(chkCtrlHrs.Checked)
                Table.Rows(j)("StopatCtrlExp") = CInt(chkCtrlUnits.Checked)
                Table.Rows(j)("NoTax") = CInt(chkTaxExempted.Checked)
                Table.Rows(j)("MSTNoItemTax") = CInt(chkMSTExcServiceTax.Checked)
                Table.Rows(j)("METNoItemTax") = CInt(chkMETExcExpenseTax.Checked)
                'Add Expense Part of Contract
                Table.Rows(j)("ExpPartofContract") = CInt(chkExpensePartOfContract.Checked)
                ' LastUpdated is stored in UTC, converted from the server's local clock. Setting
                ' it on every row also marks every selected row as modified.
                Table.Rows(j)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                If chkMST.Checked = True And txtMST.Text <> "" Then
                    Table.Rows(j)("MainServiceTax") = txtMST.Text.Trim
                End If
                If chkMET.Checked = True And txtMET.Text <> "" Then
                    Table.Rows(j)("MainExpenseTax") = txtMET.Text.Trim
                End If
                If chkRecrrAmt.Checked = True And txtRecrAmt.Text <> "" Then
                    ' CDbl throws on non-numeric text. The outer Catch then skips the adapter
                    ' Update, so no Project row from this save is stored.
                    Table.Rows(j)("ProjectBillSchedRecurrAmt") = CDbl(txtRecrAmt.Text)
                End If

                If chkRecrrFreq.Checked = True And cmbRecrFreq.Text <> "" Then
                    Table.Rows(j)("ProjectBillSchedFreq") = cmbRecrFreq.Text.Trim
                End If
                If chkExstPerComp.Checked = True And txtPerComp.Text <> "" Then
                    Table.Rows(j)("PercentComplete") = txtPerComp.Text.Trim
                End If
                ' The client is checked for existence once per row. An unknown client ID is
                ' silently skipped and the row keeps its client, and the project manager change
                ' below behaves the same way.
                If chkClientId.Checked = True And txtClientID.Text.Trim <> "" Then
                    'ClientID changes
                    If gf_IsClientExists(txtClientID.Text.Trim) Then
                        Table.Rows(j)("ClientID") = txtClientID.Text.Trim
                    End If

                End If
                If chkProjMang.Checked = True And txtEmpID.Text <> "" Then
                    If gf_IsEmployeeExists(txtEmpID.Text.Trim) Then
                        Table.Rows(j)("EmployeeID") = txtEmpID.Text.Trim
                    End If
                End If
                If chkOther1.Checked = True And txtOther1.Text <> "" Then

                    Table.Rows(j)("ProjectOther1") = txtOther1.Text.Trim
                End If
                If chkOther2.Checked = True And txtOther2.Text <> "" Then

                    Table.Rows(j)("ProjectOther2") = txtOther2.Text.Trim
                End If
                If chkOther3.Checked = True And txtOther3.Text <> "" Then

                    Table.Rows(j)("ProjectOther3") = txtOther3.Text.Trim
                End If
                If chkOther4.Checked = True And txtOther4.Text <> "" Then

                    Table.Rows(j)("ProjectOther4") = txtOther4.Text.Trim
                End If
                If chkOther5.Checked = True And txtOther5.Text <> "" Then

                    Table.Rows(j)("ProjectOther5") = txtOther5.Text.Trim
                End If
                If chkOther6.Checked = True And txtOther6.Text <> "" Then

                    Table.Rows(j)("ProjectOther6") = txtOther6.Text.Trim
                End If
                If chkOther7.Checked = True And txtOther7.Text <> "" Then

                    Table.Rows(j)("ProjectOther7") = txtOther7.Text.Trim
                End If

                If chkTerm.Checked = True And cboTerms.Text <> "" Then
                    ' The terms name is resolved to its TermID with a scalar query per row. The
                    ' result is the same for every row of the batch.
                    strSQL = "SELECT TermID FROM TermsTable WHERE Name = '" & cboTerms.SelectedValue.Replace("'", "''") & "'"
                    Table.Rows(j)("TermID") = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                End If
                ' ClassID is always written. An unticked box or an empty selection sets it to null
                ' on every selected project.
                If chkClassChng.Checked = True And ddClassChng.SelectedValue <> "" Then
                    Table.Rows(j)("ClassID") = ddClassChng.SelectedValue
                Else
                    Table.Rows(j)("ClassID") = DBNull.Value
                End If

                If chkCurrency.Checked = True And cboCurrency.Text <> "" Then

                    strSQL = "SELECT CurrencyID FROM CurrencyMultiplier WHERE Country = '" & cboCurrency.Text.Replace("'", "''") & "'"
                    Dim strCurrencyID As String
                    Dim gdGUID As Guid

                    strCurrencyID = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))

                    ' The CurrencyID is written only when the scalar result parses in the "D"
                    ' format (hyphenated, no braces). It is then stored wrapped in braces for both
                    ' providers. When parsing fails, the column is left as it was.
                    If Guid.TryParseExact(strCurrencyID, "D", gdGUID) Then
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            Table.Rows(j)("CurrencyID") = "{" & gdGUID.ToString & "}"
                        Else
                            Table.Rows(j)("CurrencyID") = "{" & gdGUID.ToString & "}"
                        End If
                    End If

                End If
                ' When ddInvType is ticked and the box has text, the name is cleaned, validated
                ' and stored. When the box is empty, it is filled with a default chosen by
                ' gf_GetDefaultInvoices from the selected contract type.
                If ddInvType.Checked Then
                    If txtInvFile.Text.Trim <> "" Then
                        'status
                        Table.Rows(j)("ProjectInvoiceFile") = gf_ValidateConstraints(gf_CleanString(txtInvFile.Text), "String")
                    Else
                        txtInvFile.Text = gf_GetDefaultInvoices(cmbContType.SelectedValue.ToString, False)
                    End If
                End If

                If ddMIType.Checked Then
                    If txtMIFile.Text.Trim <> "" Then
                        'status
                        Table.Rows(j)("ProjectMIFile") = gf_ValidateConstraints(gf_CleanString(txtMIFile.Text), "String")
                    Else
                        ' The default comes from the REPORTS_MANUALINV setting, with the literal
                        ' path as the fallback.
                        txtMIFile.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MANUALINV", "Manual Invoices\Manual Invoice.rpc", False, "")
                    End If
                End If

                If ddJointType.Checked Then
                    If txtJointFile.Text.Trim <> "" Then
                        'status
                        Table.Rows(j)("ProjectJointInvFile") = gf_ValidateConstraints(gf_CleanString(txtJointFile.Text), "String")
                    Else
                        txtJointFile.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_JOINTINV", "Joint Invoices\Joint Invoice.rpc", False, "")
                    End If
                End If

                If ddStatType.Checked Then
                    If txtStatFile.Text.Trim <> "" Then
                        'status
                        Table.Rows(j)("ProjectStatementFile") = gf_ValidateConstraints(gf_CleanString(txtStatFile.Text), "String")
                    Else
                        ' Statements use a fixed default path instead of a stored setting.
                        txtStatFile.Text = "Billing\Statement(by project).rpt"
                    End If
                End If

                'Modify WriteToEventLogfile
                WriteToEventLogFile(Session("gs_UserID").ToString, "Project", "Modify", CStr(Table.Rows(j)("ProjectID")))
            Next

            ' The update command is taken from the builder only after all edits are made. Update
            ' then sends one UPDATE per modified row, and since LastUpdated was set on every row,
            ' every selected row is sent.
            daModify.UpdateCommand = cbADQ.GetUpdateCommand
            daModify.Update(Table)
            ' The success message is registered only after Update returns without throwing.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodesBatchChange), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Changes applied successfully','MID'); </script>")

        Catch ex As Exception
            ' Any failure from the SELECT onward ends up here. It is logged through
            ' gp_ExceptionHandler and a general alert is shown.
            gp_ExceptionHandler(ex, False, "")
            Alert.Show("An Unknown Error Occurred while applying the changes.Please contact technical support for assistance", "", False, "", Page.Title)
            Exit Sub
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' The save link is enabled only when the session allows project updates (see
    ''' fp_SecurityCheckProject).
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_ApplyBatchChange()
    End Sub

    ''' <summary>
    ''' Refreshes the contact choices for the newly entered client. A blank client box leaves the
    ''' previous contact list in place.
    ''' </summary>
    Protected Sub cmbClientID_TextChanged(sender As Object, e As EventArgs) Handles txtClientID.TextChanged
        If txtClientID.Text.Trim <> "" Then
            fp_FillClientsContactCombo()
        End If
    End Sub
End Class
