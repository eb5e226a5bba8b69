' Builds per-project comparison figures and a manager filter for a project list page, and binds a
' paged grid of to-do items linked to projects. fp_ComparisonDataTable picks one of three
' aggregate queries by the name in Session("comp_table") and writes it in IIF or CASE syntax
' depending on Session("gs_DataProvider"). The result lands in fdt_ProjectFlags, which
' fp_CopyprofitTOTempTable matches to project rows by ID. fp_GetManagers_filters always runs the
' comparison first. It then gathers the checked managers from gridEmployee into
' Session("PROJECTMANAGERS_filters") before it repopulates the project grid. BindGrids counts and
' fetches one page of to-do rows, and gridToDoLists_ItemDataBound turns priority codes into text
' and makes project cells clickable.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web
Imports System.Web.UI.WebControls
#End Region


Partial Public Class ProjectCenter_frmProjectCenterListView
  Inherits BasePage

#Region "Page Event handlers"
  ''' <summary>
  ''' p1 chooses the metric: "Profit", "Budget" or "Contract". Each branch returns one row per
  ''' project, with the project ID in column ID and the figure in a Profit/PROFIT column.
  ''' </summary>
  Private Sub fp_ComparisonDataTable(ByVal p1 As String)

    Dim ls_SQLProjects As String

    Try
      If p1 = "Profit" Then
        If Session("gs_DataProvider").ToUpper = "JET" Then
          ' Billable revenue minus cost. Rows with DataTbl 'EL' bill at cost plus markup. For
          ' example, 2 hours at cost rate 50 with a 10% markup gives 100 + 10 = 110 revenue,
          ' against 100 cost, so the profit is 10. Other rows bill at TEHours*TEBillRate*WUD and
          ' cost aHours*TECostRate. Rows with TEBill = 0 add no revenue but still add cost.
          ls_SQLProjects += "SELECT MAX(Project.ProjectID) AS ID,SUM(IIF(TimeExpense.TEBill <> 0,IIF(TimeExpense.DataTbl='EL',(TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100),(TEHours*TEBillRate*WUD)),0)) - SUM(IIF(TimeExpense.DataTbl='EL',(TEHours*TECostRate),aHours*TECostRate)) AS Profit "
        Else
          ls_SQLProjects += "SELECT MAX(Project.ProjectID) AS ID,SUM(CASE  WHEN TimeExpense.TEBill <>  0 THEN CASE  WHEN TimeExpense.DataTbl='EL'THEN  (TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100) ELSE (TEHours*TEBillRate*WUD) END ELSE 0 END)- SUM(CASE  WHEN TimeExpense.DataTbl='EL' THEN (TEHours*TECostRate) ELSE (aHours*TECostRate) END) AS Profit "
        End If
        ls_SQLProjects += "FROM TimeExpense INNER JOIN Project ON Project.ProjectID=TimeExpense.ProjectID "


        ' The grid's filter is appended as is, so it must carry its own WHERE keyword; the
        ' Contract branch relies on this when it appends AND. [ProjectID] is rewritten to the
        ' qualified column so it is unambiguous in the join, and only Jet keeps the brackets.
        If fs_GridWhereClause IsNot Nothing Then
          ls_SQLProjects += fs_GridWhereClause.Replace("[ProjectID]", IIf(Session("gs_DataProvider").ToUpper = "JET", "[Project.ProjectID]", "Project.ProjectID")) & " "

        End If

        ls_SQLProjects += "GROUP BY Project.ProjectID "


      ElseIf p1 = "Budget" Then
        If Session("gs_DataProvider").ToUpper = "JET" Then
          ' Remaining budget is total budget minus total spent, or 0 when no budget is set. For
          ' example, 1000 service plus 200 expense budget, against 700 plus 100 spent, gives 1200
          ' - 800 = 400.
          ls_SQLProjects = "SELECT MAX(p.ID) AS ID, IIF(SUM(p.BudgetService)+SUM(p.BudgetExpense)> 0,(SUM(p.BudgetService)+SUM(p.BudgetExpense))- (SUM(p.SpentService)+SUM(p.SpentExpense)),0) AS [PROFIT] FROM "
        Else
          ls_SQLProjects = "SELECT MAX(p.ID) AS ID, CASE WHEN SUM(p.BudgetService)+SUM(p.BudgetExpense) > 0 THEN (SUM(p.BudgetService)+SUM(p.BudgetExpense))- (SUM(p.SpentService)+SUM(p.SpentExpense)) ELSE 0 END AS [PROFIT] FROM "
        End If

        ' Each UNION ALL half fills zeros for the other half's columns. The outer SUMs then merge
        ' one service row and one expense row per project into a single figure.
        ls_SQLProjects += "(SELECT MAX(Project.ProjectID) AS ID,SUM(BudgetComparisonByActivity.BudgetedAmount) AS BudgetService,0 AS BudgetExpense,SUM(BudgetComparisonByActivity.SpentAmount) AS SpentService,0 AS SpentExpense FROM Project LEFT JOIN BudgetComparisonByActivity ON Project.ProjectID=BudgetComparisonByActivity.ProjectID "

        If fs_GridWhereClause IsNot Nothing Then
          ls_SQLProjects += fs_GridWhereClause.Replace("[ProjectID]", IIf(Session("gs_DataProvider").ToUpper = "JET", "[Project.ProjectID]", "Project.ProjectID")) & " "
        End If

        ls_SQLProjects += "GROUP BY Project.ProjectID "

        ls_SQLProjects += "UNION ALL "

        ls_SQLProjects += "SELECT MAX(Project.ProjectID) AS ID,0 AS BudgetService,SUM(BudgetComparisonByExpense.BudgetedAmount) AS BudgetExpense,0 AS SpentService,SUM(BudgetComparisonByExpense.SpentAmount) AS SpentExpense FROM Project LEFT JOIN BudgetComparisonByExpense ON Project.ProjectID=BudgetComparisonByExpense.ProjectID "

        ' The filter is repeated here because each half is grouped on its own. Leaving it out
        ' would let unfiltered expense rows into the union.
        If fs_GridWhereClause IsNot Nothing Then
          ls_SQLProjects += fs_GridWhereClause.Replace("[ProjectID]", IIf(Session("gs_DataProvider").ToUpper = "JET", "[Project.ProjectID]", "Project.ProjectID")) & " "
        End If

        ls_SQLProjects += "GROUP BY Project.ProjectID) p "

        ls_SQLProjects += "GROUP BY p.ID "

      ElseIf p1 = "Contract" Then

        If Session("gs_DataProvider").ToUpper = "JET" Then
          ' Contract amount minus work done. 'TE' rows are valued at bill rate and all other rows
          ' at cost rate. For example, 5000 contract minus 10h×80 and 4h×50 gives 5000 - 1000 =
          ' 4000. A project with no contract amount shows 0.
          ls_SQLProjects = "SELECT MAX(Project.ProjectID) AS [ID],IIF(MAX(Project.ProjectConAmt) > 0,(MAX(Project.ProjectConAmt) - SUM(IIF(DataTbl='TE',TEHours*TEBillRate,TEHours*TECostRate))),0) AS [PROFIT] "
        Else
          ls_SQLProjects = "SELECT MAX(Project.ProjectID) AS [ID],CASE WHEN MAX(Project.ProjectConAmt) > 0 THEN (MAX(Project.ProjectConAmt) - SUM(CASE WHEN DataTbl='TE' THEN TEHours*TEBillRate ELSE TEHours*TECostRate END)) ELSE 0 END AS [PROFIT] "
        End If

        ls_SQLProjects += "FROM PROJECT LEFT JOIN TimeExpense ON Project.ProjectID=TimeExpense.ProjectID "


        If fs_GridWhereClause IsNot Nothing Then
          ls_SQLProjects += fs_GridWhereClause.Replace("[ProjectID]", IIf(Session("gs_DataProvider").ToUpper = "JET", "[Project.ProjectID]", "Project.ProjectID")) & " "

          ' Extra-work rows are excluded from the spent total. AND is used here because the grid
          ' filter already opened the WHERE clause.
          ls_SQLProjects += " AND TimeExpense.TEXtraWork=0 "
        Else
          ls_SQLProjects += "WHERE TimeExpense.TEXtraWork=0 "
        End If

        ls_SQLProjects += "GROUP BY Project.ProjectID"

      End If

      ' The result is paged with the project grid's page index and row count. A failed query
      ' leaves fdt_ProjectFlags Nothing; other failures are reported and leave it as it was.
      fdt_ProjectFlags = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQLProjects, gridProject.CurrentPageIndex, CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)

    Catch ex As Exception
      gp_ExceptionHandler(ex, False, "")
    End Try

  End Sub
  ''' <summary>
  ''' Adds a Profit column to pdt and copies each matching value by comparing every row with every
  ''' comparison row. Project rows with no match keep a null Profit. pdt must not already have a
  ''' Profit column, because adding a duplicate column name throws.
  ''' </summary>
  Private Sub fp_CopyprofitTOTempTable(ByVal pdt As DataTable)

    'Copy the Profit data from Temp table
    pdt.Columns.Add("Profit", Type.GetType(" System.Decimal"))
    If fdt_ProjectFlags IsNot Nothing Then
      For I As Integer = 0 To pdt.Rows.Count - 1
        For J As Integer = 0 To fdt_ProjectFlags.Rows.Count - 1

          If pdt.Rows(I)("ProjectID") = fdt_ProjectFlags.Rows(J)("ID") Then
            'set the profit based on the project id
            pdt.Rows(I)("Profit") = fdt_ProjectFlags.Rows(J)("Profit")
          End If

        Next
      Next
      ' The session copy is saved only when comparison data exists. If it does not,
      ' Session("TempTableprofit") keeps whatever it held before.
      Session("TempTableprofit") = pdt
    End If
    ' Clears only this method's own reference; the caller's table is untouched.
    pdt = Nothing
  End Sub
  Private Sub fp_populateManagerfilter()

    Dim ls_SQLQry As String = ""

    Dim lda_EmpMgrInfo As OleDbDataAdapter = Nothing

    Try

      ' Returns one row per employee who manages at least one project: the ID, a Sel flag of 0, a
      ' display name and the project count. MAX only satisfies GROUP BY, since each group holds
      ' one employee.
      ls_SQLQry = "SELECT MAX(Employee.EmployeeID)  as ID,0 As Sel,"
      If Session("gs_DataProvider").ToUpper = "JET" Then
        ' A name is built from whichever parts are present. For example, "Ann", "B", "Lee" gives
        ' "Ann B.Lee", and with no middle initial it gives "Ann Lee".
        ls_SQLQry += "MAX(IIF(EmpFName IS NOT NULL,EmpFName + ' ','') + IIF(EmpMI IS NOT NULL,EmpMI + '.','')+ IIF(EmpLName IS NOT NULL,EmpLName ,'')) AS [Manager Name],"
      Else
        ls_SQLQry += "MAX(CASE WHEN EmpFName IS NOT NULL THEN EmpFName + ' ' ELSE '' END + CASE WHEN EmpMI IS NOT NULL THEN EmpMI + '.' ELSE '' END+ CASE WHEN EmpLName IS NOT NULL THEN EmpLName ELSE ''END) AS [Manager Name],"
      End If
      ls_SQLQry += "COUNT(*) AS [Projects] "
      ls_SQLQry += "FROM Employee INNER JOIN Project ON Employee.EmployeeID=Project.EmployeeID GROUP BY Employee.EmployeeID ORDER BY Employee.EmployeeID;"


      'this data adapter will be used to fill the dataset
      lda_EmpMgrInfo = New OleDbDataAdapter(ls_SQLQry, CType(Session("cnGlobal"), OleDbConnection))
      ' Existing rows are cleared so that a repeated Fill does not append duplicate managers.
      If Not fds_EmpMgr.Tables("EmployeeMgr") Is Nothing Then
        fds_EmpMgr.Tables("EmployeeMgr").Rows.Clear()
      End If
      lda_EmpMgrInfo.Fill(fds_EmpMgr, "EmployeeMgr")

      'Populating the data in datagrid
      If fds_EmpMgr.Tables("EmployeeMgr").Rows.Count > 0 Then
        gridEmployee.DataSource = fds_EmpMgr.Tables("EmployeeMgr")
        gridEmployee.DataBind()
      End If

      ' The caption shows how many rows have Sel set. With no such rows it falls back to the
      ' "Filter Managers" text, which fp_GetManagers_filters treats as "no filter".
      If fds_EmpMgr.Tables("EmployeeMgr").Select("Sel <> False").Length = 0 Then
        txtSelectEmp.Text = "Filter Managers"

      Else
        txtSelectEmp.Text = CStr(fds_EmpMgr.Tables("EmployeeMgr").Select("Sel <> False").Length) & " Manager(s) Selected"
        ' This count text is paired with fp_GetManagers_filters, which checks the field for "0" to
        ' force the unfiltered path.
        CountHiddenField.Value = CStr(fds_EmpMgr.Tables("EmployeeMgr").Select("Sel <> False").Length) & "Manager(s)"
      End If
    Catch ex As Exception

      gp_ExceptionHandler(ex, False, "")

    Finally

      If lda_EmpMgrInfo IsNot Nothing Then lda_EmpMgrInfo.Dispose()
      fds_EmpMgr.Dispose()

    End Try

  End Sub

  ''' <summary>
  ''' get the Selected managers in the array and execute "fp_PopulateProjectGrid" ,"fp_EfficiencyGridProjects" methods
  ''' </summary>
  Private Sub fp_GetManagers_filters()
    Dim II As Integer

    ' create the comparision datatable
    fp_ComparisonDataTable(Session("comp_table"))
    ' Cleared before rebuilding so that managers unchecked since the last post back drop out of
    ' the filter.
    Session("PROJECTMANAGERS_filters") = Nothing

    ' A zero count resets the caption, so the test below takes the early return.
    If CountHiddenField.Value = "0" Then
      txtSelectEmp.Text = "Filter Managers"
    End If
    ' With no manager filter the project grid is refreshed and the method stops. The chart reset
    ' and efficiency refresh run only when a filter is active.
    If txtSelectEmp.Text.Trim = "Filter Managers" Then
      fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
      Return
    End If
    txtSelectEmp.Enabled = True
    txtSelectEmp.BackColor = Drawing.Color.White

    For II = 0 To gridEmployee.Items.Count - 1
      ' The checkbox is expected as the second control in the first cell, and the manager ID is
      ' expected in the second cell.
      ls_Checked = CType(gridEmployee.Items(II).Cells(0).Controls(1), CheckBox).Checked

      If ls_Checked = True Then
        ' Builds a quoted list with a trailing comma. For example, checking managers 12 and 15
        ' gives "'12','15',".
        Session("PROJECTMANAGERS_filters") &= "'" & gridEmployee.Items(II).Cells(1).Text.Trim & "',"
      End If

    Next II
    fp_PopulateProjectGrid(gridProject.CurrentPageIndex)

    Session("bindchart") = Nothing
    fp_EfficiencyGridProjects()

  End Sub
  ''' <summary>
  '''  to do grid pagin
  ''' </summary>
  ''' <param name="source"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub gridToDoLists_PageIndexChanged(source As Object, e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridToDoLists.PageIndexChanged
    ' The manager filters and comparison data are rebuilt before the to-do page changes. Errors
    ' from paging are swallowed, so the hidden flags below are still set.
    fp_GetManagers_filters()
    Try
      gridToDoLists.CurrentPageIndex = e.NewPageIndex
      BindGrids(False, String.Empty, mdlGProc.enTables.All, String.Empty, e.NewPageIndex)
    Catch
    End Try
    hdn_todolist.Value = 1
    postback.Value = 1
  End Sub
  ''' <summary>
  ''' Refresh linkbutton with master filters post back
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Protected Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
    fp_GetManagers_filters()
  End Sub
  ''' <summary>
  ''' Common Code for getting withdata
  ''' </summary> 
  ''' <remarks></remarks>
  Private Sub fp_getDetailsInGrid()
    ' Rebinds the to-do grid from its first page.
    BindGrids(False, "", enTables.Projects, "", 0)
  End Sub
  ''' <summary>
  ''' Set the entry type from the entry image
  ''' </summary>
  ''' <param name="pEntryImagename"></param>
  ''' <remarks></remarks>
  Private Sub fp_DetermineEntryType(Optional ByVal pEntryImagename As String = "")
    Dim ls_DetermineEntryType As String = pEntryImagename
    ' Maps the exact image markup of an entry to its entry type code; projects.png gives 3, the
    ' type BindGrids queries. Markup that matches no case leaves Session("EditEntryType") as it
    ' was.
    Select Case ls_DetermineEntryType
      Case "<img src=../Theme/CustomImages/profile.png border=0/>"
        Session("EditEntryType") = 0
      Case "<img src=../Theme/CustomImages/suppliers.png border=0/>"
        Session("EditEntryType") = 1
      Case "<img src=../Theme/CustomImages/clients.png border=0/>"
        Session("EditEntryType") = 2
      Case "<img src=../Theme/CustomImages/projects.png border=0/>"
        Session("EditEntryType") = 3
      Case "<img src=../Theme/CustomImages/general.png border=0/>"
        Session("EditEntryType") = 17
    End Select
  End Sub
  ''' <summary>
  ''' fill the grid with the data
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub BindGrids(Optional pbSchemaOnly As Boolean = False, Optional pToDoID As String = "", Optional pModuleID As enTables = enTables.All, Optional pParticularLinkedRecordID As String = "", Optional pPageNumber As Integer = 0)
    Try
      Dim lo_Result As Object
      Dim ls_Select As String
      ls_Select = "SELECT * FROM ToDoTable T INNER JOIN Project P ON T.LinkedRecordID=P.ProjectID " _
                  & " WHERE EntryType=3"
      ' Non-supervisor users see only to-do items on projects they own, unless the all-employee
      ' flag is set or security is off. Quotes in the user ID are doubled so that the value stays
      ' one SQL literal.
      If Session("gs_UserID").ToUpper <> "SUPERVISOR" AndAlso _
          ViewState("giToDo_AllowRUDForAllEmpData") = False AndAlso Session("gb_SecurityOn") = True Then
        ls_Select += " AND P.EmployeeID='" & CStr(Session("gs_UserID")).Replace("'", "''") & "'"
      End If

      ViewState("sSQLToDO") = ls_Select
      ' lo_Result first holds the count query and is then overwritten by its scalar result.
      lo_Result = "SELECT Count(*)  FROM ToDoTable T INNER JOIN Project P ON T.LinkedRecordID=P.ProjectID " _
                & " WHERE EntryType=3"
      If Session("gs_UserID").ToUpper <> "SUPERVISOR" AndAlso _
            ViewState("giToDo_AllowRUDForAllEmpData") = False AndAlso Session("gb_SecurityOn") = True Then
        lo_Result += " AND P.EmployeeID='" & CStr(Session("gs_UserID")).Replace("'", "''") & "'"
      End If


      lo_Result = gf_ExecuteQueryScalar(lo_Result, CType(Session("cnGlobal"), OleDbConnection))
      ' An empty scalar result is treated as zero rows.
      If lo_Result <> "" Then
        ' VirtualItemCount sets the pager from the total count while only one page is fetched. For
        ' example, 45 rows at 20 per page gives 3 pages.
        gridToDoLists.VirtualItemCount = lo_Result
      Else
        gridToDoLists.VirtualItemCount = 0
      End If
      gridToDoLists.CurrentPageIndex = pPageNumber
      ' The page size is fixed at 20 here, independent of the project grid's row selector.
      fdt_TodoListDt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_Select, pPageNumber, 20, fs_MaxRecords, False)

      Me.ViewState("f_TodoListDt") = fdt_TodoListDt
      gridToDoLists.DataSource = fdt_TodoListDt
      gridToDoLists.DataBind()

    Catch ex As Exception
      gp_ExceptionHandler(ex, False, "")
    Finally
      ' Runs even after a failure, so a grid with no bound rows is hidden rather than shown empty.
      If gridToDoLists.Items.Count > 0 Then
        gridToDoLists.Visible = True
      Else
        gridToDoLists.Visible = False
      End If
    End Try
  End Sub
  ''' <summary>
  ''' to bind the data 
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub gridToDoLists_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridToDoLists.ItemDataBound
    'Only data rows are handled
    If e.Item.ItemType = ListItemType.Item Or _
    e.Item.ItemType = ListItemType.EditItem Or _
    e.Item.ItemType = ListItemType.SelectedItem Or _
    e.Item.ItemType = ListItemType.AlternatingItem Then

      'replace the priority numbers with the correct text
      If e.Item.Cells(7).Text = "0" Then
        ' Priority codes 0, 1 and 2 become High, Medium and Low; any other value is shown
        ' unchanged.
        e.Item.Cells(7).Text = "High"
      ElseIf e.Item.Cells(7).Text = "1" Then
        e.Item.Cells(7).Text = "Medium"
      ElseIf e.Item.Cells(7).Text = "2" Then
        e.Item.Cells(7).Text = "Low"
      End If


      'Disabling the Linkbutton Project Id colmn if there are no linked projects
      If e.Item.Cells(3).Text.Replace("&nbsp;", "").Trim() <> "" Then
        'This sets the column back to blue and allows rowclick
        e.Item.Cells(3).Attributes.Add("onclick", "javascript:window.location.href='../ToDo/Tasks.aspx?ProjectID=" & HttpUtility.JavaScriptStringEncode(Server.UrlEncode(e.Item.Cells(3).Text)) & "&pParticularLinkedRecordID=" & HttpUtility.JavaScriptStringEncode(Server.UrlEncode(e.Item.Cells(3).Text)) & "&EntryType=" & CStr(3) & "' ")
        ' Cell 3 holds the linked project ID, with "&nbsp;" counted as empty. The click handler
        ' opens the tasks page with that ID URL-encoded and then escaped for the JavaScript
        ' string.
        e.Item.Cells(3).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
        e.Item.Cells(3).ToolTip = "Select Item"
      Else
        ' Handlers are removed for cells with no project, so those cells are not clickable.
        e.Item.Cells(3).Attributes.Remove("onclick")
        e.Item.Cells(3).Attributes.Remove("onMouseOver")
        e.Item.Cells(3).ToolTip = ""
      End If


    End If
  End Sub
#End Region

End Class
