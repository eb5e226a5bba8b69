#Region "Imports statements"

Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Net.Mail
Imports System.Web.UI.DataVisualization.Charting
Imports System.Linq
#End Region

Partial Public Class ProjectCenter_frmProjectCenterListView
    Inherits BasePage

#Region " Controls "

#End Region

#Region " Local Members "

#End Region

#Region "Page_Load"


    ''' <summary>
    ''' Builds a three-row table (Actual Cost, Earned Value Actual, Earned Value) with one column
    ''' per month for the last twelve months and plots it on the chart. The table is cached in
    ''' Session("bindchart"), so later calls reuse it and do not query again until that key is
    ''' cleared.
    ''' </summary>
    Private Sub fp_EfficiencyGridProjects()
        Try

            cht_EVGridProjects.ChartAreas("MainChartArea").AxisX.MajorGrid.Enabled = False
            cht_EVGridProjects.ChartAreas("MainChartArea").AxisY.MajorGrid.LineColor = System.Drawing.Color.AntiqueWhite
            If Session("bindchart") Is Nothing Then
                Dim _listDateString As New ArrayList
                Dim _listMonthNames As New ArrayList
                Dim _listYearNames As New ArrayList
                Dim Monthrange As Integer = 12
                ' DateDiff from twelve months ahead back to today is -12, and its absolute value
                ' minus one gives i = 0 to 11. The months therefore run from twelve months back (i
                ' = 0) to last month (i = 11), and the current month is left out.
                For i As Integer = 0 To CInt(System.Math.Abs(DateDiff(DateInterval.Month, DateAdd(DateInterval.Month, Monthrange, Today()), Today())) - 1)
                    Dim _DateString As DateTime = DateAdd(DateInterval.Month, i, DateAdd(DateInterval.Month, -Monthrange, Today()))
                    _listDateString.Add(_DateString.Month)
                    _listMonthNames.Add(_DateString.ToString("MMM"))
                    ' The month number, its abbreviation and its year are kept in parallel lists
                    ' because the range spans two calendar years, so each column needs both month
                    ' and year to match.
                    _listYearNames.Add(_DateString.Year)
                Next i
                ' The leading literal column labels the row; it is dropped again after the query
                ' so that only month columns remain.
                Dim lsSql1 As String = "SELECT 'Actual Cost',"
                For ct As Integer = 0 To _listDateString.Count - 1
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        ' Jet needs nested IIF while other providers use CASE. Rows with DataTbl
                        ' 'TE' cost aHours*TECostRate, and all other rows cost TEHours*TeCostRate.
                        lsSql1 += "SUM(IIF(MONTH((TEDate))=" & _listDateString(ct) & " AND YEAR((TEDate))=" & _listYearNames(ct) & ",IIF(DataTbl='TE',(aHours*TECostRate),(TEHours*TeCostRate)),0)) AS '" & _listMonthNames(ct) & "', "
                    Else
                        lsSql1 += "SUM(CASE WHEN MONTH(TEDate)=" & _listDateString(ct) & " AND YEAR(TEDate)=" & _listYearNames(ct) & " THEN CASE WHEN DataTbl='TE' THEN (aHours*TECostRate) ELSE (TEHours*TeCostRate) END ELSE 0 END) AS '" & _listMonthNames(ct) & "', "
                    End If
                Next
                ' Removes the last comma and everything after it, so the final month column is
                ' followed directly by FROM.
                lsSql1 = lsSql1.Remove(lsSql1.LastIndexOf(","))
                ' Each [ProjectID] in the grid's WHERE clause is qualified with the Project table,
                ' because TimeExpense also has a ProjectId column after the join; Jet keeps the
                ' bracketed form.
                lsSql1 += "FROM Project INNER JOIN TimeExpense ON TimeExpense.ProjectId=Project.ProjectID " & fs_GridWhereClause.Replace("[ProjectID]", If(Session("gs_DataProvider").ToUpper = "JET", "[Project.ProjectID]", "Project.ProjectID")) & " "

                lsSql1 += "UNION ALL "
                lsSql1 += "SELECT 'Earned Value Actual',"
                For ct As Integer = 0 To _listDateString.Count - 1
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        ' Earned value actual counts only billed entries (TEBill <> 0): hours
                        ' times bill rate for 'TE' rows and Amount for the rest.
                        lsSql1 += "SUM(IIF(MONTH((TEDate))=" & _listDateString(ct) & " AND YEAR((TEDate))=" & _listYearNames(ct) & " AND TEBill <> 0,IIF(DataTbl='TE',(TEHours*TEBillRate),(Amount)),0)) AS '" & _listMonthNames(ct) & "', "
                    Else
                        lsSql1 += "SUM(CASE WHEN MONTH(TEDate)=" & _listDateString(ct) & " AND YEAR(TEDate)=" & _listYearNames(ct) & " AND TEBill <> 0 THEN CASE WHEN DataTbl='TE' THEN (TEHours*TEBillRate) ELSE (Amount) END ELSE 0 END) AS '" & _listMonthNames(ct) & "', "
                    End If
                Next
                lsSql1 = lsSql1.Remove(lsSql1.LastIndexOf(","))
                lsSql1 += "FROM Project INNER JOIN TimeExpense ON TimeExpense.ProjectId=Project.ProjectID " & fs_GridWhereClause.Replace("[ProjectID]", If(Session("gs_DataProvider").ToUpper = "JET", "[Project.ProjectID]", "Project.ProjectID")) & " "

                lsSql1 += "UNION ALL "

                lsSql1 += "SELECT 'Earned Value',"
                For ct As Integer = 0 To _listDateString.Count - 1
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        lsSql1 += "SUM(IIF(MONTH((InvoiceDate))=" & _listDateString(ct) & " AND YEAR((InvoiceDate))=" & _listYearNames(ct) & ",(TransactionInvBillAmt),0)) AS '" & _listMonthNames(ct) & "', "
                    Else
                        lsSql1 += "SUM(CASE WHEN MONTH(InvoiceDate)=" & _listDateString(ct) & " AND YEAR(InvoiceDate)=" & _listYearNames(ct) & " THEN (TransactionInvBillAmt) ELSE 0 END) AS '" & _listMonthNames(ct) & "', "
                    End If
                Next
                lsSql1 = lsSql1.Remove(lsSql1.LastIndexOf(","))
                ' The trailing AND conditions assume fs_GridWhereClause already begins a WHERE
                ' clause. Only invoiced transactions without a PayID are summed, by invoice date.
                lsSql1 += "FROM Project INNER JOIN TransactionTable ON TransactionTable.ProjectId=Project.ProjectID " & fs_GridWhereClause.Replace("[ProjectID]", If(Session("gs_DataProvider").ToUpper = "JET", "[Project.ProjectID]", "Project.ProjectID")) & " AND PayID IS NULL AND TransactionInvNum <> '0'  "

                fdt.Clear()

                fdt = gf_getDatatable(Session("cnGlobal"), lsSql1, 1, 10, fs_MaxRecords, True)
                ' Dropping the label column leaves exactly the 12 month columns, so column index j
                ' in the plotting loop equals the month position.
                fdt.Columns.Remove(fdt.Columns.Item(0))
                Session("bindchart") = fdt
            Else
                fdt = Session("bindchart")
            End If
            cht_EVGridProjects.DataSource = fdt
            Dim nullvalue = 0.0
            ' Row i feeds series i and column j feeds point j, so the chart must already define a
            ' series for each row and 12 points in each; an empty cell is plotted and shown as 0.
            If fdt.Rows.Count > 0 Then
                For i As Integer = 0 To fdt.Rows.Count - 1
                    For j As Integer = 0 To 11

                        If fdt.Rows(i)(j) & "" <> "" Then
                            cht_EVGridProjects.Series(i).Points(j).YValues = New Double() {fdt.Rows(i)(j)}
                            cht_EVGridProjects.Series(i).Points(j).SetValueXY(fdt.Columns.Item(j).ToString, CDbl(fdt.Rows(i)(j)))
                            cht_EVGridProjects.Series(i).Points(j).ToolTip = Format(CDbl(fdt.Rows(i)(j)), "Currency")
                        Else
                            cht_EVGridProjects.Series(i).Points(j).YValues = New Double() {nullvalue}
                            cht_EVGridProjects.Series(i).Points(j).SetValueXY(fdt.Columns.Item(j).ToString, CDbl(nullvalue))
                            cht_EVGridProjects.Series(i).Points(j).ToolTip = Format(nullvalue, "Currency")
                        End If

                    Next
                Next
            End If
            cht_EVGridProjects.DataBind()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub
    ''' <summary>
    ''' Grants all four Project Center permissions by default. When security is on and the user is
    ''' not SUPERVISOR, it reads the settings for form 71 and turns each 0 digit into a denial;
    ''' denying use, or failing to read the settings, writes the permission message and ends the
    ''' response.
    ''' </summary>
    Private Sub fp_GetprojectCenterSecurity(ByVal UID As String)
        '********************************************
        ' ProjectCenter
        Dim li_Permission(3) As Byte
        Dim lsPermissions As String

        Dim i As Short
        Dim li_index As Short
        For i = 0 To li_Permission.Length - 1
            li_Permission(i) = CByte("1")
        Next i
        Session("AllowToUse_ProjCenter") = True
        Session("AllowUpdate_ProjCenter") = True
        Session("AllowUpdate_FilterManagers") = True
        Session("AllowAccess_ProfitAnalysis") = True

        'Get the securitysettings for this Form
        Try
            If Session("gb_SecurityOn") = True And Not (Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") Then

                lsPermissions = gf_GetSecuritySettings(71, UID, Session("cnGlobal"), True, False)

                ' Empty slots count as allowed. Because a Replace pass skips adjacent empty slots,
                ' "|||" needs two passes ("|1||", then "|1|1|"), so three passes are run. Example:
                ' "|1|0||1|" becomes "|1|0|1|1|", then the outer bars are trimmed to "1|0|1|1",
                ' and the step-2 loop reads 1, 0, 1, 1.
                lsPermissions = lsPermissions.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                If Left(lsPermissions, 1) = "|" Then
                    lsPermissions = Mid(lsPermissions, 2, lsPermissions.Length - 2)
                End If
                For i = 0 To Len(Trim(lsPermissions)) - 1 Step 2
                    Try
                        ' Each slot is first set to allowed and then overwritten by its digit. A
                        ' non-digit character, or a fifth slot beyond index 3, throws inside the
                        ' Try and is ignored, so the earlier value stays.
                        li_Permission(li_index) = CByte("1")
                    Catch
                    End Try
                    Try
                        li_Permission(li_index) = CByte(lsPermissions.Substring(i, 1))
                    Catch
                    End Try
                    li_index = CType(li_index + 1, Short)
                Next i

                If li_Permission(0) = 0 Then Session("AllowToUse_ProjCenter") = False
                If Session("AllowToUse_ProjCenter") = False Then
                    MaintainScrollPositionOnPostBack = False

                    Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                    ' Response.End raises ThreadAbortException; the handler below rethrows it so
                    ' the general handler does not treat the deliberate stop as an error.
                    Response.End()
                End If
                If li_Permission(1) = 0 Then Session("AllowUpdate_ProjCenter") = False
                If li_Permission(2) = 0 Then Session("AllowUpdate_FilterManagers") = False
                If li_Permission(3) = 0 Then Session("AllowAccess_ProfitAnalysis") = False
            End If

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ' Any other failure while security is on denies all four permissions, so an unreadable
            ' setting blocks the page rather than opening it.
            If Session("gb_SecurityOn") = True Then
                Session("AllowToUse_ProjCenter") = False
                Session("AllowUpdate_ProjCenter") = False
                Session("AllowUpdate_FilterManagers") = False
                Session("AllowAccess_ProfitAnalysis") = False
                MaintainScrollPositionOnPostBack = False

                Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                Response.End()
            End If
        End Try
        '********************************************
    End Sub

    ''' <summary>
    ''' Clicking the last sorted column again flips between ASC and DESC, while a new column always
    ''' starts ASC. When a cached table exists in ViewState, only its DefaultView is re-sorted,
    ''' which the grid binds through, without requerying; otherwise the stored to-do SQL is run with
    ''' the new ORDER BY. The chosen sort is then saved as a per-user setting.
    ''' </summary>
    Private Sub gridToDoLists_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridToDoLists.SortCommand

        fp_GetManagers_filters()
        Dim ldt_Bind As New DataTable
        Dim lsSort As String
        Try

            If Me.ViewState("fs_LastSortField_TODO") = e.SortExpression.ToString Then
                If Me.ViewState("fs_LastSortOrder_TODO") = "ASC" Then
                    lsSort = e.SortExpression.ToString & " DESC"

                    Me.ViewState("fs_LastSortOrder_TODO") = "DESC"
                Else
                    lsSort = e.SortExpression.ToString & " ASC"

                    Me.ViewState("fs_LastSortOrder_TODO") = "ASC"
                End If
            Else
                lsSort = e.SortExpression.ToString & " ASC"

                Me.ViewState("fs_LastSortOrder_TODO") = "ASC"
            End If
            Me.ViewState("fs_LastSortField_TODO") = e.SortExpression.ToString

            Me.ViewState("fs_OrderBy_TODO") = " ORDER BY " & lsSort
            Me.ViewState("sSQLToDOFinal") = Me.ViewState("sSQLToDO") & Me.ViewState("fs_OrderBy_TODO")

            If Me.ViewState("f_TodoListDt") IsNot Nothing Then
                fdt_TodoListDt = Me.ViewState("f_TodoListDt")
                fdt_TodoListDt.DefaultView.Sort = lsSort
            Else
                fdt_TodoListDt = gf_getDatatable(Session("cnGlobal"), Me.ViewState("sSQLToDOFinal"), gridToDoLists.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
            End If
            gridToDoLists.DataSource = fdt_TodoListDt
            gridToDoLists.DataBind()

            gf_WriteSettings(Session("cnGlobal"), "GRIDSORTFIELD_TODOTASKS", lsSort, True, Session("gs_UserID").ToUpper)

            hdn_todolist.Value = 1
            postback.Value = 1
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Shows the current user's messages when reading is allowed: sent messages (DeleteStatus not
    ''' 1) when the List request value is present, otherwise received ones (DeleteStatus not 2). A
    ''' count query sets VirtualItemCount so that only the requested page is fetched.
    ''' </summary>
    Private Sub fp_BindGrid(Optional ByVal pCurrentPage As Short = 0, Optional ByVal pPageSize As Short = 15, Optional ByVal pSortField As String = " ORDER BY MessageDate DESC;")
        Dim iCount As Integer
        Dim sSQl As String = ""
        Dim WhereClause As String = ""

        Dim ldt_Bind As New DataTable
        Try
            If Session("giMS_AllowRead") = True Then
                view_message.Visible = True


                gridMessage.CurrentPageIndex = pCurrentPage
                gridMessage.PageSize = pPageSize

                If Not Request("List") = Nothing Then
                    WhereClause = "WHERE MessageFrom='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND DeleteStatus <> 1 "
                Else
                    WhereClause = "WHERE MessageTo='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND DeleteStatus <> 2 "
                End If
                sSQl = "SELECT MessageID, MessageDate, MessageFrom, MessageTo, MessageReaded, HasLinkedFiles, DeleteStatus, "

                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    sSQl = sSQl & " Message  FROM MessageTable " & WhereClause & pSortField
                Else

                    sSQl = sSQl & " Message FROM MessageTable " & WhereClause & pSortField
                End If

                Dim lsCount As Object
                lsCount = gf_ExecuteQueryScalar("SELECT count(*) FROM MessageTable " & WhereClause & ";", Session("cnGlobal"))

                ' An empty scalar result is treated as zero messages, so the pager shows no pages
                ' instead of failing.
                If lsCount <> "" Then
                    iCount = lsCount
                Else
                    iCount = 0
                End If
                gridMessage.VirtualItemCount = iCount


                ldt_Bind = gf_GetDataTable(Session("CnGlobal"), sSQl, pCurrentPage, pPageSize, Session("MaximumRecords"), False)
                gridMessage.DataSource = ldt_Bind

                gridMessage.DataBind()

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        Finally
            If Not ldt_Bind Is Nothing Then
                ldt_Bind.Dispose()
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Fills the two tab counters. Messages count those sent to the user with DeleteStatus 0, NULL
    ''' or 1; to-do items count EntryType 3 entries linked to projects, limited to the user's own
    ''' projects when security is on and the user lacks all-employee to-do rights (SUPERVISOR is
    ''' never limited).
    ''' </summary>
    Private Sub fp_getCountfor_message_todolist()
        Dim li_Count As Integer = 0
        Dim lsCount As String = ""
        If Session("giMS_AllowRead") = True Then
            Dim lsWhereclause As String = ""
            lsCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM MessageTable " & " WHERE ((DeleteStatus = 0 OR DeleteStatus IS NULL) OR DeleteStatus = 1) AND MessageTable.MessageTo='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", Session("cnGlobal"))

            If lsCount <> "" Then
                li_Count = CInt(lsCount)
            Else
                li_Count = 0
            End If
            If li_Count > 0 Then
                lblmsgCount.Text = " [ " & li_Count & " ]"
            Else
                lblmsgCount.Text = " [ " & li_Count & " ]"
            End If

        End If

        If Me.ViewState("giToDo_AllowRead") = True Then
            lsCount = "SELECT Count(*)  FROM ToDoTable T INNER JOIN Project P ON T.LinkedRecordID=P.ProjectID  WHERE EntryType=3"
            If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                If Me.ViewState("giToDo_AllowRUDForAllEmpData") = False AndAlso Session("gb_SecurityOn") = True Then
                    lsCount += " AND P.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'"
                End If
            End If

            lsCount = gf_ExecuteQueryScalar(lsCount, Session("cnGlobal"))

            If lsCount <> "" Then
                li_Count = CInt(lsCount)
            Else
                li_Count = 0
            End If
            If li_Count > 0 Then
                lbldolistCount.Text = " [ " & li_Count & " ]"
            Else
                lbldolistCount.Text = " [ " & li_Count & " ]"

            End If

        End If

    End Sub

    ''' <summary>
    ''' Paging always rebinds at 15 rows per page, newest first, whatever sort was used before. A
    ''' failed rebind is ignored, and the hidden fields are set either way.
    ''' </summary>
    Private Sub gridMessage_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridMessage.PageIndexChanged
        fp_GetManagers_filters()
        Try
            gridMessage.CurrentPageIndex = e.NewPageIndex
            fp_BindGrid(e.NewPageIndex, 15, " ORDER BY MessageDate DESC;")
            gridMessage.SelectedIndex = -1
        Catch
        End Try
        hdn_messages.Value = 1
        postback.Value = 1
    End Sub

#End Region

End Class
