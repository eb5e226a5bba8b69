' Manages which employees hold a web-suite licence for the current product code, and lets an
' administrator reset a selected employee's password. Page_Load checks the session and
' permissions, then fills a paged DataGrid from an Employee/WebUsers join and keeps the whole
' result table in Session("EmpDT"). The paging, page-size, filter and sort handlers rebind from
' that table or re-query through fp_RefreshPage. Each rebind is followed by the same two calls:
' fp_AddCheckboxControl hooks the client onclick, then fp_BindGridCheckBox sets the ticks from
' IsWebSuiteUser. Saving reads the ticks on the visible page, deletes and inserts WebUsers rows,
' and recounts the licences into Session("IntAssignedUsers") and the three count textboxes.
' Selecting a row opens the password panel, whose save validates the input before writing the
' encrypted password.
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BQTimeLock2015Netx64
Partial Public Class UserManagement
    Inherits System.Web.UI.Page

    ' The control slot (ctlNN) of the grid's first row: the pager is ctl00 and the header ctl01 as
    ' this server's DataGrid numbers its items (one less than where ASP.NET's child table puts them).
    Private Const fi_FirstRowSlot As Short = 2

#Region " WebForm Designer Generated Code "

    ''' <summary>
    ''' Only the header row is handled. Its select-all checkbox gets an onclick that passes four
    ''' values to the client function selectAllChk: its own ClientID, the row checkbox ID, the grid
    ''' ID and the first row slot. These let the script build the same ctlNN names that the
    ''' server-side loops build.
    ''' </summary>
    Private Sub igridWebUsers_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles igridWebUsers.ItemDataBound
        If (e.Item.ItemType = System.Web.UI.WebControls.ListItemType.Header) Then

            ' FindControl is called once for the null test and twice more inside the Add call. A
            ' header without the select-all checkbox is skipped.
            If (Not e.Item.FindControl("chkSelectHeader") Is Nothing) Then
                CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID & "','ichkWebUsers','igridWebUsers'," & fi_FirstRowSlot & ");")
            End If


        End If
    End Sub

    ''' <summary>
    ''' Rebinds from the cached Session("EmpDT") table without querying again. The ticks are then
    ''' restored from that table, so ticks that were changed but not saved on the page being left
    ''' are not carried over. Any exception is swallowed, so a non-numeric licence textbox stops the
    ''' recount without any message.
    ''' </summary>
    Private Sub igridWebUsers_PageIndexChanged(source As Object, e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles igridWebUsers.PageIndexChanged
        Try
            igridWebUsers.CurrentPageIndex = e.NewPageIndex
            igridWebUsers.SelectedIndex = -1
            igridWebUsers.DataSource = CType(Session("EmpDT"), DataTable)
            igridWebUsers.DataBind()
            ' SelectedIndex is cleared both before and after DataBind, so a selection from the
            ' previous page does not carry over to the new one.
            igridWebUsers.SelectedIndex = -1
            fp_AddCheckboxControl(fi_FirstRowSlot)
            ' The data-table offset is the index of the new page times its size. For example, page
            ' index 2 with 10 rows per page starts reading at row 20.
            fp_BindGridCheckBox(CType(Session("EmpDT"), DataTable), igridWebUsers, "ichkWebUsers", "IsWebSuiteUser", igridWebUsers.CurrentPageIndex * igridWebUsers.PageSize, Me.Page, fi_FirstRowSlot, -1)
            ' Counts the -1 flags across the whole cached table, not only the visible page.
            itxtNoOfAssignedUsers.Text = CStr(CType(Session("EmpDT"), DataTable).Select("IsWebSuiteUser=-1").Length)

            'update the assigned user count 
            Session("IntAssignedUsers") = itxtNoOfAssignedUsers.Text
            ' Available equals licences minus assigned, both read back from the textboxes. For
            ' example, 10 - 7 gives 3.
            itxtNoOfAvailableLicense.Text = CStr(CDbl(itxtnoOfLicense.Text) - CDbl(itxtNoOfAssignedUsers.Text))

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The new page size applies from page 0. The assigned count is recomputed, but the
    ''' available-licence box and Session("IntAssignedUsers") are left as they were.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        ' when the number of rows changes, show the first page

        igridWebUsers.CurrentPageIndex = 0
        ' The dropdown values must be integers, or CInt throws. This handler has no Try block.
        igridWebUsers.PageSize = CInt(ddRows.SelectedValue)
        igridWebUsers.SelectedIndex = -1
        Dim dt As DataTable
        dt = CType(Session("EmpDT"), DataTable)
        igridWebUsers.DataSource = dt
        igridWebUsers.DataBind()
        igridWebUsers.SelectedIndex = -1
        fp_AddCheckboxControl(fi_FirstRowSlot)
        fp_BindGridCheckBox(dt, igridWebUsers, "ichkWebUsers", "IsWebSuiteUser", igridWebUsers.CurrentPageIndex * igridWebUsers.PageSize, Me.Page, fi_FirstRowSlot, -1)
        itxtNoOfAssignedUsers.Text = CStr(dt.Select("IsWebSuiteUser=-1").Length)

    End Sub

    ''' <summary>
    ''' Saving from the image button and from the link button both go through fp_UpdateWebUsers with
    ''' the same grid.
    ''' </summary>
    Private Sub ibtnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        fp_UpdateWebUsers(igridWebUsers)
    End Sub

    Private Sub ilnkbtnSave_Click(sender As Object, e As EventArgs) Handles ilnkbtnSave.Click
        fp_UpdateWebUsers(igridWebUsers)
    End Sub

    ''' <summary>
    ''' fp_RefreshPage already stores its table in Session("EmpDT"), so this assignment writes the
    ''' same object again.
    ''' </summary>
    Private Sub ibtnRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Session("EmpDT") = fp_RefreshPage()
    End Sub

    Private Sub ilnkbtnRefresh_Click(sender As Object, e As EventArgs) Handles ilnkbtnRefresh.Click
        Session("EmpDT") = fp_RefreshPage()
    End Sub

    ''' <summary>
    ''' Removing both session keys makes the next visit to the page rebuild the table and the
    ''' assigned count. The registered script then calls the client function LogoutNavigator(false).
    ''' </summary>
    Private Sub ibtnReturn_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Session.Remove("EmpDT")
        Session.Remove("IntAssignedUsers")
        Me.MaintainScrollPositionOnPostBack = False
        ' RegisterClientScriptBlock keeps only one block per type and key pair. This registration
        ' and the one in the link-button handler share the key "Alert Message".
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(UserManagement), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")
    End Sub

    Private Sub ilnkbtnReturn_Click(sender As Object, e As EventArgs) Handles ilnkbtnReturn.Click
        Session.Remove("EmpDT")
        Session.Remove("IntAssignedUsers")
        Me.MaintainScrollPositionOnPostBack = False
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(UserManagement), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")
    End Sub

    ''' <summary>
    ''' Changing the filter re-queries with the default sort, EmployeeID ASC, and returns the grid
    ''' to page 0.
    ''' </summary>
    Protected Sub ddShowList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddShowList.SelectedIndexChanged
        Session("EmpDT") = fp_RefreshPage()
    End Sub

    ''' <summary>
    ''' Selecting a row opens the password panel. The top panel and the grid are disabled so the
    ''' selection cannot change while the panel is open. Cancel, or a successful save, undoes this.
    ''' </summary>
    Private Sub igridWebUsers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles igridWebUsers.SelectedIndexChanged
        pnlTop.Enabled = False
        igridWebUsers.Enabled = False
        pnlMiddle.Style.Item("display") = "block"
    End Sub

    ''' <summary>
    ''' The sort direction flips only when the same column is clicked twice in a row. For example,
    ''' clicking LoginID gives "LoginID ASC", clicking it again gives "LoginID DESC", and clicking
    ''' EmpLName after that starts again at "EmpLName ASC".
    ''' </summary>
    Private Sub igridWebUsers_SortCommand(source As Object, e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles igridWebUsers.SortCommand
        Dim strStoreSortOrder As String = String.Empty
        ' On the first sort both session keys are empty, so the comparison fails and ascending
        ' order is chosen.
        If (Session("UMLastSortField") = e.SortExpression.ToString) Then
            If (Session("UMLastSortOrder") = "ASC") Then
                strStoreSortOrder = e.SortExpression.ToString() + " DESC"
                Session("UMLastSortOrder") = "DESC"
            Else
                strStoreSortOrder = e.SortExpression.ToString() + " ASC"
                Session("UMLastSortOrder") = "ASC"
            End If
        Else
            strStoreSortOrder = e.SortExpression.ToString() + " ASC"
            Session("UMLastSortOrder") = "ASC"
        End If

        ' The returned table is not used here because fp_RefreshPage itself stores it in
        ' Session("EmpDT").
        fp_RefreshPage(strStoreSortOrder)
        ' The last field is stored only after the refresh, so the comparison above always sees the
        ' previous click.
        Session("UMLastSortField") = e.SortExpression.ToString()
    End Sub

    ''' <summary>
    ''' Closes the password panel without saving, reversing what row selection did.
    ''' </summary>
    Private Sub btnCancelPassword_Click(sender As Object, e As EventArgs) Handles btnCancelPassword.Click
        pnlTop.Enabled = True
        igridWebUsers.Enabled = True
        pnlMiddle.Style.Item("display") = "none"
    End Sub

    ''' <summary>
    ''' When validation fails, the panel stays open and the grid stays disabled, so the user can try
    ''' again.
    ''' </summary>
    Private Sub btnSavePassword_Click(sender As Object, e As EventArgs) Handles btnSavePassword.Click
        If fp_ValidateNewPassword() Then
            lp_ChangePassword()
            pnlTop.Enabled = True
            igridWebUsers.Enabled = True
            pnlMiddle.Style.Item("display") = "none"
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request. Each failed check writes a message and ends the response, so nothing
    ''' below it runs.
    ''' </summary>
    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Session("ID") is expected to hold this session's ID. A mismatch, including an empty
        ' value after a timeout, is treated as an expired session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' The LITE product flavour is refused before any security setting is read.
        If TimeLockRegLic.gs_ProdFlavor = "LITE" Then
            Response.Write(gs_ProdFlavorPermissionMessage)
            Response.End()
        ElseIf ((Session("MainSecurity_COMPANY") = False) OrElse ((Session("gb_SecurityOn") = True) And (gf_GetSingleSecuritySetting(SecurityModuleID.Company, 0) = False OrElse gf_GetSingleSecuritySetting(SecurityModuleID.Company, 1) = False))) Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' Initial load only. Postbacks rely on view state and Session("EmpDT") instead.
        If Not Page.IsPostBack Then
            ' Must run before the two checkbox calls, because those calls read the grid items and
            ' the session table that it sets.
            fp_FillWebUserGrid()
            fp_AddCheckboxControl(fi_FirstRowSlot)
            fp_BindGridCheckBox(CType(Session("EmpDT"), DataTable), igridWebUsers, "ichkWebUsers", "IsWebSuiteUser", 0, Me.Page, fi_FirstRowSlot, -1)
            ' A missing session value shows 0.
            itxtnoOfLicense.Text = IIf(Session("gvi_NumOfPaidWebUsers") Is Nothing, 0, Session("gvi_NumOfPaidWebUsers"))
            ' Session("IntAssignedUsers") was just set by fp_FillWebUserGrid to the number of
            ' WebUsers rows for this product.
            itxtNoOfAssignedUsers.Text = IIf(Session("IntAssignedUsers") Is Nothing, 0, Session("IntAssignedUsers"))
            ' For example, 10 paid and 7 assigned gives 3. Missing values count as 0.
            itxtNoOfAvailableLicense.Text = CStr(CInt(IIf(Session("gvi_NumOfPaidWebUsers") Is Nothing, 0, Session("gvi_NumOfPaidWebUsers")) - IIf(Session("IntAssignedUsers") Is Nothing, 0, Session("IntAssignedUsers"))))
            fp_AddAttributesToControls()
            ' Items 1 and 2 of the filter list take their labels from the session's custom labels.
            ' The filter handlers treat indexes 0 to 3 as All, non-sub (IsSub <> -1), sub (IsSub =
            ' -1) and assigned.
            ddShowList.Items(1).Text = Session("gs_Employee_CusLabels_0") & " Only"
            ddShowList.Items(2).Text = Session("VNDRCustonLabel") & " Only"
            ' Reads GENERAL_STRONG_PWD, with "0" as its default. The result is kept in view state
            ' so that fp_ValidateNewPassword can read it on a later postback.
            ViewState("SetStrongPassword") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_STRONG_PWD", "0", False, ""))
        End If
    End Sub
    ''' <summary>
    ''' Points the help link at the manage_web_users topic through the client function DisplayHelp.
    ''' </summary>
    Private Sub fp_AddAttributesToControls()
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/manage_web_users.htm',true)")
    End Sub

    ''' <summary>
    ''' Builds one row per employee, excluding employees with IsSub = -1. The SQL and non-SQL
    ''' branches differ only in dialect.
    ''' </summary>
    Private Sub fp_FillWebUserGrid(Optional ByVal intCurrentPage As Short = 0)
        Dim dt As DataTable
        Dim sql As String = String.Empty
        Dim intAssignedUsers As Integer

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            sql = "SELECT Employee.EmployeeID, Max(Employee.EmpLName) AS EmpLName, Max(Employee.EmpFName) AS EmpFName, Max(Employee.LoginID) AS LoginID, "
            ' Because of the RIGHT JOIN, an employee with no WebUsers row gets one row with a null
            ' ProductID, which maps to 0. Taking the MIN of -1 and 0 across an employee's rows
            ' gives -1 when any of those rows matches the product code.
            sql = sql + "MIN(CASE WHEN WebUsers.ProductID = '" & Session("ProdCode") & "' THEN - 1 ELSE 0 END) AS IsWebSuiteUser "
            sql = sql + "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID "
            sql = sql + "WHERE Employee.IsSub <> -1  "
            sql = sql + "GROUP BY Employee.EmployeeID "

        Else
            sql = "SELECT Employee.EmployeeID, Max(Employee.EmpLName) AS EmpLName, Max(Employee.EmpFName) AS EmpFName, Max(Employee.LoginID) AS LoginID, "
            ' In this dialect, True compares below False. Min therefore returns True when any
            ' joined row carries the product code.
            sql = sql + "Min(IIf(WebUsers.ProductID='" & Session("ProdCode") & "',True,False)) AS IsWebSuiteUser "
            sql = sql + "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID "
            sql = sql + "WHERE Employee.IsSub <> -1  "
            sql = sql + "GROUP BY Employee.EmployeeID;"
        End If
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sql, intCurrentPage, 10, Session("MaximumRecords"), True)

        ' The assigned count is taken from WebUsers directly, not from the grid table, so it
        ' ignores the IsSub filter.
        sql = "SELECT COUNT(WebUsers.EmployeeID) FROM WebUsers WHERE (WebUsers.ProductID='" & Session("ProdCode") & "');"
        intAssignedUsers = CInt(gf_ExecuteQueryScalar(sql, CType(CType(Session("cnGlobal"), OleDbConnection), OleDbConnection), "Double"))
        Session("IntAssignedUsers") = intAssignedUsers

        igridWebUsers.DataSource = dt
        igridWebUsers.DataBind()
        ' Session.Add with an existing key replaces the value, so this works the same as setting
        ' the indexer.
        Session.Add("EmpDT", dt)
        dt = Nothing

    End Sub
    ''' <summary>
    ''' Adds a client onclick to each row checkbox by rebuilding its unique name,
    ''' igridWebUsers$ctlNN$ichkWebUsers, where NN starts at CtrlStartCount. Numbers below 10 are
    ''' zero-padded. For example, 3 rows give slots ctl02, ctl03, ctl04 and ctl05.
    ''' </summary>
    Private Sub fp_AddCheckboxControl(ByVal CtrlStartCount As Short)
        Dim chk As CheckBox
        Dim strCtrl As String
        Dim strCtrlCount As String = String.Empty
        Dim i As Integer
        Dim rowcount As Integer = igridWebUsers.Items.Count
        strCtrl = String.Empty
        ' The loop runs rowcount + 1 times. The final pass looks one slot past the last row and is
        ' skipped by the null check when no checkbox is found there.
        For i = 0 To rowcount

            If (i + CtrlStartCount < 10) Then
                strCtrlCount = "0" & CStr(i + CtrlStartCount)
            Else
                strCtrlCount = CStr(i + CtrlStartCount)
            End If
            strCtrl = "igridWebUsers" & "$ctl" & strCtrlCount & "$" & "ichkWebUsers"
            chk = CType(Me.Page.FindControl(strCtrl), CheckBox)
            If Not chk Is Nothing Then
                chk.Attributes.Add("onclick", "javascript:chkWebUser('" & chk.ClientID & "')")
            End If
        Next

    End Sub

    ''' <summary>
    ''' Processes only the rows on the visible grid page. Ticked rows become candidates for adding.
    ''' Unticked rows whose cached flag is -1 are deleted from WebUsers. Rows that are not already
    ''' present are inserted, unless the number to add exceeds the paid licences. Deletions are
    ''' executed before that licence check, so they stand even when the inserts are refused.
    ''' </summary>
    Private Sub fp_UpdateWebUsers(ByRef Grid As DataGrid)
        Dim strEmpToAdd() As String
        Dim strEmployeeID() As String
        Dim strEmpToRemove() As String
        Dim strLoginID() As String
        Dim strAddEmployeeID() As String
        Dim strAddLoginID() As String
        Dim intEmpSelected As Integer = 0
        Dim intEmpUnSelected As Integer = 0
        Dim intMaxEmptoEnable As Integer
        Dim strSql As String
        Dim nAssignedCount As Integer

        Dim item As DataGridItem
        Dim ichkWebUsers As CheckBox
        Dim strWebStatus As String


        intMaxEmptoEnable = CInt(Session("gvi_NumOfPaidWebUsers"))
        nAssignedCount = CInt(Session("IntAssignedUsers"))

        ' Every working array starts with room for each grid item. Counters then fill them from
        ' index 0, and ReDim Preserve cuts them to the used length.
        ReDim strEmpToAdd(Grid.Items.Count - 1)
        ReDim strEmployeeID(Grid.Items.Count - 1)
        ReDim strAddEmployeeID(Grid.Items.Count - 1)
        ReDim strEmpToRemove(Grid.Items.Count - 1)
        ReDim strAddLoginID(Grid.Items.Count - 1)
        ReDim strLoginID(Grid.Items.Count - 1)
        strSql = ""

        For Each item In Grid.Items
            ' Relies on the template layout: the checkbox is control 1 of cell 0, EmployeeID is
            ' cell 1, and LoginID is cell 4. Empty cells render as &nbsp;, which is stripped so an
            ' empty LoginID compares equal to "".
            ichkWebUsers = CType(item.Cells(0).Controls(1), CheckBox)
            ' Ticked rows keep EmployeeID and LoginID at the same index, so the two arrays stay
            ' paired for fp_SaveWebUsers.
            If (ichkWebUsers.Checked) Then
                strEmpToAdd(intEmpSelected) = item.Cells(1).Text
                strLoginID(intEmpSelected) = item.Cells(4).Text.Replace("&nbsp;", "")
                intEmpSelected = intEmpSelected + 1
            ElseIf (Not ichkWebUsers.Checked) Then
                strEmployeeID(intEmpUnSelected) = item.Cells(1).Text
                intEmpUnSelected = intEmpUnSelected + 1
            End If
        Next

        ' With no ticked rows, ReDim to -1 leaves zero-length arrays rather than Nothing, so later
        ' .Length reads still work.
        ReDim Preserve strEmpToAdd(intEmpSelected - 1)
        ReDim Preserve strLoginID(intEmpSelected - 1)
        ReDim Preserve strEmployeeID(intEmpUnSelected - 1)

        Dim dt, dt2 As DataTable
        Dim j1, k As Integer

        dt = CType(Session("EmpDT"), DataTable)  'get the complete datatable with checked fields

        ' An unticked ID is scheduled for removal only when the cached table marks that employee
        ' as -1. Unticked employees who were never assigned produce no DELETE. Each data row adds
        ' at most one entry because of Exit For.
        For Each dr As DataRow In dt.Rows
            For i As Integer = 0 To strEmployeeID.Length - 1
                If (strEmployeeID(i) = dr.Item("EmployeeID") And dr.Item("IsWebSuiteUser") = -1) Then
                    strEmpToRemove(j1) = strEmployeeID(i)
                    j1 = j1 + 1
                    Exit For
                End If
            Next
        Next
        ReDim Preserve strEmpToRemove(j1 - 1)


        ' The statement builds an IN list. The non-SQL dialect names a column after DELETE.
        If (UCase(Session("gs_DataProvider")) = "SQL") Then
            strSql = "DELETE FROM WebUsers WHERE ProductID='" & Session("ProdCode") & "' AND  EmployeeID IN ("
        Else
            strSql = "DELETE WebUsers.EmployeeID FROM WebUsers WHERE ProductID='" & Session("ProdCode") & "' AND  EmployeeID IN ("
        End If


        ' Exactly one ID gives "IN ('E1');". No IDs skips the DELETE entirely. More IDs are joined
        ' with commas, so E1 and E2 give "IN ('E1','E2')".
        If ((strEmpToRemove.Length = 1) And (strEmpToRemove.Length > 0)) Then
            strSql = strSql & "'" & fp_SqlText(strEmpToRemove(0)) & "');"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSql)
        ElseIf (strEmpToRemove.Length = 0) Then
        Else
            For k = 0 To strEmpToRemove.Length - 2
                strSql = strSql & "'" & fp_SqlText(strEmpToRemove(k)) & "',"
            Next
            strSql = strSql & "'" & fp_SqlText(strEmpToRemove(strEmpToRemove.Length - 1)) & "')"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSql)
        End If
        j1 = 0 : k = 0
        ' Re-reads the current assignments after the delete, so IDs removed above can be added
        ' again in the same save.
        strSql = "SELECT WebUsers.EmployeeID FROM WebUsers WHERE WebUsers.ProductID='" & Session("ProdCode") & "';"
        dt2 = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSql, 0, 10, Session("MaximumRecords"), True)
        Dim dr2() As DataRow
        If Not dt2 Is Nothing AndAlso dt2.Rows.Count <> 0 Then
            ' The Select condition does not depend on dr, so only the first inner pass matters. An
            ' ID is added when no WebUsers row for this product has that EmployeeID. The outer
            ' count k keeps EmployeeID and LoginID paired.
            For j1 = 0 To strEmpToAdd.Length - 1
                For Each dr As DataRow In dt2.Rows
                    strSql = "EmployeeID='" & fp_SqlText(strEmpToAdd(j1)) & "'"
                    dr2 = dt2.Select(strSql)
                    If dr2.Length = 0 Then
                        strAddEmployeeID(k) = strEmpToAdd(j1)
                        strAddLoginID(k) = strLoginID(j1)
                        k = k + 1
                        Exit For
                    End If
                Next
            Next
            ReDim Preserve strAddEmployeeID(k - 1)
            ReDim Preserve strAddLoginID(k - 1)
        Else
            ' When no assignment rows exist, every ticked employee is added.
            strAddEmployeeID = strEmpToAdd
            strAddLoginID = strLoginID
        End If

        'update the filter which is selected 
        If ddShowList.SelectedIndex <> 0 Then
            Session("EmpDT") = fp_RefreshPage()
        Else
            If (UCase(Session("gs_DataProvider")) = "SQL") Then
                strSql = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, "
                strSql = strSql & "(CASE WHEN WebUsers.ProductID = '" & Session("ProdCode") & "' THEN - 1 ELSE 0 END) AS IsWebSuiteUser "
                strSql = strSql & "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID "
                strSql = strSql & "WHERE (WebUsers.ProductID='" & Session("ProdCode") & "' OR WebUsers.ProductID IS NULL) "
                strSql = strSql & "ORDER BY Employee.EmployeeID "
            Else
                strSql = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, "
                strSql = strSql & "iif(WebUsers.ProductID='" & Session("ProdCode") & "',true,false) AS IsWebSuiteUser "
                strSql = strSql & "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID=Employee.EmployeeID "
                strSql = strSql & "WHERE  (WebUsers.ProductID='" & Session("ProdCode") & "' OR WebUsers.ProductID IS NULL);"
            End If
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSql, 0, 10, Session("MaximumRecords"), True)
            Session("EmpDT") = dt
        End If

        'set the number of assigned users 
        dt = CType(Session("EmpDT"), DataTable)
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            itxtNoOfAssignedUsers.Text = CStr(dt.Select("IsWebSuiteUser=-1").Length)
        Else
            itxtNoOfAssignedUsers.Text = CStr(0)
        End If

        'update the values for assigned and available users
        Session("IntAssignedUsers") = itxtNoOfAssignedUsers.Text
        itxtnoOfLicense.Text = Session("gvi_NumOfPaidWebUsers")
        ' For example, 10 paid and 6 assigned gives 4 available.
        itxtNoOfAvailableLicense.Text = CStr(CInt(Session("gvi_NumOfPaidWebUsers") - CInt(Session("IntAssignedUsers"))))
        Dim intAdded As String = "0"
        Dim strMsg As String
        If (Not strAddEmployeeID Is Nothing) Then
            intAdded = strAddEmployeeID.Length
        End If

        ' Only the additions are compared with the paid licences. For example, 5 paid and 7 to add
        ' gives -2, so the message is shown and the method exits before any insert.
        If CInt(Session("gvi_NumOfPaidWebUsers")) - CInt(intAdded) < 0 Then
            strMsg = ""
            strMsg = " Number of purchased licenses = " & Session("gvi_NumOfPaidWebUsers") & "\n"
            ' The message reports Session("giBQWebUsers"), not a count computed in this method.
            strMsg = strMsg + " Number of Employees marked as Web Users = " & System.Web.HttpContext.Current.Session("giBQWebUsers") & "" + "\n"
            strMsg = strMsg + " If you like to purchase additional licenses, please call \n"
            strMsg = strMsg + " Fabrikam Sales department at 555-0100."
            Alert.Show(strMsg, "", False, "", Me.Page.Title)
            Exit Sub
        End If

        ' Each ID is inserted, and the page is then refreshed with the current filter.
        fp_SaveWebUsers(strAddEmployeeID, strAddLoginID)
        strEmpToAdd = Nothing : strAddEmployeeID = Nothing
        strEmployeeID = Nothing : strEmpToRemove = Nothing
        strSql = Nothing
        ichkWebUsers = Nothing
        dt = Nothing : dr2 = Nothing
        ' After saving, the total WebUsers count for this product is checked against the paid
        ' licences. Any non-empty warning is shown.
        strWebStatus = CStr(ff_GetWebSuiteLicenseStatus())
        If Not strWebStatus = "" Then
            Alert.Show(strWebStatus, "", False, "", Me.Page.Title)
        End If
        WriteToEventLogFile(Session("gs_UserID").ToString, "Settings", "Modify", "User Management")
    End Sub

    ''' <summary>
    ''' Inserts one WebUsers row per EmployeeID, stamping the product code, the client IP from
    ''' session and the current UTC time. After the loop it recounts assignments from the database
    ''' and rebinds the grid through fp_RefreshPage. An empty array skips the inserts, but the
    ''' recount and refresh still run.
    ''' </summary>
    Private Sub fp_SaveWebUsers(ByRef strEmpToAdd() As String, ByRef strEmpLoginIDToAdd() As String)
        Dim strSql As String = ""
        Dim strLoginID As String
        Dim i As Integer
        Dim dt As DataTable

        For i = 0 To strEmpToAdd.Length - 1
            If (HttpContext.Current.Session("gs_DataProvider") = "SQL") Then
                strSql = "INSERT INTO WebUsers (EmployeeID,Misc1,Misc2,LastUpdated,ProductID)"
                strSql += " VALUES('" & fp_SqlText(strEmpToAdd(i)) & "','" & Session("ProdCode") & "', '" & fp_SqlText(HttpContext.Current.Session("gs_ClientIPAddress")) & "','" & MakeUSDATE(Date.UtcNow, True) & "','" & Session("ProdCode") & "');"
            Else
                strSql = "INSERT INTO WebUsers (EmployeeID,Misc1,Misc2,LastUpdated,ProductID)"
                strSql += " VALUES('" & fp_SqlText(strEmpToAdd(i)) & "','" & Session("ProdCode") & "', '" & fp_SqlText(HttpContext.Current.Session("gs_ClientIPAddress")) & "',#" & MakeUSDATE(Date.UtcNow, True) & "#,'" & Session("ProdCode") & "');"
            End If

            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSql)
            ' These per-row counter updates are overwritten by the recount after the loop.
            itxtNoOfAssignedUsers.Text = CStr(CType(Session("EmpDT"), DataTable).Select("IsWebSuiteUser=-1").Length)
            Session("IntAssignedUsers") = CDbl(itxtNoOfAssignedUsers.Text) + 1
            itxtNoOfAvailableLicense.Text = CStr(CDbl(itxtnoOfLicense.Text) - CDbl(itxtNoOfAssignedUsers.Text))
            ' An employee being added without a LoginID gets one from gf_ValidateID, built from
            ' the EmployeeID with a width of 50. That value is written to Employee.
            If (strEmpLoginIDToAdd(i) = "") Then
                strLoginID = gf_ValidateID("Employee", "LoginID", 50, strEmpToAdd(i) & "", CType(Session("cnGlobal"), OleDbConnection), False, "")
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE Employee SET LoginID = '" & fp_SqlText(strLoginID) & "' WHERE EmployeeID='" & fp_SqlText(strEmpToAdd(i)) & "';")
            End If

        Next
        ' Reads every employee with either this product's WebUsers row or no WebUsers row. This is
        ' used only to recount the assignments below.
        If (UCase(Session("gs_DataProvider")) = "SQL") Then
            strSql = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, "
            strSql = strSql & "(CASE WHEN WebUsers.ProductID = '" & Session("ProdCode") & "' THEN - 1 ELSE 0 END) AS IsWebSuiteUser "
            strSql = strSql & "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID "
            strSql = strSql & "WHERE (WebUsers.ProductID='" & Session("ProdCode") & "' OR WebUsers.ProductID IS NULL) "
            strSql = strSql & "ORDER BY Employee.EmployeeID "
        Else
            strSql = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, "
            strSql = strSql & "iif(WebUsers.ProductID='" & Session("ProdCode") & "',true,false) AS IsWebSuiteUser "
            strSql = strSql & "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID=Employee.EmployeeID "
            strSql = strSql & "WHERE  (WebUsers.ProductID='" & Session("ProdCode") & "' OR WebUsers.ProductID IS NULL);"
        End If


        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSql, 0, 15, Session("MaximumRecords"), True)

        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            itxtNoOfAssignedUsers.Text = CStr(dt.Select("IsWebSuiteUser=-1").Length)
        Else
            itxtNoOfAssignedUsers.Text = CStr(0)
        End If


        'update the values for assigned and available users
        Session("IntAssignedUsers") = itxtNoOfAssignedUsers.Text.Trim
        itxtnoOfLicense.Text = Session("gvi_NumOfPaidWebUsers")
        itxtNoOfAvailableLicense.Text = CStr(CInt(Session("gvi_NumOfPaidWebUsers") - Session("IntAssignedUsers")))

        ' Rebinds the grid and stores the result in Session("EmpDT"), using the filter still
        ' selected in ddShowList.
        fp_RefreshPage()


    End Sub

    ''' <summary>
    ''' Re-queries employees for the selected filter and sort, caches the table, rebinds from page 0
    ''' and restores the checkbox ticks.
    ''' </summary>
    Private Function fp_RefreshPage(Optional ByVal strSortOrder As String = "EmployeeID ASC") As DataTable
        Dim sql As String = String.Empty
        Dim dt As DataTable = Nothing
        Dim strOrderCriteria As String = String.Empty

        ' Page 0 and the dropdown page size are set before binding, so the checkbox offset below
        ' is always 0.
        igridWebUsers.CurrentPageIndex = 0
        igridWebUsers.PageSize = CInt(ddRows.SelectedValue)
        igridWebUsers.SelectedIndex = -1

        ' Splits the sort argument at its last space. "EmpLName DESC" gives field EmpLName and
        ' direction DESC. "LoginID" alone has no space and keeps ASC. "EmpFName UP" falls back to
        ' ASC.
        Dim strSortField As String = (strSortOrder & "").Trim()
        Dim strSortDirection As String = "ASC"
        Dim intSortPos As Integer = strSortField.LastIndexOf(" "c)
        If intSortPos > 0 Then
            strSortDirection = strSortField.Substring(intSortPos + 1).Trim().ToUpperInvariant()
            strSortField = strSortField.Substring(0, intSortPos).Trim()
        End If
        If strSortDirection <> "ASC" AndAlso strSortDirection <> "DESC" Then
            strSortDirection = "ASC"
        End If

        ' The field is matched against a fixed list, so only known column names and ASC or DESC
        ' reach the ORDER BY. Sorting on IsWebSuiteUser orders by WebUsers.ProductID, which is
        ' null for unassigned employees. Any other name sorts by EmployeeID.
        Select Case strSortField.ToUpperInvariant()
            Case "ISWEBSUITEUSER"
                strOrderCriteria = "ORDER BY WebUsers.ProductID " + strSortDirection
            Case "EMPLNAME"
                strOrderCriteria = "ORDER BY Employee.EmpLName " + strSortDirection
            Case "EMPFNAME"
                strOrderCriteria = "ORDER BY Employee.EmpFName " + strSortDirection
            Case "LOGINID"
                strOrderCriteria = "ORDER BY Employee.LoginID " + strSortDirection
            Case Else
                strOrderCriteria = "ORDER BY Employee.EmployeeID " + strSortDirection
        End Select

        ' Filter 3 keeps only employees with a WebUsers row for this product.
        If ddShowList.SelectedIndex = 3 Then
            If (UCase(Session("gs_DataProvider")) = "SQL") Then
                sql = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, "
                sql = sql & "(CASE WHEN WebUsers.ProductID = '" & Session("ProdCode") & "' THEN - 1 ELSE 0 END) AS IsWebSuiteUser "
                sql = sql & "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID "
                sql = sql & "WHERE WebUsers.ProductID = '" & Session("ProdCode") & "'" & strOrderCriteria
            Else
                sql = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, "
                sql = sql & "iif(WebUsers.ProductID='" & Session("ProdCode") & "',true,false) AS IsWebSuiteUser "
                sql = sql & "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID=Employee.EmployeeID "
                sql = sql & "WHERE WebUsers.ProductID='" & Session("ProdCode") & "'" & strOrderCriteria
            End If
        ElseIf (ddShowList.SelectedIndex = 2) Then
            If (UCase(Session("gs_DataProvider")) = "SQL") Then
                sql = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, "
                sql = sql & "(CASE WHEN WebUsers.ProductID = '" & Session("ProdCode") & "' THEN - 1 ELSE 0 END) AS IsWebSuiteUser "
                sql = sql & "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID "
                sql = sql & "WHERE  (WebUsers.ProductID='" & Session("ProdCode") & "' OR WebUsers.Misc1 IS NULL) AND Employee.IsSub = -1 " & strOrderCriteria

            Else
                sql = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, "
                sql = sql & "iif(WebUsers.ProductID='" & Session("ProdCode") & "',true,false) AS IsWebSuiteUser "
                sql = sql & "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID=Employee.EmployeeID "
                sql = sql & "WHERE  (WebUsers.ProductID='" & Session("ProdCode") & "' OR WebUsers.Misc1 IS NULL) AND Employee.IsSub = -1 " & strOrderCriteria

            End If
        ElseIf (ddShowList.SelectedIndex = 1) Then

            If (UCase(Session("gs_DataProvider")) = "SQL") Then
                sql = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, "
                sql = sql & "(CASE WHEN WebUsers.ProductID = '" & Session("ProdCode") & "' THEN - 1 ELSE 0 END) AS IsWebSuiteUser "
                sql = sql & "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID "
                sql = sql & "WHERE  (WebUsers.ProductID='" & Session("ProdCode") & "' OR WebUsers.ProductID IS NULL) AND Employee.IsSub <> -1 " & strOrderCriteria
            Else
                sql = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, "
                sql = sql & "iif(WebUsers.ProductID='" & Session("ProdCode") & "',true,false) AS IsWebSuiteUser "
                sql = sql & "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID=Employee.EmployeeID "
                sql = sql & "WHERE  (WebUsers.ProductID='" & Session("ProdCode") & "' OR WebUsers.ProductID IS NULL) AND Employee.IsSub <> -1 " & strOrderCriteria
            End If
        ElseIf (ddShowList.SelectedIndex = 0) Then

            If (UCase(Session("gs_DataProvider")) = "SQL") Then
                sql = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, "
                sql = sql & "(CASE WHEN WebUsers.ProductID = '" & Session("ProdCode") & "' THEN - 1 ELSE 0 END) AS IsWebSuiteUser "
                sql = sql & "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID "
                sql = sql & "WHERE  (WebUsers.ProductID='" & Session("ProdCode") & "' OR WebUsers.ProductID IS NULL) " & strOrderCriteria
            Else
                sql = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, "
                sql = sql & "iif(WebUsers.ProductID='" & Session("ProdCode") & "',true,false) AS IsWebSuiteUser "
                sql = sql & "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID=Employee.EmployeeID "
                sql = sql & "WHERE  (WebUsers.ProductID='" & Session("ProdCode") & "' OR WebUsers.ProductID IS NULL) " & strOrderCriteria
            End If

        End If
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sql, 0, 10, Session("MaximumRecords"), True)
        Session("EmpDT") = dt
        igridWebUsers.DataSource = dt
        igridWebUsers.DataBind()
        igridWebUsers.SelectedIndex = -1
        fp_AddCheckboxControl(fi_FirstRowSlot)
        fp_BindGridCheckBox(dt, igridWebUsers, "ichkWebUsers", "IsWebSuiteUser", igridWebUsers.CurrentPageIndex * igridWebUsers.PageSize, Me.Page, fi_FirstRowSlot, -1)
        ' Counts the -1 flags in the filtered table.
        itxtNoOfAssignedUsers.Text = CStr(dt.Select("IsWebSuiteUser=-1").Length)
        itxtnoOfLicense.Text = Session("gvi_NumOfPaidWebUsers")
        ' Uses the session's assigned count, which this function does not update. It can therefore
        ' differ from the textbox value set just above.
        itxtNoOfAvailableLicense.Text = CStr(CInt(Session("gvi_NumOfPaidWebUsers") - Session("IntAssignedUsers")))
        Return dt

    End Function
    ''' <summary>
    ''' Gives the three licence textboxes the same fixed width of 70px.
    ''' </summary>
    Private Sub fp_SetControlSize()
        itxtNoOfAssignedUsers.Style.Add("width", "70px")
        itxtNoOfAvailableLicense.Style.Add("width", "70px")
        itxtnoOfLicense.Style.Add("width", "70px")
    End Sub
    ''' <summary>
    ''' Clears the page's session cache, then redirects to Default.aspx, which ends the current
    ''' response.
    ''' </summary>
    Private Sub fp_NavigateToHome()

        Session.Remove("EmpDT")
        Session.Remove("IntAssignedUsers")
        Me.MaintainScrollPositionOnPostBack = False
        Response.Redirect("Default.aspx")

    End Sub

    ''' <summary>
    ''' Sets each visible row checkbox from one column of the data table, starting at data row
    ''' intRowNo and at control slot CtrlStartCount. For example, offset 20 with 10 items reads rows
    ''' 20 to 29 into slots ctl02 to ctl11. DBNull and 0 clear the tick, a value equal to ColVal
    ''' sets it, and any other value leaves it unchanged. Any error, such as a row index past the
    ''' table's end, is swallowed.
    ''' </summary>
    Sub fp_BindGridCheckBox(ByVal _Datatable As DataTable, ByRef gridName As DataGrid, ByVal chkBoxName As String, _
 ByVal column_name As String, ByVal intRowNo As Short, ByVal CurrentPAGE As Page, ByVal CtrlStartCount As Short, ByVal ColVal As String)
        Try
            Dim intCount As Integer = _Datatable.Rows.Count
            ''For All items in the DataGrid
            Dim strCtrl As String = String.Empty
            Dim ichkSelectAll As CheckBox
            Dim objColumnValue As Object
            Dim intCtr As Integer
            With CurrentPAGE
                Dim intRowsInPage As Integer
                Dim strCtrlCount As String = String.Empty

                ' The data row index and the control slot advance together, one row per grid item.
                For intRowsInPage = intRowNo To (intRowNo + gridName.Items.Count - 1)

                    If (intCtr + CtrlStartCount < 10) Then
                        strCtrlCount = "0" & CStr(intCtr + CtrlStartCount)
                    Else
                        strCtrlCount = CStr(intCtr + CtrlStartCount)
                    End If

                    strCtrl = gridName.ID & "$ctl" & strCtrlCount & "$" & chkBoxName
                    ichkSelectAll = CType(.FindControl(strCtrl), CheckBox)
                    objColumnValue = _Datatable.Rows(intRowsInPage).Item(column_name)

                    If (IsDBNull(objColumnValue) OrElse objColumnValue = 0) Then
                        If Not ichkSelectAll Is Nothing Then ichkSelectAll.Checked = False
                    Else
                        If (objColumnValue = ColVal) Then
                            If Not ichkSelectAll Is Nothing Then ichkSelectAll.Checked = True
                        End If
                    End If
                    intCtr = intCtr + 1
                Next
            End With
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs three checks in order and returns False after alerting on the first failure: the
    ''' password is not blank after trimming, the two entries match exactly, and, when strong
    ''' passwords are required, the hidden field hdnPasswordStrengthResult reads STRONG, ignoring
    ''' case.
    ''' </summary>
    Private Function fp_ValidateNewPassword() As Boolean
        If txtNewPwd.Text.Trim = "" Then
            Alert.Show("Password cannot be blank. Please enter a valid password.", "", False, "", Me.Page.Title)
            txtNewPwd.Focus()
            Return False
        End If

        ' The comparison uses the untrimmed text, so a trailing space in only one box counts as a
        ' mismatch.
        If txtNewPwd.Text <> txtConfirmPwd.Text Then
            Alert.Show("The 'New Password' and 'Confirm New Password' values are not matching.", "", False, "", Me.Page.Title)
            txtNewPwd.Text = ""
            txtConfirmPwd.Text = ""
            txtNewPwd.Focus()
            Return False
        End If
        ' Check Strong password settings
        If Not (ViewState("SetStrongPassword") Is Nothing) AndAlso ViewState("SetStrongPassword") = True Then
            If hdnPasswordStrengthResult.Value.ToUpper() <> "STRONG" Then
                Alert.Show("Your have entered a password that does not follow the strong password guidelines. Please try again.", "", False, "", Me.Page.Title)
                txtNewPwd.Text = ""
                txtConfirmPwd.Text = ""
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Targets the selected row by EmployeeID (cell 1). SelectedItem must be set, which only row
    ''' selection does.
    ''' </summary>
    Private Sub lp_ChangePassword()
        Dim strSql As String = ""
        Dim strpassword As String
        Dim strPwd As String = ""
        Dim strSettings As String
        Dim posn, lenstr As Integer
        Dim strTemp As String = ""
        Dim strEmpId As String = ""

        ' This is read before the Try, so a missing selection throws here instead of going to
        ' gp_ExceptionHandler.
        strEmpId = igridWebUsers.SelectedItem.Cells(1).Text

        Try
            strPwd = gf_GetSecuritySettings(0, strEmpId, CType(Session("cnGlobal"), OleDbConnection), False, False)
            ' The stored settings keep everything from the first "|" onward, including the pipe.
            ' For example, "abc|x|y" keeps "|x|y", and the new value becomes the encrypted
            ' password followed by "|x|y". Without a pipe, the new value is the encrypted password
            ' alone.
            If strPwd.Trim <> "" Then
                posn = strPwd.IndexOf("|")
                If posn <> -1 Then
                    lenstr = strPwd.Length - posn
                    strTemp = strPwd.Substring(posn, lenstr)
                Else
                    strTemp = ""
                End If
            Else
                strTemp = ""
            End If
            strpassword = DoEncrypt(txtNewPwd.Text)

            strSettings = strpassword & strTemp
            strSql = "UPDATE SecurityTable SET Settings='" & fp_SqlText(strSettings) & "' WHERE ModuleID=0 AND EmployeeID='" & fp_SqlText(strEmpId) & "';"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSql)

            If (UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL") Then
                ' LastModifiedOn is stamped with UTC time. The SQL provider quotes the date, and
                ' the other provider uses # delimiters.
                strSql = "UPDATE Employee SET LastModifiedOn='" + MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) + "' WHERE EmployeeID='" & fp_SqlText(strEmpId) & "'"
            Else
                strSql = "UPDATE Employee SET LastModifiedOn=#" + MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) + "# WHERE EmployeeID='" & fp_SqlText(strEmpId) & "'"
            End If
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSql)
            Alert.Show("Password changed successfully.", "", False, "", Me.Page.Title)
            WriteToEventLogFile(Session("gs_UserID").ToString, "Settings", "Modify", "Password Change")
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns a warning when the number of WebUsers rows for this product exceeds the paid
    ''' licences outside evaluation mode, and an empty string otherwise. The caller converts the
    ''' result with CStr.
    ''' </summary>
    Private Function ff_GetWebSuiteLicenseStatus()
        Dim strFinalWarning As String
        Dim strSql As String
        Dim intCurrentWebUsers As Integer

        strSql = ""
        strFinalWarning = ""
        strSql = "SELECT COUNT(WebUsers.EmployeeID) FROM WebUsers WHERE (WebUsers.ProductID='" & Session("ProdCode") & "');"
        intCurrentWebUsers = CInt(gf_ExecuteQueryScalar(strSql, CType(CType(Session("cnGlobal"), OleDbConnection), OleDbConnection), "Double"))
        If (intCurrentWebUsers > HttpContext.Current.Session("gvi_NumOfPaidWebUsers") And HttpContext.Current.Session("InEvalMode") = False) Then
            strFinalWarning = " Number of purchased licenses = " & CStr(HttpContext.Current.Session("gvi_NumOfPaidWebUsers")) & "\n"
            strFinalWarning = strFinalWarning & " Number of Employees marked as Web Users in your company data file = " & intCurrentWebUsers & "\n\n"
            strFinalWarning = strFinalWarning & " If you like to purchase additional licenses, please contact \n"
            strFinalWarning = strFinalWarning & " Fabrikam Sales department at 555-0100 or sales@fabrikam.example .  \n"
        End If
        Return strFinalWarning
    End Function

    ''' <summary>
    ''' For example, O'Neil becomes O''Neil. Nothing concatenated with "" yields an empty string.
    ''' </summary>
    Private Function fp_SqlText(ByVal value As Object) As String
        ' doubles single quotes so a value can stand inside a quoted SQL literal
        Return Replace(CStr(value) & "", "'", "''")
    End Function
End Class
