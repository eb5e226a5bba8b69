Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO

''' <summary>
''' Lists the LinkedFiles rows (file attachments tied to other records) for a date range and an
''' optional entry type and ID range. The grid supports custom paging, column sorting, deleting and
''' saving descriptions. Permissions and the last display settings are kept per user.
''' </summary>
Public Class FileAttach_LinkedDocuments
    Inherits System.Web.UI.Page

#Region "Page Events"

    ''' <summary>
    ''' Order matters on first load. fp_getUserSecurity fills the ViewState permission flags that
    ''' fp_ImplementSecurities and fp_BindGrid read. fp_FillCombos must fill ddViewBy before
    ''' fp_GetLastUserInfo restores its SelectedIndex. fp_FillDatedd must put parseable dates in the
    ''' text boxes before any fp_BindGrid call.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Check Session variable
        If Session.Item("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("") 'Take user to the Login page
            Response.Write(gs_SessionExpireMessage) 'Display error on Login page
            Response.End()
        End If

        ' Page-level access check, made before the finer per-table permissions below; Response.End
        ' stops all further processing.
        If Session.Item("MainSecurity_FileAttach") = False Then    'if the user does not have Permissions to the 'MainForm' form...
            MaintainScrollPositionOnPostBack = False    'used to maintain scroll position
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        Call gp_AddGlobalClientVar(Me.Page)

        'Run this section when the page initially loads only. (not on postbacks)
        If Page.IsPostBack = False Then
            fp_getUserSecurity() 'locate and set security settings
            fp_ImplementSecurities() 'set up security settings by disabling links
            fp_FillDatedd()
            fp_FillCombos()
            fp_GetLastUserInfo()

            ' These indices are the entry types that have no from/to ID range, the same list used
            ' in ff_GetFromToFilter. For the others, fp_FillDD must run again because it also
            ' refills the lookup table in Session that the client-side search reads.
            ' fp_GetLastUserInfo has just restored the index.
            Select Case ddViewBy.SelectedIndex
                Case 0, 1, 2, 7, 10, 16, 17, 18
                    divFromTo.Visible = False
                Case Else
                    'need to refill it when the postback occurs
                    divFromTo.Visible = True
                    fp_FillDD()
            End Select
        End If
        ' Runs on every request. It turns the culture's short date pattern into a lower-case
        ' two-digit-year form for the page's hidden field; for example "M/d/yyyy" becomes
        ' "m/d/yy".
        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
    End Sub

#Region "User changes selected item in dropdown events"
    'Fill dates according to period selected
    Protected Sub ddPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPeriod.SelectedIndexChanged
        ' The dates must be recomputed first, because fp_BindGrid parses txtDateFrom and
        ' txtDateTo.
        fp_FillDatedd()
        fp_BindGrid(gridLinkedDocuments.CurrentPageIndex, 15, "")
    End Sub

#End Region


    ''' <summary>
    ''' Runs on every request, postbacks included, so the text boxes always carry their client-side
    ''' handlers.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_AddControlAttributes()
    End Sub

#End Region

#Region "Datagrid Events"
    ''' <summary>
    ''' Cell 0 holds the LinkedFileID, cell 1 the ID of the record the file is attached to, and cell
    ''' 2 the entry type. These positions must match the grid's column layout.
    ''' </summary>
    Protected Sub gridLinkedDocuments_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridLinkedDocuments.DeleteCommand
        Dim lsID As String = ""
        Dim lsSQL As String
        Dim lsResult As String
        'Delete the Linked Files record from the database
        lsID = e.Item.Cells(0).Text
        ViewState("LinkedRecordID") = e.Item.Cells(1).Text

        ' The GUID literal depends on the provider. SQL Server gets a quoted braced string; any
        ' other provider gets the {guid {...}} escape form.
        If lsID <> "" Then
            lsSQL = "DELETE FROM LinkedFiles "
            If Session("gs_DataProvider") = "SQL" Then
                lsSQL = lsSQL & "WHERE LinkedFileID = '{" & lsID & "}';"
            Else
                lsSQL = lsSQL & "WHERE LinkedFileID = {guid {" & lsID & "}};"
            End If

            lsResult = gf_ExecuteQuery(Session("CnGlobal"), lsSQL)

            'Check to see if there are any more linked files for this record.
            If (Me.gridLinkedDocuments.Items.Count = 1) And lsResult = "1" Then
                ' The entry type selects the parent table, its key column, and whether the key is
                ' a GUID or a string. The numbers follow the ddViewBy order built in
                ' fp_FillCombos. Types 5 and 6 both map to Employee, and types 13 and 14 both map
                ' to Budget; fp_FillDD separates them by IsSub and IsEstimate.
                Dim lsRecordType As String = e.Item.Cells(2).Text
                If lsRecordType = "1" Then
                    gp_UpdateHasLinkedFiles("ExpenseLog", "ELID", "GUID", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "2" Then
                    gp_UpdateHasLinkedFiles("TimeEntry", "TEID", "GUID", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "3" Then
                    gp_UpdateHasLinkedFiles("Project", "ProjectID", "String", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "4" Then
                    gp_UpdateHasLinkedFiles("Client", "ClientID", "String", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "5" Then
                    gp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "6" Then
                    gp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "7" Then
                    gp_UpdateHasLinkedFiles("VendorBill", "VendorBillID", "GUID", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "8" Then
                    gp_UpdateHasLinkedFiles("PurchaseOrder", "POID", "GUID", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "9" Then
                    gp_UpdateHasLinkedFiles("TransactionTable", "TransactionID", "GUID", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "10" Then
                    gp_UpdateHasLinkedFiles("Payment", "PayID", "GUID", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "11" Then
                    gp_UpdateHasLinkedFiles("FeeSchedule", "FSID", "String", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "12" Then
                    gp_UpdateHasLinkedFiles("FeeScheduleExp", "FSExpID", "String", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "13" Then
                    gp_UpdateHasLinkedFiles("Budget", "BudgetID", "String", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "14" Then
                    gp_UpdateHasLinkedFiles("Budget", "BudgetID", "String", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "15" Then
                    gp_UpdateHasLinkedFiles("ClientContact", "CliConID", "String", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "16" Then
                    gp_UpdateHasLinkedFiles("MessageTable", "MessageID", "GUID", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "17" Then
                    gp_UpdateHasLinkedFiles("ProjectJournal", "JournalID", "String", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "18" Then
                    gp_UpdateHasLinkedFiles("PTORequests", "PTOID", "GUID", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "19" Then
                    gp_UpdateHasLinkedFiles("Activity", "ActivityID", "String", ViewState("LinkedRecordID"), True)
                ElseIf lsRecordType = "20" Then
                    gp_UpdateHasLinkedFiles("Expense", "ExpID", "String", ViewState("LinkedRecordID"), True)
                End If
            End If

            ' Records the deletion in the ID history and the event log. The log entry uses the
            ' description still shown in the deleted row's txtDescription box.
            gp_ChangeIDHistoryAddRecord(1, "LinkedFiles", lsID, lsID, Session("gs_UserID").ToString)

            Call WriteToEventLogFile(Session("gs_UserID").ToString(), "Attachments", "Delete", DirectCast(e.Item.FindControl("txtDescription"), TextBox).Text)
            ' When the only row on the page was deleted, the grid goes back to page 0 so the
            ' rebind does not ask for a page that may no longer exist.
            If Me.gridLinkedDocuments.Items.Count = 1 Then
                Me.gridLinkedDocuments.CurrentPageIndex = 0
            End If
            fp_BindGrid(gridLinkedDocuments.CurrentPageIndex, 15, "")
        End If
    End Sub

    ''' <summary>
    ''' Only data rows are touched; header, footer and pager rows pass through unchanged.
    ''' </summary>
    Protected Sub gridLinkedDocuments_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridLinkedDocuments.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or _
                e.Item.ItemType = ListItemType.SelectedItem Or _
                e.Item.ItemType = ListItemType.AlternatingItem Then
            ' Cells 10 and 11 are the update and delete controls, switched on or off by the flags
            ' that fp_getUserSecurity stored in ViewState.
            e.Item.Cells(10).Enabled = Me.ViewState("giLinkedDocuments_AllowUpdate")
            e.Item.Cells(11).Enabled = Me.ViewState("giLinkedDocuments_AllowDelete")

            'Display the correct Entry Names
            If e.Item.Cells(2).Text <> "" Then
                ' The entry type is used directly as an index into ddViewBy, so the type label
                ' depends on fp_FillCombos keeping the type order. For example, type "4" shows
                ' Items(4), the client label.
                Dim i As Integer = CInt(e.Item.Cells(2).Text)
                e.Item.Cells(5).Text = ddViewBy.Items(i).Text
            End If

            ' For these types the item column shows a fixed label instead of the record ID. Every
            ' other type keeps the bound value.
            If e.Item.Cells(2).Text = "1" Then
                e.Item.Cells(4).Text = CStr(Session("ELCustomLabel"))
            ElseIf e.Item.Cells(2).Text = "2" Then
                e.Item.Cells(4).Text = "Time Entry"
            ElseIf e.Item.Cells(2).Text = "7" Then
                e.Item.Cells(4).Text = Session("VNDRCustonLabel") & " Bill"
            ElseIf e.Item.Cells(2).Text = "16" Then
                e.Item.Cells(4).Text = "Messages"
            ElseIf e.Item.Cells(2).Text = "17" Then
                e.Item.Cells(4).Text = Session("gs_Project_CusLabels_0") & " Notes"
            ElseIf e.Item.Cells(2).Text = "18" Then
                e.Item.Cells(4).Text = "Personal Time Off"
            ElseIf e.Item.Cells(2).Text = "10" Then
                e.Item.Cells(4).Text = "Payment"
            End If

            Dim lsFileName As String
            ' Names longer than 30 characters are cut to 25 characters plus "...". A 40-character
            ' name is therefore shown as 28 characters.
            lsFileName = System.IO.Path.GetFileName(e.Item.Cells(9).Text)
            If lsFileName.Length > 30 Then
                lsFileName = lsFileName.Substring(0, 25) + "..."
            End If

            DirectCast(e.Item.FindControl("FileLink"), HyperLink).Text = lsFileName

            ' Files stored on the server are opened through FileAttach.aspx with the escaped
            ' LinkedFileID. Entries that gf_IsWebLink recognises as web addresses link straight to
            ' the stored URL and show a fixed caption instead of the file name.
            If DirectCast(e.Item.FindControl("FileLink"), HyperLink) IsNot Nothing Then
                Dim bIsWebLink As Boolean = False
                If e.Item.Cells(9).Text <> "" Then
                    bIsWebLink = gf_IsWebLink(e.Item.Cells(9).Text)
                End If
                If bIsWebLink = False Then
                    DirectCast(e.Item.FindControl("FileLink"), HyperLink).NavigateUrl = _
                    "FileAttach.aspx" + _
                    "?FID=" + Uri.EscapeDataString(e.Item.Cells(0).Text)
                Else
                    DirectCast(e.Item.FindControl("FileLink"), HyperLink).NavigateUrl = e.Item.Cells(9).Text
                    DirectCast(e.Item.FindControl("FileLink"), HyperLink).Text = "Linked via URL"
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' The page is rebound with an empty sort clause, so the saved sort order is not carried into
    ''' the new page. Any exception during paging is ignored.
    ''' </summary>
    Protected Sub gridLinkedDocuments_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridLinkedDocuments.PageIndexChanged
        Try
            gridLinkedDocuments.CurrentPageIndex = e.NewPageIndex
            fp_BindGrid(e.NewPageIndex, 15, "")
            gridLinkedDocuments.SelectedIndex = 0
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Selecting a row serves as the save action for its description. An empty box stores NULL;
    ''' otherwise the text passes through gf_CleanString before it is placed in the statement. The
    ''' WHERE form follows the same provider rule as the delete.
    ''' </summary>
    Protected Sub gridLinkedDocuments_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridLinkedDocuments.SelectedIndexChanged
        'Get Primary Key and entry type from the datagrid
        If gridLinkedDocuments.SelectedItem IsNot Nothing Then
            Dim lsID As String = ""
            Dim lsDescription As String = ""
            Dim lsSQL As String
            lsID = gridLinkedDocuments.SelectedItem.Cells(0).Text.Trim
            lsDescription = DirectCast(gridLinkedDocuments.SelectedItem.FindControl("txtDescription"), TextBox).Text
            If lsID <> "" Then
                If lsDescription = "" Then
                    'SQL to update the description in the 'Linked Files' table
                    lsSQL = "UPDATE LinkedFiles SET Description = NULL "
                Else
                    'SQL to update the description in the 'Linked Files' table
                    lsSQL = "UPDATE LinkedFiles SET Description = '" & gf_CleanString(lsDescription) & "' "
                End If
                If Session("gs_DataProvider") = "SQL" Then
                    lsSQL = lsSQL & "WHERE LinkedFileID = '{" & lsID & "}';"
                Else
                    lsSQL = lsSQL & "WHERE LinkedFileID = {guid {" & lsID & "}};"
                End If

                If Session("CnGlobal") IsNot Nothing Then
                    gf_ExecuteQuery(Session("CnGlobal"), lsSQL)
                End If
            End If
            ' Rebinding always returns to page 0, whatever page the edited row was on.
            fp_BindGrid(0, 15, "")
        End If
    End Sub
    ''' <summary>
    ''' A new entry type needs a new lookup table and new from/to handlers before the grid is
    ''' filtered by it.
    ''' </summary>
    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged
        fp_FillDD()
        fp_BindGrid(gridLinkedDocuments.CurrentPageIndex, 15, "")
    End Sub
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        'Take Updated Dates and Start page again
        fp_BindGrid(gridLinkedDocuments.CurrentPageIndex, 15, "")
        ' Settings are saved only through Refresh, after the grid has been rebound with the
        ' current choices.
        fp_SaveDisplaySettings()
    End Sub
    ''' <summary>
    ''' Clicking the same column again flips between ASC and DESC, and a new column always starts
    ''' ASC. For example, two clicks on Description give "ORDER BY Description ASC", then "ORDER BY
    ''' Description DESC". The field and direction stay in ViewState so fp_SaveDisplaySettings can
    ''' store them.
    ''' </summary>
    Protected Sub gridLinkedDocuments_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridLinkedDocuments.SortCommand
        Dim lsSortString As String = ""
        If Me.ViewState("fs_LastSortField_LD") = e.SortExpression.ToString() Then
            If Me.ViewState("fs_LastSortOrder_LD") = "ASC" Then
                lsSortString = e.SortExpression.ToString() & " DESC"
                Me.ViewState("fs_LastSortOrder_LD") = "DESC"
            Else
                lsSortString = e.SortExpression.ToString() & " ASC"
                Me.ViewState("fs_LastSortOrder_LD") = "ASC"
            End If
        Else
            lsSortString = e.SortExpression.ToString() & " ASC"
            Me.ViewState("fs_LastSortOrder_LD") = "ASC"
        End If
        Me.ViewState("fs_LastSortField_LD") = e.SortExpression.ToString

        lsSortString = " ORDER BY " & lsSortString
        fp_BindGrid(gridLinkedDocuments.CurrentPageIndex, 15, lsSortString)
    End Sub
#End Region

#Region "Form Functions"

    ''' <summary>
    ''' Sets txtDateFrom and txtDateTo from ddPeriod. The boxes can be edited only for CUSTOM; every
    ''' other period computes them. ALL writes its fixed 1970 to 2099 range directly and is skipped
    ''' by the final write-back.
    ''' </summary>
    Private Sub fp_FillDatedd()
        Dim ldTempDate1 As DateTime
        Dim ldTempDate2 As DateTime
        Dim liWeekDay As Integer
        Dim lsSelectedValue As String
        txtDateFrom.Enabled = False
        txtDateTo.Enabled = False


        lsSelectedValue = ddPeriod.SelectedValue.ToString.ToUpper
        If lsSelectedValue = "ALL" Then
            txtDateFrom.Text = gf_ConvertDateToString("1", "1", "1970")
            txtDateTo.Text = gf_ConvertDateToString("1", "1", "2099")
        ElseIf lsSelectedValue = "THIS MONTH" Then
            'load start dates
            ldTempDate1 = Now.ToString
            ldTempDate2 = Now.ToString

            'create 2 dates, 1st and last day of the current month
            liWeekDay = Val(DatePart(DateInterval.Day, ldTempDate1) - 1)
            ldTempDate1 = DateAdd(DateInterval.Day, (-1 * liWeekDay), ldTempDate1)
            ldTempDate2 = DateAdd(DateInterval.Month, 1, ldTempDate1)
            ldTempDate2 = DateAdd(DateInterval.Day, -1, ldTempDate2)
        ElseIf lsSelectedValue = "LAST MONTH" Then
            'load start dates
            ldTempDate1 = CType(DateAdd(DateInterval.Month, -1, Now).ToString, DateTime)
            ldTempDate2 = CType(DateAdd(DateInterval.Month, -1, Now).ToString, DateTime)

            'create 2 dates, 1st and last day of the previous month
            liWeekDay = Val(DatePart(DateInterval.Day, ldTempDate1) - 1)
            ldTempDate1 = DateAdd(DateInterval.Day, (-1 * liWeekDay), ldTempDate1)
            ldTempDate2 = DateAdd(DateInterval.Month, 1, ldTempDate1)
            ldTempDate2 = DateAdd(DateInterval.Day, -1, ldTempDate2)
        ElseIf lsSelectedValue = "AS OF LAST MONTH" Then
            ' Runs from the 1970 start up to the last day of the previous month, using the same
            ' month arithmetic on the end date only.
            ldTempDate1 = gf_ConvertDateToString("1", "1", "1970")
            ldTempDate2 = CType(DateAdd(DateInterval.Month, -1, Now).ToString, DateTime)
            liWeekDay = Val(DatePart(DateInterval.Day, ldTempDate2) - 1)
            ldTempDate2 = DateAdd(DateInterval.Day, (-1 * liWeekDay), ldTempDate2)
            ldTempDate2 = DateAdd(DateInterval.Month, 1, ldTempDate2)
            ldTempDate2 = DateAdd(DateInterval.Day, -1, ldTempDate2)
        ElseIf lsSelectedValue = "CUSTOM" Then
            txtDateFrom.Enabled = True
            txtDateTo.Enabled = True

            ' Re-reads the typed dates through CDate and gf_ConvertDateToString so they are
            ' written back in one consistent format.
            ldTempDate1 = gf_ConvertDateToString(CDate(txtDateFrom.Text).Day, CDate(txtDateFrom.Text).Month, CDate(txtDateFrom.Text).Year)
            ldTempDate2 = gf_ConvertDateToString(CDate(txtDateTo.Text).Day, CDate(txtDateTo.Text).Month, CDate(txtDateTo.Text).Year)
        End If

        ' Only the date part is written, so no time of day appears in the boxes.
        If ddPeriod.SelectedValue.ToString.ToUpper <> "ALL" Then
            txtDateFrom.Text = ldTempDate1.Date
            txtDateTo.Text = ldTempDate2.Date
        End If
    End Sub


    ''' <summary>
    ''' The position of each label is the entry type number used by the grid filter, the delete
    ''' mapping, the row labels and fp_FillDD. Index 0 is "All" and indices 1 to 20 are the types,
    ''' so inserting or reordering entries would shift every one of those mappings.
    ''' </summary>
    Public Sub fp_FillCombos()
        Dim lasShowValues() As String = {"All ", Session("ELCustomLabel"), "Time Entry", Session("gs_Project_CusLabels_0"), _
            Session("Client_CustomLabel"), Session("VNDRCustonLabel"), Session("gs_Employee_CusLabels_0"), Session("VNDRCustonLabel") & " Bill", _
            Session("PurchaseOrder_CustomLabel"), "Invoice", "Payment", "Service Fee Schedule", Session("EC_CustomLabel") & " Fee Schedule", _
            Session("Budget_CustomLabel"), Session("Estimate_CustomLabel"), Session("ClientCon_CustomLabel"), "Messages", _
            Session("gs_Project_CusLabels_0") & " Notes", "Personal Time Off", Session("Activity_CustomLabel"), Session("EC_CustomLabel")}
        ddViewBy.DataSource = lasShowValues
        ddViewBy.DataBind()
    End Sub

    ''' <summary>
    ''' Builds the WHERE clause, counts the matching rows for VirtualItemCount, then fetches one
    ''' page through gf_GetDataTable. pSortField must be a complete " ORDER BY ..." clause or empty.
    ''' The date texts are parsed before the Try, so text that CDate cannot read raises outside the
    ''' handler.
    ''' </summary>
    Private Sub fp_BindGrid(Optional ByVal pCurrentPage As Int16 = 0, Optional ByVal pPageSize As Int16 = 15, Optional ByVal pSortField As String = "")
        Dim lsFilter As String = ""
        Dim ldTable As New DataTable
        Dim lsTempFromDate As String = gf_ConvertDateToString(CDate(txtDateFrom.Text).Day, CDate(txtDateFrom.Text).Month, CDate(txtDateFrom.Text).Year)
        Dim lsTempToDate As String = gf_ConvertDateToString(CDate(txtDateTo.Text).Day, CDate(txtDateTo.Text).Month, CDate(txtDateTo.Text).Year)

        Try
            Dim lsSelect As String = "(LinkedFiles.LastUpdated BETWEEN "
            ' Jet takes dates between # signs, and other providers take quoted strings. The times
            ' 00:00:00 and 23:59:59 make the range cover both whole end days.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                lsSelect += "#" & MakeUSDATE(CDate(lsTempFromDate), False) & " " & "00:00:00" & "# AND #" & MakeUSDATE(CDate(lsTempToDate), False) & " 23:59:59#) "
            Else
                lsSelect += "'" & MakeUSDATE(CDate(lsTempFromDate), False) & " 00:00:00' AND '" & MakeUSDATE(CDate(lsTempToDate), False) & "  23:59:59') "
            End If

            ' With a type chosen, ff_GetFromToFilter supplies the leading " WHERE " plus an
            ' optional ID range ending in "AND ". For type 4 with IDs C1 to C9, the clause becomes
            ' " WHERE (LinkedRecordID BETWEEN 'C1' AND 'C9') AND (LinkedFiles.LastUpdated BETWEEN
            ' ...)  AND LinkedFiles.EntryType=4".
            If ddViewBy.SelectedIndex <> 0 Then
                lsFilter = " AND LinkedFiles.EntryType=" & ddViewBy.SelectedIndex
                lsSelect = ff_GetFromToFilter() + lsSelect
            Else
                lsSelect = " WHERE " + lsSelect
            End If
            ' Users without the read-others permission see only rows whose EmployeeID is their own
            ' user ID.
            If ViewState.Item("giLinkedDocuments_AllowReadOthers") = False Then
                lsFilter += " AND LinkedFiles.EmployeeID = '" & Session.Item("gs_UserID") & "'"
            End If

            lsSelect += lsFilter
            ' The count uses the same clause as the data query, so the pager's total matches the
            ' filtered rows. An empty result leaves the count at 0.
            Dim liCount As Object = gf_ExecuteQueryScalar("SELECT count(*) FROM LinkedFiles " & lsSelect & ";", Session("cnGlobal"))
            If liCount <> "" Then
                gridLinkedDocuments.VirtualItemCount = liCount
            Else
                gridLinkedDocuments.VirtualItemCount = 0
            End If

            gridLinkedDocuments.CurrentPageIndex = pCurrentPage

            lsSelect = "SELECT * FROM LinkedFiles " & lsSelect & pSortField & ";"

            ldTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsSelect, pCurrentPage, pPageSize, Session("MaximumRecords"), False)

            If ddViewBy.SelectedIndex <> 0 Then
                ' The item column is titled with the chosen type's label, or "Item ID" when all
                ' types are shown.
                gridLinkedDocuments.Columns(4).HeaderText = ddViewBy.SelectedItem.Text
            Else
                gridLinkedDocuments.Columns(4).HeaderText = "Item ID"
            End If

            ' A missing or empty table binds Nothing, which clears rows left over from an earlier
            ' filter.
            If ldTable IsNot Nothing AndAlso ldTable.Rows.Count > 0 Then
                gridLinkedDocuments.DataSource = ldTable
                gridLinkedDocuments.DataBind()
            Else
                gridLinkedDocuments.DataSource = Nothing
                gridLinkedDocuments.DataBind()
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub
    ''' <summary>
    ''' Typing in either box clears any text containing '[' and then calls GetItems with the session
    ''' key name "LinkedDocumentsTableAjax". That is the key under which fp_FillDD stores the lookup
    ''' table, so the two strings must stay equal.
    ''' </summary>
    Private Sub fp_AddControlAttributes()
        'Update Attributes
        txtFrom.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'LinkedDocumentsTableAjax',true)")
        txtFrom.Attributes.Add("autocomplete", "off")
        txtFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtFrom')")

        txtTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'LinkedDocumentsTableAjax',true)")
        txtTo.Attributes.Add("autocomplete", "off")
        txtTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtTo')")

    End Sub
    ''' <summary>
    ''' Starts with every permission allowed, then reads the settings string for security item 51.
    ''' Empty slots are filled with "1" (allowed): for example, "0|||1" becomes "0|1||1" after one
    ''' pass and "0|1|1|1" after the second. Every second character is then taken as a one-character
    ''' flag, so "1|0|1|1" means read yes, update no, delete yes, read others yes.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean
        Dim lsTablePermissions As String
        Dim liCount As Int16
        Dim liCount2 As Int16
        Dim abytPermissions(4) As Byte

        ViewState.Item("giLinkedDocuments_AllowRead") = True
        ViewState.Item("giLinkedDocuments_AllowUpdate") = True
        ViewState.Item("giLinkedDocuments_AllowDelete") = True
        ViewState.Item("giLinkedDocuments_AllowReadOthers") = True

        For liCount = 0 To 4
            abytPermissions(liCount) = "1"
        Next liCount

        lsTablePermissions = gf_GetSecuritySettings(51, Session.Item("gs_UserID"), Session.Item("cnGlobal"), True, False)
        lsTablePermissions = lsTablePermissions.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        For liCount = 0 To Len(Trim(lsTablePermissions)) - 1 Step 2
            Try
                ' Flags beyond the fifth would index past the array; the empty Catch skips them.
                abytPermissions(liCount2) = lsTablePermissions.Substring(liCount, 1)
            Catch ex As Exception
            End Try
            liCount2 = liCount2 + 1
        Next
        ' The flags take effect only when security is on and the user is not SUPERVISOR. Otherwise
        ' the allow-all defaults above remain.
        If Session("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If abytPermissions(0) = 0 Then
                ViewState.Item("giLinkedDocuments_AllowRead") = False
            End If
            If abytPermissions(1) = 0 Then
                ViewState.Item("giLinkedDocuments_AllowUpdate") = False
            End If
            If abytPermissions(2) = 0 Then
                ViewState.Item("giLinkedDocuments_AllowDelete") = False
            End If
            If abytPermissions(3) = 0 Then
                ViewState.Item("giLinkedDocuments_AllowReadOthers") = False
            End If
        End If
    End Function
    ''' <summary>
    ''' Must run after fp_getUserSecurity. Without read permission the response ends here, so
    ''' nothing below it in Page_Load runs.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If ViewState.Item("giLinkedDocuments_AllowRead") = False Then 'if the user does not have Permissions to the linked documents...
            MaintainScrollPositionOnPostBack = False    'is used to maintain scroll position
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Stores "viewIndex,periodIndex,from,to," followed by either " ORDER BY field direction" or
    ''' nothing, under the upper-cased user ID. For example: "4,1,&lt;from&gt;,&lt;to&gt;, ORDER BY
    ''' Description ASC". Any failure while saving is ignored.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim lsUserName As String
        Dim lsUserSettings As String
        Try
            lsUserName = Session("gs_UserID").ToUpper
            lsUserSettings = CStr(ddViewBy.SelectedIndex) ' Index 0
            lsUserSettings = lsUserSettings & "," & ddPeriod.SelectedIndex '1
            lsUserSettings = lsUserSettings & "," & txtDateFrom.Text ' 2
            lsUserSettings = lsUserSettings & "," & txtDateTo.Text ' 3
            If Me.ViewState.Item("fs_LastSortField_LD") IsNot Nothing AndAlso Me.ViewState.Item("fs_LastSortField_LD") <> "" Then
                lsUserSettings += ", ORDER BY " & Me.ViewState.Item("fs_LastSortField_LD") & " " & Me.ViewState.Item("fs_LastSortOrder_LD")
            Else
                lsUserSettings = lsUserSettings + ","
            End If 'fs_LastSortField
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "LinkedDocument_DisplaySettings", lsUserSettings, True, lsUserName)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' On Error Resume Next lets every failing statement fall through to the next one, so a bad or
    ''' partial setting never stops the page load. The default "0" has no comma, so UBound is 0 and
    ''' the grid is bound unsorted on page 0.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        On Error Resume Next
        Dim lsUserSettings As String
        Dim lsUserName As String
        Dim laUserSettings() As String

        lsUserName = UCase(Session("gs_UserID"))
        lsUserSettings = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "LinkedDocument_DisplaySettings", "0", True, lsUserName)
        laUserSettings = Split(lsUserSettings, ",")
        If UBound(laUserSettings) > 0 Then
            ' Only the two indices are restored. The dates come from fp_FillDatedd for the
            ' restored period, not from the saved from/to texts, and element 4 holds the saved
            ' ORDER BY clause.
            ddViewBy.SelectedIndex = laUserSettings(0)
            ddPeriod.SelectedIndex = laUserSettings(1)
            fp_FillDatedd()
            If CStr(laUserSettings(8)) <> "" Then
                fp_BindGrid(0, 15, laUserSettings(4))
            Else
                fp_BindGrid(0, 15, "")
            End If 'fs_LastSortField
        Else
            fp_BindGrid(0, 15, "")
        End If

    End Sub

    ''' <summary>
    ''' For entry types that can be filtered by ID range, this builds a lookup query returning each
    ''' key and a display text "key |. name" in column ID. SQL Server joins strings with + and
    ''' coalesce, and other providers use &amp;. It then wires the from/to list buttons and stores
    ''' the result in Session for the client-side search.
    ''' </summary>
    Private Sub fp_FillDD()
        Dim ldTable As DataTable
        Dim lsSQL As String = ""
        Dim lsProjectIDs As String
        Dim liWidth As Integer
        Dim liComboBoxValue As Integer
        txtFrom.Text = ""
        txtTo.Text = ""
        divFromTo.Visible = True

        Try
            Select Case ddViewBy.SelectedIndex
                Case 3
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                    Else
                        lsSQL = "SELECT ProjectID, ProjectID & "" |. "" & ProjectName  as ID "
                    End If
                    lsSQL = lsSQL & " FROM Project "

                    'code to extract and include the Filters
                    lsSQL = lsSQL & " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "
                    ' The user's PROJ_FILTERS setting limits the project list. A trailing comma is
                    ' removed so the text can sit directly inside IN(...), and an empty setting
                    ' adds no limit.
                    lsProjectIDs = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                    If lsProjectIDs.EndsWith(",") = True Then
                        lsProjectIDs = lsProjectIDs.Substring(0, lsProjectIDs.Length - 1)
                    End If
                    If lsProjectIDs <> "" Then
                        lsSQL = lsSQL & " AND ProjectID IN(" & lsProjectIDs & ") "
                    End If
                    'end of filter code

                    lsSQL = lsSQL & " ORDER BY ProjectID;"
                    liWidth = 1
                    liComboBoxValue = 1
                Case 4
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  ClientID, ClientID + ' |. ' + coalesce(ClientFName,'')  as ID "
                    Else
                        lsSQL = "SELECT ClientID, ClientID & "" |. "" & ClientFName  as ID "
                    End If
                    lsSQL = lsSQL & " FROM Client WHERE Status = 'Active';"
                    liWidth = 5
                    liComboBoxValue = 0
                Case 5
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  EmployeeID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        lsSQL = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If
                    ' Index 5 (the vendor label) lists Employee rows with IsSub=-1, while index 6
                    ' lists those with IsSub=0. This matches the delete mapping, where both types
                    ' update Employee.
                    lsSQL = lsSQL & " FROM Employee WHERE Status = 'Active' AND IsSub=-1;"
                    liWidth = 1
                    liComboBoxValue = 2
                Case 6
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  EmployeeID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        lsSQL = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If
                    lsSQL = lsSQL & " FROM Employee WHERE Status = 'Active' AND IsSub=0;"
                    liWidth = 1
                    liComboBoxValue = 0
                Case 8
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  PONumber, PONumber + ' |. ' + ''  as ID "
                    Else
                        lsSQL = "SELECT PONumber, PONumber & "" |. ""  as ID "
                    End If
                    lsSQL = lsSQL & " FROM PurchaseOrder;"
                    liWidth = 20
                    liComboBoxValue = 0
                Case 9
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  TransactionInvNum, TransactionInvNum + ' |. ' + ''  as ID "
                    Else
                        lsSQL = "SELECT TransactionInvNum, TransactionInvNum & "" |. ""  as ID "
                    End If
                    lsSQL = lsSQL & " FROM TransactionTable WHERE TransactionInvNum IS NOT NULL;"
                    liWidth = 11
                    liComboBoxValue = 0
                Case 11
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  FSID, FSID + ' |. ' + coalesce(FSName,'')  AS ID "
                    Else
                        lsSQL = "SELECT FSID, FSID & "" |. "" & FSName  AS ID "
                    End If
                    lsSQL = lsSQL & " FROM FeeSchedule WHERE Status = 'Active';"
                    liWidth = 13
                    liComboBoxValue = 0
                Case 12
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  FSExpID, FSExpID + ' |. ' + coalesce(FSName,'')  AS ID "
                    Else
                        lsSQL = "SELECT FSExpID, FSExpID & "" |. "" & FSName  AS ID "
                    End If
                    lsSQL = lsSQL & " FROM FeeScheduleExp WHERE Status = 'Active';"
                    liWidth = 14
                    liComboBoxValue = 1
                Case 13
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  BudgetID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  AS ID "
                    Else
                        lsSQL = "SELECT BudgetID, BudgetID & "" |. "" & BudgetGroupDesc  AS ID "
                    End If
                    ' Index 13 (budget label) takes IsEstimate = 0 and index 14 (estimate label)
                    ' takes IsEstimate = -1, both from the Budget table.
                    lsSQL = lsSQL & " FROM Budget WHERE IsEstimate = 0;"
                    liWidth = 15
                    liComboBoxValue = 0
                Case 14
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  BudgetID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  AS ID "
                    Else
                        lsSQL = "SELECT BudgetID, BudgetID & "" |. "" & BudgetGroupDesc  AS ID "
                    End If
                    lsSQL = lsSQL & " FROM Budget WHERE IsEstimate = -1;"
                    liWidth = 16
                    liComboBoxValue = 0
                Case 15
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  CliConID, CliConID + ' |. ' + coalesce(CliConCompany,'')  AS ID "
                    Else
                        lsSQL = "SELECT CliConID, CliConID & "" |. "" & CliConCompany  AS ID "
                    End If
                    lsSQL = lsSQL & " FROM ClientContact;"
                    liWidth = 12
                    liComboBoxValue = 0
                Case 19
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  ActivityID, ActivityID + ' |. ' + coalesce(ActivityDescription,'')  AS ID "
                    Else
                        lsSQL = "SELECT ActivityID, ActivityID & "" |. "" & ActivityDescription  AS ID "
                    End If
                    lsSQL = lsSQL & " FROM Activity WHERE (IsInActive = 0 Or IsInActive Is Null);"
                    liWidth = 3
                    liComboBoxValue = 0
                Case 20
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  ExpID, ExpID + ' |. ' + coalesce(ExpDescription,'')  AS ID "
                    Else
                        lsSQL = "SELECT ExpID, ExpID & "" |. "" & ExpDescription  AS ID "
                    End If
                    lsSQL = lsSQL & " FROM Expense WHERE (IsInActive = 0 Or IsInActive Is Null);"
                    liWidth = 4
                    liComboBoxValue = 0
                ' For other indices the range panel is hidden. The steps below still run with
                ' liWidth 0 and an empty query, and any exception is swallowed by the empty Catch.
                Case Else
                    divFromTo.Visible = False
            End Select

            ' liWidth and liComboBoxValue are passed to GetFullList as txtBx and ReqObj. The value
            ' 20 (purchase orders) uses the separate PONumbersWithID request, which also fills
            ' HiddenFieldPOID.
            If liWidth = 20 Then
                lstFromID.Attributes.Add("onclick", "javascript:GetFullList('txtBx=PONumbersWithID&ReqObj=" & CStr(liComboBoxValue) & "&reqtextbxName=txtFrom&flts=True','divFullList','txtFrom',true,'HiddenFieldPOID',1);")
                lstToID.Attributes.Add("onclick", "javascript:GetFullList('txtBx=PONumbersWithID&ReqObj=" & CStr(liComboBoxValue) & "&reqtextbxName=txtTo&flts=True','divFullList','txtTo',true,'HiddenFieldPOID',1);")
            Else
                lstFromID.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=" & liWidth & _
                 "&ReqObj=" & CStr(liComboBoxValue) & "&reqtextbxName=txtFrom&flts=True','divFullList','txtFrom');swapDivFullList('#txtFrom');")
                lstToID.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=" & liWidth & _
                "&ReqObj=" & CStr(liComboBoxValue) & "&reqtextbxName=txtTo&flts=True','divFullList','txtTo');swapDivFullList('#txtTo');")
            End If


            ldTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsSQL, 1, 10, Session("MaximumRecords"), True)
            Session("LinkedDocumentsTableAjax") = ldTable
        Catch ex As Exception
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Returns the start of the grid's WHERE clause. Types without an ID range, or a range with
    ''' either box blank, get only " WHERE ". Otherwise the result ends in "AND " so that
    ''' fp_BindGrid can append the date condition. Single quotes in the IDs are doubled, and BETWEEN
    ''' compares the IDs as strings.
    ''' </summary>
    Private Function ff_GetFromToFilter() As String
        Dim lsFilter As String = ""

        Select Case ddViewBy.SelectedIndex
            Case 0, 1, 2, 7, 10, 16, 17, 18
                lsFilter = " WHERE "
            Case Else
                If txtFrom.Text.Trim = "" Or txtTo.Text.Trim = "" Then
                    lsFilter = " WHERE "
                Else
                    lsFilter = " WHERE (LinkedRecordID BETWEEN '" & txtFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtTo.Text.Trim.Replace("'", "''") & "') AND "
                End If
        End Select
        Return lsFilter
    End Function

#End Region




End Class
