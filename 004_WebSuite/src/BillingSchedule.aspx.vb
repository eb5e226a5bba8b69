Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Partial Public Class Billing_BillingSchedule
    Inherits BasePage


    ''' <summary>
    ''' Page-level table that ff_GetDropDownDataTable fills and returns. ff_Bindgrid,
    ''' fp_AfterRecordDelete and gridBS_SortCommand each declare a local dt that hides this field.
    ''' If the project query throws, the function returns whatever this field already held, which is
    ''' Nothing on a fresh page instance.
    ''' </summary>
    Dim dt As DataTable = Nothing

    ''' <summary>
    ''' Runs on every request. It checks the session and the page permission, then builds the page
    ''' on the first request or handles the amount-recalculation postback. It finally refreshes the
    ''' client date pattern and the default reminder date.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") must equal the current SessionID. If it doesn't, the expiry message is
        ' written and Response.End stops all further processing of the request.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Page-level permission flag. If it is False, only the permission message is sent.
        If Session("MainSecurity_BillingSchedule") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' The onfocus script added in fp_AddControlAttributes posts back only when this hidden
        ' value is 1. Resetting it to 0 on every load stops repeated focus postbacks.
        HiddenField1.Value = 0
        gp_AddGlobalClientVar(Page)


        If Not Page.IsPostBack Then


            ' When a project ID arrives in the query string, it is put into the project box and
            ' its contract and retainer figures are loaded before the grid is bound.
            If Not Request.QueryString("ProjectID") Is Nothing AndAlso Request.QueryString("ProjectID") IsNot String.Empty Then
                txtProj.Text = Request.QueryString("ProjectID")
                fp_FillTextBoxes()
            End If

            ' The autocomplete setting is read from the user's settings once per session, with "0"
            ' as the default, and is then cached in the session.
            If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(Session("cnGlobal"), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper))
            ' The page always opens in grid mode, with the edit panel hidden and the Save and
            ' Update links disabled.
            fp_HideShowControls("HIDE_EDIT_PANEL")
            Try
                ' This call must run before fp_ImplementSecurities and
                ' fp_FloodProjectDropDownCombos, because both read the session permission flags it
                ' sets.
                fp_GetBillingSchdUserSecurity(Session("gs_UserID"))
                fp_ImplementCustomLabels()

                fp_ImplementSecurities()
                ' The grid's page size follows the rows drop-down selection.
                gridBS.PageSize = ddRows.SelectedValue
                ' The project list is stored in the session under the key that the client-side
                ' GetItems call on txtProj names.
                fp_FloodProjectDropDownCombos() ''Bind Project DropDowns
                ff_Bindgrid()
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally

            End Try
            ' This runs outside the Try block, so the edit fields are cleared even when loading
            ' the security settings or the grid failed.
            fp_NewEL()
        Else
            ' Client script raises this postback with source "calTotalAmt" and an argument naming
            ' the edited field, for example "BSDAMOUNT". The values are recalculated only when a
            ' project is entered.
            If Request.Form(postEventSourceID).Equals("calTotalAmt") And txtProj.Text <> "" Then
                ff_CalculateValues(Request.Form(postEventArgumentID))
            End If

        End If

        ' The culture's short date pattern is lower-cased and its four-digit year is cut to two
        ' digits, so "M/d/yyyy" becomes "m/d/yy" for the client script.
        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

        ' An empty reminder date defaults to today, in the current culture's date format.
        If txtRemainderDate.Text = String.Empty Then
            txtRemainderDate.Text = Today()
        End If
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal. For example,
    ''' O'Hara becomes O''Hara. Every project and user value placed in quotes in this page passes
    ''' through here.
    ''' </summary>
    Private Function ff_SqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function


    ''' <summary>
    ''' Takes the projectID from the first row BillingScheduleDetail returns. Because the query has
    ''' no ORDER BY, which row that is is not fixed. The method then loads that project's figures,
    ''' grid and totals the same way a project change does.
    ''' </summary>
    Private Sub fp_fillProjectTextbox()
        Try
            Dim strSQLString As String = "SELECT TOP 1 projectID FROM BillingScheduleDetail"
            txtProj.Text = gf_ExecuteQueryScalar(strSQLString, Session("cnGlobal")).ToString()
            fp_FillTextBoxes()
            ff_Bindgrid()
            ff_SummaryTotals()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub


    ''' <summary>
    ''' Loads every schedule line of the entered project, ordered by bill number. The LEFT JOIN
    ''' keeps lines that have no transaction yet, whose invoice columns come back empty. After
    ''' binding, the totals are recomputed from the grid rows.
    ''' </summary>
    Private Sub ff_Bindgrid()
        Try
            Dim dt As New DataTable
            Dim strSQLString As String = "SELECT BSDAmount, BSDBillNum, BSDBillSchedAmtPerc, BSDCounter, BSDDate, BSDInclExp, BSDInclExtra, BSDNotes, "
            strSQLString += " BSDPercent, BSDRetainerAppliedAmt, BSDRetainerAppliedPerc, BSDStatus, BSShowNotesonInv, calc_BSDNetBill, "
            strSQLString += " BillingScheduleDetail.LastUpdated AS LastUpdated, BillingScheduleDetail.ProjectID AS ProjectID, "
            strSQLString += " BillingScheduleDetail.TransactionID AS TransactionID, BillingScheduleDetail.TransNumOld AS TransNumOld, "
            strSQLString += " TransactionTable.TransactionInvBillAmt AS TransactionInvBillAmt, TransactionTable.TransactionInvNum AS TransactionInvNum "
            strSQLString += " FROM BillingScheduleDetail LEFT JOIN TransactionTable ON BillingScheduleDetail.TransactionID = TransactionTable.TransactionID "
            strSQLString += " WHERE BillingScheduleDetail.ProjectID='" & ff_SqlText(txtProj.Text.Trim()) & "'" & " ORDER BY BSDBillNum;"
            ' The grid's cell positions that the rest of the page reads depend on this column set
            ' and on the grid's column layout. Cell 14 is the BSDCounter key, cell 16 is the
            ' status, and cells 3, 4, 5, 8 and 9 are the amount, retainer, net, percent and
            ' retainer percent.
            dt = gf_GetDataTable2(Session("cnGlobal"), strSQLString, True)
            gridBS.DataSource = dt
            gridBS.DataBind()
            ff_SummaryTotals()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
        ' This runs outside the Try block, so the rows are coloured even after a failed bind,
        ' using whatever items the grid still holds.
        fp_SetGridRowColor()
    End Sub

    ''' <summary>
    ''' Turns the session flags set by fp_GetBillingSchdUserSecurity into control state. It only
    ''' ever disables or hides controls. For that reason, callers that first enable buttons
    ''' (fp_NewEL and gridBS_SelectedIndexChanged) call it afterwards so the user's restrictions
    ''' win.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If Session("giAllowToUseBS") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Session("giBSAllowUpdate") = False Then
            lnkUpdate.Enabled = False
        End If
        If Session("giBSAllowDelete") = False Then
            ' Column 23 holds the delete button, so hiding it removes deleting for users without
            ' delete permission.
            gridBS.Columns(23).Visible = False
        End If
        If Session("giBSAllowAddNew") = False Then
            lnkNew.Enabled = False
            lnkSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Grants every billing-schedule permission first, then withdraws permissions from the user's
    ''' stored flags, but only when security is switched on. SUPERVISOR returns right after the
    ''' grants. The Boolean result is never assigned.
    ''' </summary>
    Private Function fp_GetBillingSchdUserSecurity(ByVal UID As String) As Boolean
        Session("giAllowToUseBS") = True
        Session("giBSAllowUpdate") = True
        Session("giBSAllowDelete") = True
        Session("giBSAllowAddNew") = True
        Session("giBSAllowRUDEmployeeData") = True
        Session("giBS_SkipEmployeeControl") = True
        Session("giBS_AllowEditBilled") = True

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Function

        Dim fs_SecuritySettings As String
        ' Byte array with upper bound 6, giving seven flag slots, numbered 0 to 6.
        Dim fastrSecuritySett(6) As Byte
        Dim fli_SecIndex As Short
        Dim fli_Index As Short

        ' Every slot starts at 1, so a flag missing from the stored string counts as allowed.
        For fli_Index = 0 To fastrSecuritySett.Length - 1
            fastrSecuritySett(fli_Index) = "1"
        Next
        fs_SecuritySettings = gf_GetSecuritySettings(2, UID, Session("cnGlobal"), True, False)
        ' One Replace call does not handle adjacent empty fields, because matches don't overlap.
        ' So "1|||0" becomes "1|1||0" after the first pass and "1|1|1|0" after the second. Three
        ' passes fill runs of up to four empty fields with 1.
        fs_SecuritySettings = fs_SecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' The flags are read as single characters at even positions, with one separator character
        ' between them. For example, "1|0|1" gives flag 0 = 1, flag 1 = 0 and flag 2 = 1.
        For fli_Index = 0 To Len(Trim(fs_SecuritySettings)) - 1 Step 2
            Try
                ' The slot is preset to 1 so that a character that won't convert to a Byte leaves
                ' it allowed. Once fli_SecIndex passes 6, both assignments throw and are
                ' swallowed, so flags after the seventh are ignored.
                fastrSecuritySett(fli_SecIndex) = "1"
            Catch ex As Exception
            End Try
            Try
                fastrSecuritySett(fli_SecIndex) = fs_SecuritySettings.Substring(fli_Index, 1)
            Catch ex As Exception
            End Try
            fli_SecIndex = fli_SecIndex + 1
        Next

        ' The slot order is fixed: 0 use page, 1 update, 2 delete, 3 add, 4 read/update/delete
        ' employee data, 5 skip employee control, 6 edit billed lines.
        If Session("gb_SecurityOn") = True Then 'only implement security settings when turned on
            If fastrSecuritySett(0) = 0 Then Session("giAllowToUseBS") = False
            If fastrSecuritySett(1) = 0 Then Session("giBSAllowUpdate") = False
            If fastrSecuritySett(2) = 0 Then Session("giBSAllowDelete") = False
            If fastrSecuritySett(3) = 0 Then Session("giBSAllowAddNew") = False

            If fastrSecuritySett(4) = 0 Then Session("giBSAllowRUDEmployeeData") = False

            ' don't apply skipmployee control for BASIC flavor
            If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                Session("giBS_SkipEmployeeControl") = True
            Else
                ' For the other product flavors, a nonzero flag 5 lets the user see projects
                ' without an EmployeeControl entry, as used in ff_GetDropDownDataTable.
                Session("giBS_SkipEmployeeControl") = (fastrSecuritySett(5) <> 0)
            End If

            If fastrSecuritySett(6) = 0 Then Session("giBS_AllowEditBilled") = False

            ' A user without the use permission gets the permission message here, before any of
            ' the page is built.
            If Session("giAllowToUseBS") = False Then
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

        End If
    End Function


    ''' <summary>
    ''' Sets the project, client and net-bill captions from labels stored in the session. Column 5
    ''' is the net bill column of the grid.
    ''' </summary>
    Private Sub fp_ImplementCustomLabels()

        Label1.Text = Session("gs_Project_CusLabels_0").ToString & ":"
        Label4.Text = Session("gs_Project_CusLabels_0").ToString & " Retainer:"
        Label5.Text = Session("Client_CustomLabel").ToString() & " Retainer:"
        gridBS.Columns(5).HeaderText = Session("NetBill_CustomLabel")
        Label7.Text = Session("NetBill_CustomLabel") & ":"
    End Sub


    ''' <summary>
    ''' The entry is cleared and then rebuilt. This happens on the first load and whenever the
    ''' filter checkbox changes, so the list always reflects the current filter choice.
    ''' </summary>
    Private Sub fp_FloodProjectDropDownCombos()
        Session("BillingSchProjectTableAJAX") = Nothing
        Session("BillingSchProjectTableAJAX") = ff_GetDropDownDataTable("Project")

    End Sub

    ''' <summary>
    ''' Builds the project list used for type-ahead. Only "Project" is handled; any other name
    ''' returns the field dt unchanged. Each ID joins ProjectID, ProjectName and ClientID with " |.
    ''' ", for example "P100 |. Main St |. C7", and a null name becomes empty.
    ''' </summary>
    Private Function ff_GetDropDownDataTable(ByVal tableName As String) As DataTable

        Dim sqlstr As String = String.Empty

        Dim isFilter As Boolean = chkFilters.Checked
        Dim cn As OleDbConnection = Session("cnGlobal")
        Dim sDUID As String = UCase(Session("gs_UserID"))
        Dim iMAxRowReturn As Integer = Session("MaximumRecords")
        Dim SecurityOn As Boolean = Session("gb_SecurityOn")


        Select Case tableName
            Case "Project"
                Try

                    ' Access (JET) has no two-argument ISNULL, so the null name is replaced
                    ' through IIF(ISNULL(...)) there, and through ISNULL(name,'') on SQL Server.
                    If UCase(Session("gs_DataProvider")) = "JET" Then 'Access
                        sqlstr = "SELECT ProjectID + ' |. ' +  IIF(ISNULL(ProjectName),'',ProjectName) + ' |. ' + ClientID AS ID, ProjectName, ProjectConType, ProjectConAmt, ProjectConRetainer "
                    Else 'sql
                        sqlstr = "SELECT ProjectID + ' |. ' +  ISNULL(ProjectName,'') + ' |. ' + ClientID AS ID, ProjectName, ProjectConType, ProjectConAmt, ProjectConRetainer "
                    End If
                    ' Unless the user may skip employee control, is SUPERVISOR, or has security
                    ' off, the list is limited to projects linked to the user in EmployeeControl
                    ' with ControlType 1.
                    If Session("giBS_SkipEmployeeControl") = False And sDUID <> "SUPERVISOR" And SecurityOn Then
                        sqlstr += "FROM Project INNER JOIN "
                        sqlstr += "(SELECT ControlID FROM EmployeeControl WHERE EmployeeControl.ControlType = 1 "
                        sqlstr += "AND EmployeeControl.EmployeeID = '" & ff_SqlText(sDUID) & "') ec "
                        sqlstr += "ON Project.ProjectID = ec.ControlID "
                    Else
                        sqlstr += "FROM Project "
                    End If

                    ' Recurring contract types and projects with a Main or Inactive status are
                    ' never offered for a billing schedule.
                    sqlstr += "WHERE  (ProjectConType <> 'Recurring') AND (ProjectStatus <> 'Main') AND (ProjectConType <> 'Recurring With Cap') And (ProjectStatus <> 'Inactive') And (ProjectConType <> 'Recurring + Expense') "
                    ' Users without employee-data permission see only projects whose EmployeeID is
                    ' their own user ID.
                    If Not CBool(Session("giBSAllowRUDEmployeeData")) Then
                        sqlstr += " AND (EmployeeID='" & ff_SqlText(CStr(Session("gs_UserID"))) & "') "
                    End If

                    ' The saved project filter list loses a trailing comma, so "'A','B'," becomes
                    ' "'A','B'". It is placed as is inside IN(...), so each stored entry must
                    ' already be a valid SQL list item. An empty list adds no condition.
                    If isFilter Then
                        Session("fs_ProjectFilterList") = gf_GetSettings(cn, "PROJ_FILTERS", "", True, sDUID)
                        Dim FilterString As String = CStr(Session("fs_ProjectFilterList"))
                        If FilterString.EndsWith(",") Then
                            FilterString = FilterString.Substring(0, FilterString.Length - 1)
                        End If
                        Session("fs_ProjectFilterList") = FilterString
                        If Session("fs_ProjectFilterList") <> "" Then
                            sqlstr += " AND (ProjectID IN(" & Session("fs_ProjectFilterList") & ")) "
                        End If
                    End If
                    sqlstr += "ORDER BY ProjectID;"
                    ' The row limit passed in comes from the session's MaximumRecords value. Any
                    ' error in building or running the query is swallowed, and the field dt is
                    ' returned.
                    dt = gf_GetDataTable(cn, sqlstr, 0, 10, iMAxRowReturn, True)
                Catch ex As Exception
                End Try
        End Select
        Return dt
    End Function

    ''' <summary>
    ''' Attributes are added at PreRender, after the event handlers have run. This way the filter
    ''' checkbox state and the session flags written into the scripts are current.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_AddControlAttributes()
    End Sub

    Private Sub fp_AddControlAttributes()

        ' The session key named here must match the one filled in fp_FloodProjectDropDownCombos.
        txtProj.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'BillingSchProjectTableAJAX',true)")
        txtProj.Attributes.Add("autocomplete", "off")
        txtProj.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProj')")
        ' Focusing the box posts back as 'txtProject' only while HiddenField1 is 1. Page_Load
        ' resets it to 0 on every request.
        txtProj.Attributes.Add("onfocus", "javascript:if(document.getElementById('HiddenField1').value==1) __doPostBack('txtProject','');")
        If chkFilters.Checked Then
            ' The full-list request carries the filter state, the skip-employee-control flag and
            ' the employee-data flag in its query string. The two branches differ only in
            ' flts=True or flts=False.
            lstproj.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=22&ReqObj=1&reqtextbxName=txtProj&flts=True&SkipEmployeeControl=" & Session("giBS_SkipEmployeeControl") & "&EmpMNGR=" & Session("giBSAllowRUDEmployeeData") & "','divFullList','txtProj');")
        Else
            lstproj.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=22&ReqObj=1&reqtextbxName=txtProj&flts=False&SkipEmployeeControl=" & Session("giBS_SkipEmployeeControl") & "&EmpMNGR=" & Session("giBSAllowRUDEmployeeData") & "','divFullList','txtProj');")
        End If

        ' Non-IE browsers recalculate on change and IE recalculates on blur. The keys passed match
        ' the cases in ff_CalculateValues.
        If Request.Browser.Browser.ToString().ToUpper() <> "IE" Then ' Not IE
            txtAmtEdtble.Attributes.Add("onchange", "javascript:calculateValues('BSDAMOUNT');")
            txtRetEdtble.Attributes.Add("onchange", "javascript:calculateValues('BSDRETAINER');")
            txtPerCntAmtEdtble.Attributes.Add("onchange", "javascript:calculateValues('BSDPERCENT');")
            txtPerRetAmtEdtble.Attributes.Add("onchange", "javascript:calculateValues('BSDRETAINERAPPLIEDPERC');")
        Else
            txtAmtEdtble.Attributes.Add("onblur", "javascript:calculateValues('BSDAMOUNT');")
            txtRetEdtble.Attributes.Add("onblur", "javascript:calculateValues('BSDRETAINER');")
            txtPerCntAmtEdtble.Attributes.Add("onblur", "javascript:calculateValues('BSDPERCENT');")
            txtPerRetAmtEdtble.Attributes.Add("onblur", "javascript:calculateValues('BSDRETAINERAPPLIEDPERC');")
        End If

        ' Each keystroke replaces the field's text with the result of currencyValidate applied to
        ' the current value.
        txtAmtEdtble.Attributes.Add("onkeyup", "javascript:document.getElementById('txtAmtEdtble').value = currencyValidate( this.value);")
        txtRetEdtble.Attributes.Add("onkeyup", "javascript:document.getElementById('txtRetEdtble').value = currencyValidate( this.value);")
        txtPerCntAmtEdtble.Attributes.Add("onkeyup", "javascript:document.getElementById('txtPerCntAmtEdtble').value = currencyValidate( this.value);")
        txtPerRetAmtEdtble.Attributes.Add("onkeyup", "javascript:document.getElementById('txtPerRetAmtEdtble').value = currencyValidate( this.value);")

        txtBSNotesEdtble.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtBSNotesEdtble.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
    End Sub


    ''' <summary>
    ''' The edit fields are cleared before the new project's figures and lines are loaded. This
    ''' keeps a half-entered line from being saved against the wrong project.
    ''' </summary>
    Protected Sub txtProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProj.TextChanged
        fp_NewEL()
        fp_FillTextBoxes()
        ff_Bindgrid()
        ff_SummaryTotals()
        txtProj.Focus()
    End Sub

    ''' <summary>
    ''' Loads the contract type and amount for the entered project and works out the two retainer
    ''' balances. Net billable is the contract minus both retainers. For example, a contract of
    ''' 10000 with a project retainer of 1500 and a client retainer of 500 gives 8000.
    ''' </summary>
    Private Sub fp_FillTextBoxes()

        Dim lstrtxtProj As String = ""

        lstrtxtProj = txtProj.Text.Trim()
        If lstrtxtProj <> String.Empty Then
            Dim pSqlString As String = ""
            pSqlString = "SELECT ProjectConType , projectConAmt , ProjectconRetainer, ClientID, ProjectID FROM Project WHERE ProjectID ='" & ff_SqlText(txtProj.Text) & "';"
            Dim drProjectValue As IDataReader = Nothing
            Try
                drProjectValue = gf_ExecuteReader(pSqlString, Session("cnGlobal"))
                If drProjectValue.Read() Then
                    Dim dblClientRetainerBillings As Double
                    Dim dblClientRetainerRevAppliedAmt As Double
                    txtContractType.Text = drProjectValue("ProjectConType").ToString()
                    ' An empty contract amount is treated as 0. The amount is rounded to the
                    ' amount decimal-place setting.
                    txtContractAmt.Text = Decimal.Round(CDec(If(drProjectValue("projectConAmt").ToString() = "", "0", drProjectValue("projectConAmt").ToString())), gs_DecimalPlacesForAmounts)
                    If txtContractAmt.Text = String.Empty Or txtContractAmt.Text = "" Then
                        txtContractAmt.Text = 0
                    End If
                    'make new database call of amounts TRYing to find if client has a retainer first by checking PAYMENTS for any marked as retainer
                    'these should be deducted from Client Retainer sumamry amount
                    pSqlString = "SELECT SUM(Payment.PayAmt) as qResult "
                    pSqlString += "FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
                    ' Client retainer payments are those posted to the client under the '{CLIENT
                    ' RETAINER}' project ID with PayRetainer set to -1, the true value.
                    pSqlString += "WHERE (TransactionTable.ClientID = '" & ff_SqlText(drProjectValue("ClientID").ToString()) & "' AND TransactionTable.ProjectID = '{CLIENT RETAINER}') "
                    pSqlString += "AND (Payment.PayRetainer=-1);"
                    ' Each scalar result is reused as a string. An empty result, such as a sum
                    ' over no rows, leaves the matching Double at 0.
                    pSqlString = gf_ExecuteQueryScalar(pSqlString, Session("cnGlobal"))
                    If pSqlString <> "" Then
                        dblClientRetainerBillings = CDbl(pSqlString)
                    End If
                    'make new database call of amounts TRYing subtract revenue applied from the client retainer
                    'we are not using revenue applied from other projects so just make a quick calc for only this clients accounts
                    pSqlString = "SELECT SUM(TransactionTable.CRA) as qResult "
                    pSqlString += "From TransactionTable "
                    pSqlString += "WHERE (TransactionTable.ClientID = '" & ff_SqlText(drProjectValue("ClientID").ToString()) & "') "
                    ' The CRA amounts on all of the client's transactions that applied a retainer
                    ' are subtracted from the client retainer payments.
                    pSqlString += "AND (TransactionTable.InvRetainerAmtApplied <> 0);"
                    pSqlString = gf_ExecuteQueryScalar(pSqlString, Session("cnGlobal"))
                    If pSqlString <> "" Then
                        dblClientRetainerRevAppliedAmt = CDbl(pSqlString)
                    End If
                    ' The client retainer is payments minus applied amounts, rounded to
                    ' gs_DecimalPlaces. For example, 2000 paid minus 1500 applied gives 500.
                    txtClientRetainer.Text = Decimal.Round(CDec(dblClientRetainerBillings) - CDec(dblClientRetainerRevAppliedAmt), gs_DecimalPlaces)

                    ' Both totals are reset before being reused for the project's own retainer.
                    dblClientRetainerBillings = 0
                    dblClientRetainerRevAppliedAmt = 0
                    'first get total retainer billings'
                    pSqlString = "SELECT Sum(Payment.PayAmt) AS SumOfPayAmt "
                    pSqlString += "FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
                    pSqlString += "WHERE (((TransactionTable.ProjectID) ='" & ff_SqlText(drProjectValue("ProjectID").ToString()) & "') "
                    pSqlString += "AND ((Payment.PayRetainer)=-1));"

                    pSqlString = gf_ExecuteQueryScalar(pSqlString, Session("cnGlobal"))
                    If pSqlString <> "" Then
                        dblClientRetainerBillings = CDbl(pSqlString)
                    End If

                    ' The project retainer is this project's retainer payments minus the PRA
                    ' amounts of its transactions that applied a retainer.
                    pSqlString = "SELECT Sum(TransactionTable.PRA) AS RetAmtApplied "
                    pSqlString += "From TransactionTable "
                    pSqlString += "Where (TransactionTable.InvRetainerAmtApplied <> 0) "
                    pSqlString += "AND (TransactionTable.ProjectID ='" & ff_SqlText(drProjectValue("ProjectID").ToString()) & "') "
                    pSqlString += ";"
                    pSqlString = gf_ExecuteQueryScalar(pSqlString, Session("cnGlobal"))
                    If pSqlString <> "" Then
                        dblClientRetainerRevAppliedAmt = CDbl(pSqlString)
                    End If
                    txtRetAmt.Text = Decimal.Round(CDec(dblClientRetainerBillings) - CDec(dblClientRetainerRevAppliedAmt), gs_DecimalPlaces)
                End If
                gp_CloseReader(drProjectValue)
                ' Val reads the leading number of each box, and the result is rounded to 2 places.
                ' This line also runs when no project row was found, using whatever the boxes
                ' already held.
                txtNetBillable.Text = Decimal.Round(CDec(Val(txtContractAmt.Text) - Convert.ToDouble(CDec(Val(txtRetAmt.Text)) + CDec(Val(txtClientRetainer.Text)))), 2)
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(drProjectValue)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Lines with status "P" in cell 16 are shown in blue, and their edit link is disabled for
    ''' users who may not edit billed lines. All other lines are black. The Short index limits this
    ''' loop to 32767 grid items.
    ''' </summary>
    Private Sub fp_SetGridRowColor()
        Dim li_RowIndex As Short
        Dim li_RowCount As Integer = gridBS.Items.Count
        Dim ls_TransStatus As String
        For li_RowIndex = 0 To li_RowCount - 1
            ls_TransStatus = gridBS.Items(li_RowIndex).Cells(16).Text()

            If ls_TransStatus = "P" Then
                gridBS.Items(li_RowIndex).ForeColor = Drawing.Color.Blue
                If Session("giBS_AllowEditBilled") = False Then
                    CType(gridBS.Items(li_RowIndex).FindControl("imgEdit"), LinkButton).Enabled = False
                End If
            Else
                gridBS.Items(li_RowIndex).ForeColor = Drawing.Color.Black
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only records which link was clicked. The DataGrid raises ItemCommand before
    ''' SelectedIndexChanged, so gridBS_SelectedIndexChanged can read the action from ViewState.
    ''' </summary>
    Protected Sub gridBS_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridBS.ItemCommand
        Dim ls_CommandArgument As String
        ls_CommandArgument = e.CommandArgument.ToString

        If ls_CommandArgument = "SelectRow" Then
            ViewState("action") = "Select"
        ElseIf ls_CommandArgument = "DeleteRow" Then
            ViewState("action") = "Delete"
        End If

    End Sub

    ''' <summary>
    ''' Adds a confirm prompt to the delete link on data rows. Returning false from confirm stops
    ''' the postback, so nothing is deleted.
    ''' </summary>
    Protected Sub gridBS_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridBS.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the selected record?');")
        End If

    End Sub

    ''' <summary>
    ''' The same selection event serves both edit and delete, using the action recorded in
    ''' gridBS_ItemCommand. A delete removes the row, renumbers the remaining lines and rebinds,
    ''' without opening the edit panel.
    ''' </summary>
    Protected Sub gridBS_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridBS.SelectedIndexChanged
        If ViewState("action") = "Delete" Then
            ff_DeleteRecord()
            fp_AfterRecordDelete()
            ff_Bindgrid()
            Return
        End If
        ff_FillControls()
        ' New and Update are enabled first, and fp_ImplementSecurities then disables them again
        ' where the user lacks permission. Save stays off because an existing line is being
        ' edited.
        lnkNew.Enabled = True
        lnkUpdate.Enabled = True
        fp_ImplementSecurities()

        lnkSave.Enabled = False

        fp_HideShowControls("HIDE_GRID")


    End Sub

    ''' <summary>
    ''' Copies the selected row's cell text into the edit fields. Empty cells render as
    ''' "&amp;nbsp;", so the date and notes are checked for it. The date text is converted using the
    ''' current culture.
    ''' </summary>
    Private Sub ff_FillControls()

        txtBill.Text = gridBS.SelectedItem.Cells(2).Text
        txtAmtEdtble.Text = gridBS.SelectedItem.Cells(3).Text
        txtRetEdtble.Text = gridBS.SelectedItem.Cells(4).Text
        txtNetBilEdble.Text = gridBS.SelectedItem.Cells(5).Text

        chkExp.Checked = CType(gridBS.SelectedItem.FindControl("ChkBSDInclExp"), CheckBox).Checked
        chkExt.Checked = CType(gridBS.SelectedItem.FindControl("ChkBSDInclExt"), CheckBox).Checked

        txtPerCntAmtEdtble.Text = gridBS.SelectedItem.Cells(8).Text
        txtPerRetAmtEdtble.Text = gridBS.SelectedItem.Cells(9).Text

        If gridBS.SelectedItem.Cells(10).Text <> "" And gridBS.SelectedItem.Cells(10).Text <> "&nbsp;" Then
            Dim ldt_Date As Date = gridBS.SelectedItem.Cells(10).Text
            txtRemainderDate.Text = ldt_Date
        End If

        txtBSNotesEdtble.Text = IIf(gridBS.SelectedItem.Cells(11).Text = "&nbsp;", "", gridBS.SelectedItem.Cells(11).Text.Trim() & "")

        ChkShwNotes.Checked = CType(gridBS.SelectedItem.FindControl("ChkShwNotOnInv"), CheckBox).Checked

    End Sub

    ''' <summary>
    ''' Resets the edit panel for a new line. Numeric fields start at "0" and text fields start
    ''' empty. Update is always left disabled, so only selecting a grid row can enable it.
    ''' </summary>
    Private Sub fp_NewEL()
        Dim lb_InvoicePosted As Boolean = False

        txtAmtEdtble.Text = "0"
        txtRetEdtble.Text = "0"
        txtPerCntAmtEdtble.Text = "0"
        txtPerRetAmtEdtble.Text = "0"

        txtBill.Text = String.Empty
        txtNetBilEdble.Text = String.Empty

        txtBSNotesEdtble.Text = ""

        If txtProj.Text.Trim() = "" Then
            lnkSave.Enabled = False
        Else
            ' Save is enabled only while the edit panel is showing, which is when lnkEditClose is
            ' visible. The security check afterwards can still disable it.
            If lnkEditClose.Visible = True Then
                lnkSave.Enabled = True
            End If
            fp_ImplementSecurities()

        End If

        chkExp.Checked = False
        chkExt.Checked = False
        ChkShwNotes.Checked = False

        lnkUpdate.Enabled = False
    End Sub

    ''' <summary>
    ''' Inserts a new schedule line for the entered project. Its bill number is the grid's row count
    ''' plus one, so 3 lines give bill 4. Returns False when the insert throws and True otherwise.
    ''' </summary>
    Function fp_SaveRecord() As Boolean
        Try
            Dim iCounter As Integer
            Dim DateFieldString As String
            Dim DateValue As String
            Dim SQLString As String


            Try
                iCounter = gridBS.Items.Count + 1

                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then

                    ' For the SQL provider, the sentinel "'MM/DD/YYYY'" marks an empty reminder
                    ' date. BSDDate is then left out of the column list.
                    If txtRemainderDate.Text.Length < 1 Then
                        DateFieldString = "'MM/DD/YYYY'"
                    Else
                        DateFieldString = txtRemainderDate.Text
                    End If

                    ' LastUpdated is stamped with the current time converted to UTC and formatted
                    ' by MakeUSDATE.
                    DateValue = "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    SQLString = "INSERT INTO BillingScheduleDetail(BSDAmount, BSDPercent, "
                    SQLString += IIf(DateFieldString = "'MM/DD/YYYY'", "", "BSDDate,")
                    SQLString += "BSDInclExp, BSDInclExtra, BSDNotes,  BSDRetainerAppliedAmt, BSDRetainerAppliedPerc,"
                    SQLString += "BSShowNotesonInv, calc_BSDNetBill, LastUpdated, ProjectID ,BSDCounter,BSDBillNum) "
                    SQLString += " VALUES (" & gf_ConvertNumToUSDecimal(txtAmtEdtble.Text.Trim()) & ", "
                    SQLString += gf_ConvertNumToUSDecimal(txtPerCntAmtEdtble.Text.Trim()) & ",'"
                    SQLString += IIf(DateFieldString = "'MM/DD/YYYY'", "", MakeUSDATE(DateFieldString, False) & "', ")
                    ' CInt on a Boolean gives -1 for True and 0 for False, so checked boxes are
                    ' stored as -1.
                    SQLString += CInt(chkExp.Checked) & ", " & CInt(chkExt.Checked) & ","
                    SQLString += "'" & gf_CleanString(txtBSNotesEdtble.Text.Trim()) & "',"
                    SQLString += gf_ConvertNumToUSDecimal(txtRetEdtble.Text.Trim()) & ","
                    SQLString += gf_ConvertNumToUSDecimal(txtPerRetAmtEdtble.Text.Trim()) & ", "
                    SQLString += CInt(ChkShwNotes.Checked) & ", " & gf_ConvertNumToUSDecimal(txtNetBilEdble.Text) & ", "
                    SQLString += DateValue & ", '" & ff_SqlText(txtProj.Text.Trim()) & "', "
                    ' A new GUID in braces becomes the line's BSDCounter key. Update, delete and
                    ' renumbering later find the line by this key through grid cell 14.
                    SQLString += "'{" & System.Guid.NewGuid.ToString() & "}', " & iCounter & ")"
                Else

                    If txtRemainderDate.Text.Length < 1 Then
                        DateFieldString = "'MM/DD/YYYY'"
                    Else
                        DateFieldString = txtRemainderDate.Text
                    End If

                    ' For the JET provider, dates go in #...# literals and the key is written as a
                    ' {guid {...}} literal, not as a quoted string.
                    DateValue = "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
                    SQLString = "INSERT INTO BillingScheduleDetail(BSDAmount, BSDPercent, "
                    SQLString += IIf(DateFieldString = "#MM/DD/YYYY#", "", "BSDDate,")
                    SQLString += "BSDInclExp, BSDInclExtra, BSDNotes,  BSDRetainerAppliedAmt, BSDRetainerAppliedPerc,"
                    SQLString += "BSShowNotesonInv, calc_BSDNetBill, LastUpdated, ProjectID ,BSDCounter,BSDBillNum) "
                    SQLString += " VALUES (" & gf_ConvertNumToUSDecimal(txtAmtEdtble.Text.Trim()) & ", "
                    SQLString += gf_ConvertNumToUSDecimal(txtPerCntAmtEdtble.Text.Trim()) & ",'"
                    SQLString += IIf(DateFieldString = "#MM/DD/YYYY#", "", MakeUSDATE(DateFieldString, False) & "', ")
                    SQLString += CInt(chkExp.Checked) & ", " & CInt(chkExt.Checked) & ","
                    SQLString += "'" & gf_CleanString(txtBSNotesEdtble.Text.Trim()) & "',"
                    SQLString += gf_ConvertNumToUSDecimal(txtRetEdtble.Text.Trim()) & ","
                    SQLString += gf_ConvertNumToUSDecimal(txtPerRetAmtEdtble.Text.Trim()) & ", "
                    SQLString += CInt(ChkShwNotes.Checked) & ", " & gf_ConvertNumToUSDecimal(txtNetBilEdble.Text) & ", "
                    SQLString += DateValue & ", '" & ff_SqlText(txtProj.Text.Trim()) & "', "
                    SQLString += "{guid {" & System.Guid.NewGuid.ToString() & "}}, " & iCounter & ")"
                End If
                gf_ExecuteQuery(Session("cnGlobal"), SQLString)
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
                Return False
            End Try
        Finally
            ' The grid is rebound in the Finally block. This happens both after a successful
            ' insert and after a failure, even though the Catch returns False first.
            ff_Bindgrid()
        End Try

        ' The event log entry is written only when the insert did not throw.
        WriteToEventLogFile(Session("gs_UserID").ToString(), "Billing Schedule", "New", txtProj.Text)
        Return True
    End Function

    ''' <summary>
    ''' Keeps each amount in step with its percentage and then sets net = amount − retainer. For
    ''' example, an amount of 2500 and a retainer of 300 give a net of 2200. Text is converted to
    ''' numbers implicitly, and negative entries are made positive.
    ''' </summary>
    Private Sub ff_CalculateValues(ByVal txtboxvalue As String)
        Dim lstrEnteredtxt As String
        Select Case txtboxvalue.ToUpper
            Case "BSDAMOUNT"
                lstrEnteredtxt = txtAmtEdtble.Text
                If lstrEnteredtxt = "" Then lstrEnteredtxt = "0" : txtAmtEdtble.Text = "0"

                If lstrEnteredtxt < 0 Then
                    lstrEnteredtxt = Math.Abs(CDbl(lstrEnteredtxt))
                    txtAmtEdtble.Text = lstrEnteredtxt
                End If

                If IsDBNull(txtContractAmt.Text) Then txtContractAmt.Text = "0"
                ' The amount is turned into a percentage of the contract, rounded to 4 places. For
                ' example, 2500 of 10000 gives 25. A zero or empty contract gives 0.
                If txtContractAmt.Text <> "" And CDbl(txtContractAmt.Text) <> "0" Then
                    Try
                        txtPerCntAmtEdtble.Text = Math.Round((lstrEnteredtxt / Val(txtContractAmt.Text)) * 100, 4)
                    Catch ex As DivideByZeroException
                        txtPerCntAmtEdtble.Text = "0"
                    End Try
                Else
                    txtPerCntAmtEdtble.Text = "0"
                End If
            Case "BSDRETAINER"
                lstrEnteredtxt = txtRetEdtble.Text.Trim() & ""
                If lstrEnteredtxt = "" Then lstrEnteredtxt = "0"
                ' A zero retainer resets both the retainer amount and its percentage to 0.
                If lstrEnteredtxt = "0" Then
                    txtPerRetAmtEdtble.Text = "0"
                    txtRetEdtble.Text = "0"
                Else
                    If IsDBNull(txtRetAmt.Text) Then txtRetAmt.Text = "0"
                    If IsDBNull(txtClientRetainer.Text) Then txtClientRetainer.Text = "0"
                    ' The retainer is a percentage of the two balances together. For example, 300
                    ' against 1500 + 500 gives 15. When both balances sum to 0, the percentage is
                    ' 0.
                    If CDbl(txtRetAmt.Text) + CDbl(txtClientRetainer.Text) <> 0 Then
                        txtPerRetAmtEdtble.Text = Math.Round((lstrEnteredtxt / (CDbl(txtRetAmt.Text) + CDbl(txtClientRetainer.Text))) * 100, 4)
                    Else
                        txtPerRetAmtEdtble.Text = "0"
                    End If
                End If

            Case "BSDPERCENT"

                lstrEnteredtxt = txtPerCntAmtEdtble.Text.Trim() & ""
                If lstrEnteredtxt = "" Then lstrEnteredtxt = "0"
                If lstrEnteredtxt < 0 Then
                    lstrEnteredtxt = Math.Abs(CDbl(lstrEnteredtxt))
                    txtPerCntAmtEdtble.Text = lstrEnteredtxt
                End If

                ' The factor is built with the session's decimal separator, so it reads as 0.01 in
                ' every culture. For example, 25 × 0.01 × 10000 gives an amount of 2500.
                txtAmtEdtble.Text = lstrEnteredtxt * CDbl("0" & Session("currencyDecimalSeparator") & "01") * Me.txtContractAmt.Text

            Case "BSDRETAINERAPPLIEDPERC"

                lstrEnteredtxt = txtPerRetAmtEdtble.Text.Trim() & ""
                If lstrEnteredtxt = "" Then lstrEnteredtxt = "0" : txtPerRetAmtEdtble.Text = "0"

                If lstrEnteredtxt < 0 Then
                    lstrEnteredtxt = Math.Abs(CDbl(lstrEnteredtxt))
                    txtPerRetAmtEdtble.Text = lstrEnteredtxt
                End If

                ' The retainer applied is the percentage of the project and client retainers
                ' together. For example, 15 × 0.01 × 2000 gives 300.
                txtRetEdtble.Text = lstrEnteredtxt * CDbl("0" & Session("currencyDecimalSeparator") & "01") * (CDbl(txtRetAmt.Text) + CDbl(txtClientRetainer.Text))

        End Select
        Try
            ' Text that does not convert to a number goes to the exception handler, and the net
            ' field keeps its old value.
            txtNetBilEdble.Text = txtAmtEdtble.Text - txtRetEdtble.Text
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Both recalculations are driven by amount, so the percentages are recomputed from the entered
    ''' amounts before validation and saving.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ff_CalculateValues("BSDAMOUNT")
        ff_CalculateValues("BSDRETAINER")

        ' A line is refused when both the amount side and the retainer side are empty or zero. It
        ' is also refused when no project is entered.
        If (txtAmtEdtble.Text = "" Or txtNetBilEdble.Text = "0") And (txtRetEdtble.Text = "" Or txtRetEdtble.Text = "0") Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_BillingSchedule), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Billing Schedule','Please enter amount first'); </script>")
            Exit Sub
        ElseIf (txtProj.Text = String.Empty Or txtProj.Text = "") Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_BillingSchedule), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Billing Schedule','Please select the project first'); </script>")
            Exit Sub
        End If

        If Session("gs_ClosingDate") IsNot Nothing Then
            Dim ReminderdateStr As String
            Dim bIsValid As Boolean = True

            If txtRemainderDate.Text.Length < 1 Then bIsValid = False

            Dim ldt_date As Date = txtRemainderDate.Text
            ' The reminder date is rebuilt from its day, month and year through
            ' gf_ConvertDateToString and parsed again. A date on or before the closing date is
            ' rejected. For example, with a closing date of 31 March, 31 March is refused and 1
            ' April is accepted.
            ReminderdateStr = gf_ConvertDateToString(ldt_date.Day, CDate(txtRemainderDate.Text).Month, CDate(txtRemainderDate.Text).Year)

            If bIsValid Then
                If Session("gs_ClosingDate").ToString.Trim <> "" Then
                    If CDate(ReminderdateStr) <= CDate(Session("gs_ClosingDate")) Then
                        Alert.Show("Reminder Date cannot be set to a date older than the closing date.", "", False, "", Page.Title)
                        Exit Sub
                    End If
                End If
            End If

        End If
        ' The save result is not used. The totals are refreshed and the edit fields cleared in
        ' either case.
        If fp_SaveRecord() Then

        End If
        ff_SummaryTotals()
        fp_NewEL()
    End Sub

    ''' <summary>
    ''' Rebinds the grid in bill-number order and then rewrites BSDBillNum as 1..n in that order,
    ''' keyed by the BSDCounter in cell 14. For example, bills 1, 2 and 3 with bill 2 deleted become
    ''' 1 and 2.
    ''' </summary>
    Private Sub fp_AfterRecordDelete()
        Try

            Dim dt As DataTable
            dt = New DataTable
            Dim strSQLString As String = "SELECT BSDAmount, BSDBillNum, BSDBillSchedAmtPerc, BSDCounter, BSDDate, BSDInclExp, BSDInclExtra, BSDNotes, "

            strSQLString += " BSDPercent, BSDRetainerAppliedAmt, BSDRetainerAppliedPerc, BSDStatus, BSShowNotesonInv, calc_BSDNetBill, "
            strSQLString += " BillingScheduleDetail.LastUpdated AS LastUpdated, BillingScheduleDetail.ProjectID AS ProjectID, "
            strSQLString += " BillingScheduleDetail.TransactionID AS TransactionID, BillingScheduleDetail.TransNumOld AS TransNumOld, "
            strSQLString += " TransactionTable.TransactionInvBillAmt AS TransactionInvBillAmt, TransactionTable.TransactionInvNum AS TransactionInvNum "
            strSQLString += " FROM BillingScheduleDetail LEFT JOIN TransactionTable ON BillingScheduleDetail.TransactionID = TransactionTable.TransactionID "
            strSQLString += " WHERE BillingScheduleDetail.ProjectID='" & ff_SqlText(txtProj.Text.Trim()) & "'" & " ORDER BY BSDBillNum;"
            dt = gf_GetDataTable2(Session("cnGlobal"), strSQLString, True)
            gridBS.DataSource = dt
            gridBS.DataBind()

            Dim i As Integer
            For i = 0 To dt.Rows.Count - 1
                Dim SQLString As String = ""
                ' JET wraps the key in braces here, while the SQL branch uses the cell text
                ' unchanged. Each row also gets a fresh UTC LastUpdated.
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    SQLString = "UPDATE BillingScheduleDetail SET BSDBillNum = " & i + 1 & ","
                    SQLString += " LastUpdated= #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
                    SQLString += "  WHERE BSDCounter = '{" & gridBS.Items(i).Cells(14).Text.Trim() & "}';"
                Else
                    SQLString = "UPDATE BillingScheduleDetail SET BSDBillNum = " & i + 1 & ","
                    SQLString += " LastUpdated= '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    SQLString += " WHERE BSDCounter = '" & gridBS.Items(i).Cells(14).Text.Trim() & "';"
                End If
                gf_ExecuteQuery(Session("cnGlobal"), SQLString)
            Next

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the selected line by the BSDCounter shown in cell 14. A history record is added only
    ''' when at least one row was removed. The edit fields are cleared and the delete is logged in
    ''' every case.
    ''' </summary>
    Private Sub ff_DeleteRecord()
        Dim ls_ID As String = gridBS.SelectedItem.Cells(14).Text
        Dim SQLString As String
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            SQLString = "DELETE FROM BillingScheduleDetail WHERE BSDCounter ='{" & ls_ID & "}'"
        Else
            SQLString = "DELETE FROM BillingScheduleDetail WHERE BSDCounter ={guid {" & ls_ID & "}}"
        End If

        If gf_ExecuteQuery(Session("cnGlobal"), SQLString) > 0 Then
            gp_ChangeIDHistoryAddRecord(1, "BillingScheduleDetail", ls_ID.ToString(), ls_ID.ToString(), Session("gs_UserID").ToString())
        End If
        fp_NewEL()

        WriteToEventLogFile(Session("gs_UserID").ToString(), "Billing Schedule", "Delete", txtProj.Text)
    End Sub

    ''' <summary>
    ''' Sums the amount, percent, retainer, retainer percent and net cells over the grid's current
    ''' items. The cell text is converted to Double implicitly. The five totals go to the summary
    ''' boxes.
    ''' </summary>
    Private Sub ff_SummaryTotals()

        Dim i As Integer = 0
        Dim dbAmt As Double
        Dim dbNetBilAmt As Double
        Dim dbRetAmt As Double
        Dim dbPerAmt As Double
        Dim dbPerRet As Double
        For i = 0 To gridBS.Items.Count - 1
            dbAmt = dbAmt + gridBS.Items(i).Cells(3).Text
            dbPerAmt = dbPerAmt + gridBS.Items(i).Cells(8).Text
            dbRetAmt = dbRetAmt + gridBS.Items(i).Cells(4).Text
            dbPerRet = dbPerRet + gridBS.Items(i).Cells(9).Text
            dbNetBilAmt = dbNetBilAmt + gridBS.Items(i).Cells(5).Text

        Next
        txtSumryBillAmount.Text = dbAmt
        txtSumryAmtPercnt.Text = dbPerAmt
        txtSumRetAmt.Text = dbRetAmt
        txtSumRetPer.Text = dbPerRet
        txtSumNetAmt.Text = dbNetBilAmt
    End Sub

    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        ff_UpdateRecords()
    End Sub

    ''' <summary>
    ''' Saves changes to the selected line. It applies the same closing-date rule as a save, then
    ''' recalculates from the amounts, and then writes an UPDATE keyed by the line's BSDCounter. The
    ''' bill number is taken from txtBill, so an edit can renumber the line.
    ''' </summary>
    Private Sub ff_UpdateRecords()
        If Session("gs_ClosingDate") IsNot Nothing Then
            Dim ldt_date As Date = txtRemainderDate.Text
            Dim ReminderdateStr As String = gf_ConvertDateToString(ldt_date.Day, CDate(txtRemainderDate.Text).Month, CDate(txtRemainderDate.Text).Year)
            Dim bIsValid As Boolean = True
            If txtRemainderDate.Text.Length < 1 Then bIsValid = False
            If bIsValid Then
                If Session("gs_ClosingDate").ToString.Trim <> "" Then
                    If CDate(ReminderdateStr) <= CDate(Session("gs_ClosingDate")) Then
                        Alert.Show("Reminder Date cannot be set to a date older than the closing date.", "", False, "", Page.Title)
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' The percentages and net are recomputed from the amounts, so an edited percentage is
        ' replaced by the value derived from its amount.
        ff_CalculateValues("BSDAMOUNT")
        ff_CalculateValues("BSDRETAINER")

        Try
            Dim DateFieldString As String
            Dim DateValue As String
            Dim SQLString As String

            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then

                If txtRemainderDate.Text.Length < 1 Then
                    DateFieldString = "'MM/DD/YYYY'"
                Else
                    DateFieldString = txtRemainderDate.Text
                End If

                DateValue = "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"

                SQLString = "UPDATE BillingScheduleDetail SET BSDAmount =" & gf_ConvertNumToUSDecimal(txtAmtEdtble.Text) & ", "
                SQLString += "BSDBillNum = " & CInt(txtBill.Text) & ", BSDPercent = " & gf_ConvertNumToUSDecimal(txtPerCntAmtEdtble.Text) & ", "
                SQLString += IIf(DateFieldString = "'MM/DD/YYYY'", "", "BSDDate ='" & MakeUSDATE(DateFieldString, False) & "', ")
                SQLString += "BSDInclExp =" & CInt(chkExp.Checked) & ", BSDInclExtra =" & CInt(chkExt.Checked) & " , BSDNotes ='" & gf_CleanString(txtBSNotesEdtble.Text.Trim()) & "', "
                SQLString += "BSDRetainerAppliedAmt =" & gf_ConvertNumToUSDecimal(txtRetEdtble.Text.Trim()) & ", BSDRetainerAppliedPerc =" & gf_ConvertNumToUSDecimal(txtPerRetAmtEdtble.Text.Trim()) & ", BSShowNotesonInv = " & CInt(ChkShwNotes.Checked) & ","
                SQLString += " calc_BSDNetBill = " & gf_ConvertNumToUSDecimal(txtNetBilEdble.Text) & ", LastUpdated = " & DateValue & ", ProjectID = '" & ff_SqlText(txtProj.Text.Trim()) & "'"
                SQLString += "  WHERE (BSDCounter = '{" & gridBS.SelectedItem.Cells(14).Text.Trim() & "}')"
            Else
                If txtRemainderDate.Text.Length < 1 Then
                    DateFieldString = "'MM/DD/YYYY'"
                Else
                    ' The JET branch formats the reminder date first and wraps it in # in the SET
                    ' clause.
                    DateFieldString = MakeUSDATE(CDate(txtRemainderDate.Text), False)
                End If


                DateValue = "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"

                SQLString = "UPDATE BillingScheduleDetail SET BSDAmount =" & gf_ConvertNumToUSDecimal(txtAmtEdtble.Text) & ", "
                SQLString += "BSDBillNum = " & CInt(txtBill.Text) & ", BSDPercent = " & gf_ConvertNumToUSDecimal(txtPerCntAmtEdtble.Text) & ", "
                SQLString += IIf(DateFieldString = "#MM/DD/YYYY#", "", "BSDDate =" & "#" & DateFieldString & "#, ")
                SQLString += "BSDInclExp =" & CInt(chkExp.Checked) & ", BSDInclExtra =" & CInt(chkExt.Checked) & " , BSDNotes ='" & gf_CleanString(txtBSNotesEdtble.Text.Trim()) & "', "
                SQLString += "BSDRetainerAppliedAmt =" & gf_ConvertNumToUSDecimal(txtRetEdtble.Text.Trim()) & ", BSDRetainerAppliedPerc =" & gf_ConvertNumToUSDecimal(txtPerRetAmtEdtble.Text.Trim()) & ", BSShowNotesonInv = " & CInt(ChkShwNotes.Checked) & ","
                SQLString += " calc_BSDNetBill = " & gf_ConvertNumToUSDecimal(txtNetBilEdble.Text) & ", LastUpdated = " & DateValue & ", ProjectID = '" & ff_SqlText(txtProj.Text.Trim()) & "'"
                SQLString += "  WHERE (BSDCounter = {guid {" & gridBS.SelectedItem.Cells(14).Text.Trim() & "}})"
            End If

            gf_ExecuteQuery(Session("cnGlobal"), SQLString)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            ' Exit Sub inside the Catch still runs the Finally rebind. Only the event log entry
            ' and the field reset are skipped after a failure.
            Exit Sub
        Finally
            ff_Bindgrid()
        End Try

        WriteToEventLogFile(Session("gs_UserID").ToString(), "Billing Schedule", "Modify", txtProj.Text)
        fp_NewEL()
    End Sub

    Protected Sub lnkProjFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProjFilter.Click
        ' This page's path is stored in the session before redirecting to the project filter page.
        Session("ReturnURL") = "Billing/BillingSchedule.aspx"
        Response.Redirect("../Filters/FilterPageProjectBI.aspx")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_Close()
    End Sub

    ''' <summary>
    ''' When the FromProjects query value converts to True, LogoutNavigator(true) is registered;
    ''' otherwise it is called with no argument. Conversion or registration errors are swallowed,
    ''' and in that case no script is registered.
    ''' </summary>
    Sub fp_Close()
        Try
            If Request.QueryString("FromProjects") IsNot Nothing AndAlso Request.QueryString("FromProjects") Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_BillingSchedule), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
            Else
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_BillingSchedule), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
            End If
        Catch ex As Exception
        End Try
    End Sub


    Protected Sub gridBS_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridBS.SortCommand
        Dim strSortExpression As String

        Try
            ' The sort expression is put into ORDER BY only when it exactly matches one of the
            ' grid columns' own sort expressions.
            If Not ff_IsGridSortExpression(e.SortExpression.ToString) Then Exit Sub
            Dim dt As New DataTable
            ' Clicking the same column again flips between ASC and DESC, and a new column always
            ' starts at ASC. The last field and order are kept in the session for this page.
            If Session("LastSortField_BS") = e.SortExpression.ToString Then
                If Session("LastSortOrder_BS") = "ASC" Then
                    strSortExpression = e.SortExpression.ToString & " DESC"
                    Session("LastSortOrder_BS") = "DESC"
                Else
                    strSortExpression = e.SortExpression.ToString & " ASC"
                    Session("LastSortOrder_BS") = "ASC"
                End If
            Else
                strSortExpression = e.SortExpression.ToString & " ASC"
                Session("LastSortOrder_BS") = "ASC"
            End If
            Session("LastSortField_BS") = e.SortExpression.ToString
            Dim strSQLString As String = "SELECT BSDAmount, BSDBillNum, BSDBillSchedAmtPerc, BSDCounter, BSDDate, BSDInclExp, BSDInclExtra, BSDNotes, "
            strSQLString += " BSDPercent, BSDRetainerAppliedAmt, BSDRetainerAppliedPerc, BSDStatus, BSShowNotesonInv, calc_BSDNetBill, "
            strSQLString += " BillingScheduleDetail.LastUpdated AS LastUpdated, BillingScheduleDetail.ProjectID AS ProjectID, "
            strSQLString += " BillingScheduleDetail.TransactionID AS TransactionID, BillingScheduleDetail.TransNumOld AS TransNumOld, "
            strSQLString += " TransactionTable.TransactionInvBillAmt AS TransactionInvBillAmt, TransactionTable.TransactionInvNum AS TransactionInvNum "
            strSQLString += " FROM BillingScheduleDetail LEFT JOIN TransactionTable ON BillingScheduleDetail.TransactionID = TransactionTable.TransactionID "
            strSQLString += " WHERE BillingScheduleDetail.ProjectID='" & ff_SqlText(txtProj.Text.Trim()) & "' "
            strSQLString += " ORDER BY " & strSortExpression
            dt = gf_GetDataTable2(Session("cnGlobal"), strSQLString, True)
            gridBS.DataSource = dt
            gridBS.DataBind()
            ff_SummaryTotals()
            ' The totals and row colours are refreshed after the re-sorted bind. Any error leaves
            ' the grid as it was.
            fp_SetGridRowColor()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The comparison is ordinal and case-sensitive, and it checks every column. Null or empty
    ''' input returns False.
    ''' </summary>
    Private Function ff_IsGridSortExpression(ByVal sortExpression As String) As Boolean
        If String.IsNullOrEmpty(sortExpression) Then Return False
        For Each col As DataGridColumn In gridBS.Columns
            If String.Equals(col.SortExpression, sortExpression, StringComparison.Ordinal) Then Return True
        Next
        Return False
    End Function

    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        ' Rebuilds the session project list so that type-ahead follows the new filter state. The
        ' full-list link is also rewritten at PreRender.
        fp_FloodProjectDropDownCombos()
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        ' Opens the billing schedule report with the current session.
        gp_OpenReport("Billing Schedule.rpt", Session, Page, True, False)
    End Sub

    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click

        ' The edit panel must be shown before fp_NewEL runs, because fp_NewEL enables Save only
        ' while lnkEditClose is visible.
        fp_HideShowControls("HIDE_GRID")


        fp_NewEL()
        ff_Bindgrid()
    End Sub


    ''' <summary>
    ''' Switches between grid mode and edit mode by changing inline styles and the help link. Any
    ''' other mode string changes nothing. Grid mode also hides and disables Save and Update; edit
    ''' mode makes them visible but leaves enabling to the callers.
    ''' </summary>
    Private Sub fp_HideShowControls(ByVal pMode As String)
        If pMode = "HIDE_EDIT_PANEL" Then
            pnlEditPanel.Style.Add("display", "none")
            pnlBillSummary.Style.Add("display", "block")
            pnlGrid.Style.Add("display", "block")
            pnlGrid.Style.Add("top", "130px")
            pnlGrid.Style.Add("height", "365px")
            lnkSave.Visible = False
            lnkUpdate.Visible = False
            lnkSave.Enabled = False
            lnkUpdate.Enabled = False
            lnkEditClose.Visible = False
            lnkClose.Visible = True
            lblRows.Style.Add("display", "block")
            ddRows.Style.Add("display", "block")
            chkFilters.Style.Add("display", "block")
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/billing_schedule.htm',false)")
        ElseIf pMode = "HIDE_GRID" Then
            pnlEditPanel.Style.Add("display", "block")
            pnlBillSummary.Style.Add("display", "none")
            pnlGrid.Style.Add("display", "none")
            lnkSave.Visible = True
            lnkUpdate.Visible = True
            lnkEditClose.Visible = True
            lnkClose.Visible = False
            lblRows.Style.Add("display", "none")
            ddRows.Style.Add("display", "none")
            chkFilters.Style.Add("display", "none")
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Billing_Schedule_Details.htm',false)")
        End If
    End Sub


    ''' <summary>
    ''' Returns to the grid view without saving. Leaving edit mode also hides Save and Update.
    ''' </summary>
    Protected Sub lnkEditClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkEditClose.Click
        fp_HideShowControls("HIDE_EDIT_PANEL")
    End Sub
End Class
