Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Namespace AllocateHrsUnits
Partial Public Class Project_AllocateHrsUnits
    Inherits System.Web.UI.Page

    ' Members the page calls and none of its pieces hold, written from their callers: the update
    ' rights its security read leaves in ViewState, the tasks that hang on a task through
    ' PredecessorTask, and the move of those tasks when the task they follow ends on another day.

    ''' <summary>
    ''' Applies the update rights that the security read put in ViewState: percent complete, memo
    ''' and notifications stay open unless the right is set to False.
    ''' </summary>
    Private Sub fp_ImplementUpdateSecurities()
        If ff_IsDenied("Allocate_Update_PercentComplete") Then txtPercentComplete.Enabled = False
        If ff_IsDenied("Allocate_Update_Memo") Then txtAllocateMemo.Enabled = False
        If ff_IsDenied("Allocate_Allow_Access_To_ Notifications") Then ImgNotifications.Enabled = False
    End Sub

    Private Function ff_IsDenied(ByVal pKey As String) As Boolean
        Return Me.ViewState.Item(pKey) IsNot Nothing AndAlso CBool(Me.ViewState.Item(pKey)) = False
    End Function

    ''' <summary>
    ''' Adds to pSelectedIDs (comma separated, in the literal form of pNodeGUID) every task that
    ''' follows the task pNodeGUID, directly or through other tasks, so that the predecessor list
    ''' never offers a task that already comes after the one being edited.
    ''' </summary>
    Private Sub fp_GetTaskIDsRecursively(ByVal pNodeGUID As String, ByRef pSelectedIDs As String)
        Dim ls_Node As String = ff_GuidIn(pNodeGUID)
        If ls_Node = "" Then Exit Sub
        For Each lo_Row As DataRow In ff_DependentTasks(ls_Node).Rows
            Dim ls_ID As String = ff_GuidIn(lo_Row("LineID") & "")
            Dim ls_Literal As String
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_Literal = "'" & ls_ID & "'"
            Else
                ls_Literal = "{guid {" & ls_ID & "}}"
            End If
            If ls_ID = "" OrElse ("," & pSelectedIDs & ",").Contains("," & ls_Literal & ",") Then Continue For
            pSelectedIDs = If(pSelectedIDs = "", ls_Literal, pSelectedIDs & "," & ls_Literal)
            fp_GetTaskIDsRecursively(ls_Literal, pSelectedIDs)
        Next
    End Sub

    ''' <summary>
    ''' True when a task that follows pLineID starts on or before pEndDate, the task's new end. The
    ''' task and its end are kept for fp_ChangePredecessorTask, which runs once the user agrees.
    ''' </summary>
    Private Function fp_CheckConflict(ByVal pLineID As String, ByVal pEndDate As String) As Boolean
        Dim ls_Node As String = ff_GuidIn(pLineID)
        If ls_Node = "" OrElse Not IsDate(pEndDate) Then Return False
        Dim lb_Conflict As Boolean = False
        For Each lo_Row As DataRow In ff_DependentTasks(ls_Node).Rows
            If IsDate(lo_Row("StartDate")) AndAlso CDate(lo_Row("StartDate")).Date <= CDate(pEndDate).Date Then lb_Conflict = True
        Next
        If lb_Conflict Then
            Me.ViewState.Item("DependentTasksOf") = ls_Node
            Me.ViewState.Item("DependentTasksAfter") = CDate(pEndDate).ToString("yyyy-MM-dd")
        End If
        Return lb_Conflict
    End Function

    ''' <summary>
    ''' Moves the tasks that follow the task kept by fp_CheckConflict: each starts its delay in days
    ''' after the end of the task it follows (a weekend start moves to Monday, as the page's own
    ''' delay rule does), keeps its length, and moves the tasks that follow it in turn.
    ''' </summary>
    Private Sub fp_ChangePredecessorTask()
        Dim ls_Node As String = Me.ViewState.Item("DependentTasksOf") & ""
        Dim ls_End As String = Me.ViewState.Item("DependentTasksAfter") & ""
        Me.ViewState.Item("DependentTasksOf") = Nothing
        Me.ViewState.Item("DependentTasksAfter") = Nothing
        If ls_Node = "" OrElse ls_End = "" Then Exit Sub
        Try
            fp_MoveDependentTasks(ls_Node, CDate(ls_End), New List(Of String) From {ls_Node})
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    Private Sub fp_MoveDependentTasks(ByVal pLineID As String, ByVal pEndDate As Date, ByVal pDone As List(Of String))
        For Each lo_Row As DataRow In ff_DependentTasks(pLineID).Rows
            Dim ls_ID As String = ff_GuidIn(lo_Row("LineID") & "")
            If ls_ID = "" OrElse pDone.Contains(ls_ID) Then Continue For
            pDone.Add(ls_ID)
            Dim li_Delay As Integer = If(IsNumeric(lo_Row("Delay")), CInt(lo_Row("Delay")), 0)
            Dim li_Length As Integer = 0
            If IsDate(lo_Row("StartDate")) AndAlso IsDate(lo_Row("EndDate")) Then li_Length = CInt((CDate(lo_Row("EndDate")).Date - CDate(lo_Row("StartDate")).Date).TotalDays)
            Dim ld_Start As Date = ff_SkipWeekend(pEndDate.Date.AddDays(li_Delay))
            Dim ld_End As Date = ff_SkipWeekend(ld_Start.AddDays(li_Length))
            Dim lo_Cmd As New OleDbCommand("UPDATE EmployeeProjectData SET StartDate = ?, EndDate = ?, LastUpdated = ? WHERE LineID = ?", CType(Session("cnGlobal"), OleDbConnection))
            lo_Cmd.Parameters.AddWithValue("p0", ld_Start)
            lo_Cmd.Parameters.AddWithValue("p1", ld_End)
            lo_Cmd.Parameters.AddWithValue("p2", TimeZone.CurrentTimeZone.ToUniversalTime(Now))
            lo_Cmd.Parameters.AddWithValue("p3", ff_GuidValue(ls_ID))
            If lo_Cmd.Connection.State = ConnectionState.Closed Then lo_Cmd.Connection.Open()
            lo_Cmd.ExecuteNonQuery()
            fp_MoveDependentTasks(ls_ID, ld_End, pDone)
        Next
    End Sub

    Private Function ff_SkipWeekend(ByVal pDate As Date) As Date
        If pDate.DayOfWeek = DayOfWeek.Saturday Then Return pDate.AddDays(2)
        If pDate.DayOfWeek = DayOfWeek.Sunday Then Return pDate.AddDays(1)
        Return pDate
    End Function

    ''' <summary>The tasks whose PredecessorTask is pLineID.</summary>
    Private Function ff_DependentTasks(ByVal pLineID As String) As DataTable
        Dim lo_Table As New DataTable
        Dim lo_Cmd As New OleDbCommand("SELECT LineID, StartDate, EndDate, Delay FROM EmployeeProjectData WHERE PredecessorTask = ?", CType(Session("cnGlobal"), OleDbConnection))
        lo_Cmd.Parameters.AddWithValue("p0", ff_GuidValue(pLineID))
        Using lo_Adapter As New OleDbDataAdapter(lo_Cmd)
            lo_Adapter.Fill(lo_Table)
        End Using
        Return lo_Table
    End Function

    ''' <summary>The GUID that a value or a SQL literal holds, as text without braces; "" if none.</summary>
    Private Shared Function ff_GuidIn(ByVal pValue As String) As String
        Dim lo_Match As Match = Regex.Match(pValue & "", "[0-9a-fA-F]{8}-[0-9a-fA-F]{4}-[0-9a-fA-F]{4}-[0-9a-fA-F]{4}-[0-9a-fA-F]{12}")
        Return If(lo_Match.Success, lo_Match.Value, "")
    End Function

    ''' <summary>A task ID as the provider keeps it: a Guid on SQL Server, braced text on JET.</summary>
    Private Function ff_GuidValue(ByVal pID As String) As Object
        If UCase(Session("gs_DataProvider")) = "SQL" Then Return New Guid(pID)
        Return "{" & pID & "}"
    End Function

    ''' <summary>
    ''' Opens the chosen allocation for editing: the grid row gives its LineID (cell 1, as on the
    ''' Project Center's allocation page) and the rest is read from EmployeeProjectData. The hidden
    ''' end date, delay and percent keep the loaded values, which the update compares against.
    ''' </summary>
    Protected Sub gridEmpControlData_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEmpControlData.SelectedIndexChanged
        Dim ls_ID As String = ff_GuidIn(gridEmpControlData.SelectedItem.Cells(1).Text)
        If ls_ID = "" Then Exit Sub
        Dim lo_Table As New DataTable
        Dim lo_Cmd As New OleDbCommand("SELECT * FROM EmployeeProjectData WHERE LineID = ?", CType(Session("cnGlobal"), OleDbConnection))
        lo_Cmd.Parameters.AddWithValue("p0", ff_GuidValue(ls_ID))
        Using lo_Adapter As New OleDbDataAdapter(lo_Cmd)
            lo_Adapter.Fill(lo_Table)
        End Using
        If lo_Table.Rows.Count = 0 Then Exit Sub
        Dim lo_Row As DataRow = lo_Table.Rows(0)

        lineid.Value = ls_ID
        Me.ViewState.Item("lineID") = ls_ID
        Me.ViewState.Item("ID") = lo_Row("ID") & ""
        txtEmployee.Text = lo_Row("EmployeeID") & ""
        txtProject.Text = lo_Row("ProjectID") & ""
        txtActivity.Text = lo_Row("ID") & ""
        hdnEmployee.Value = If(ff_IsSet(lo_Row("IsEmployeeGroup")), "IsGroup", "")
        If ff_IsSet(lo_Row("IsExpense")) Then
            hdnActivity.Value = If(ff_IsSet(lo_Row("IsItemGroup")), "ExpenseGroup", "Expense")
        Else
            hdnActivity.Value = If(ff_IsSet(lo_Row("IsItemGroup")), "ActivityGroup", "")
        End If
        txtControlUnits.Text = lo_Row("Units") & ""
        txtStartDate.Text = If(IsDate(lo_Row("StartDate")), CDate(lo_Row("StartDate")).ToShortDateString, "")
        txtEndDate.Text = If(IsDate(lo_Row("EndDate")), CDate(lo_Row("EndDate")).ToShortDateString, "")
        txtDelay.Text = If(IsNumeric(lo_Row("Delay")), CInt(lo_Row("Delay")).ToString, "0")
        txtPercentComplete.Text = If(IsNumeric(lo_Row("PercentComplete")), CInt(lo_Row("PercentComplete")).ToString, "0")
        txtAllocateMemo.Text = lo_Row("TextMemo") & ""
        If ddPriority.Items.FindByValue(lo_Row("Priority") & "") IsNot Nothing Then ddPriority.SelectedValue = lo_Row("Priority") & ""
        If txtStartDate.Text <> "" AndAlso txtEndDate.Text <> "" Then Me.ViewState.Item("Duration") = CInt((CDate(txtEndDate.Text) - CDate(txtStartDate.Text)).TotalDays)
        hdnEndDate.Value = txtEndDate.Text
        hdnDelay.Value = txtDelay.Text
        hdnPercentComplete.Value = txtPercentComplete.Text

        If ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString Then
            fp_fillPredecessorCombo(txtProject.Text.Trim)
        Else
            fp_fillPredecessorCombo(txtEmployee.Text.Trim)
        End If
        Dim ls_Predecessor As String = ff_GuidIn(lo_Row("PredecessorTask") & "")
        ddPredecessorTask.ClearSelection()
        For Each lo_Item As ListItem In ddPredecessorTask.Items
            If ls_Predecessor <> "" AndAlso ff_GuidIn(lo_Item.Value).ToUpper = ls_Predecessor.ToUpper Then lo_Item.Selected = True : Exit For
        Next

        Me.ViewState("AllocationViewMode") = "Edit"
        lnkSave.Visible = False
        lnkSave.Enabled = False
        lnkUpdate.Visible = True
        lnkUpdate.Enabled = True
        lnkDelete.Enabled = True
        ImgNotifications.Visible = True
        If Not ff_IsDenied("Allocate_Allow_Access_To_ Notifications") Then ImgNotifications.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('NotificationSubscribers.aspx?LineID=" & ls_ID & "','NotificationSubscribers','status=0,top=150,left=200,toolbar=0,height=400,scrollbars=1,resizable=1,width=600');Nwnd.focus();return false;")
    End Sub

    ''' <summary>
    ''' A click anywhere on a row works its Select button, the way the grid opens an allocation.
    ''' </summary>
    Protected Sub gridEmpControlData_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridEmpControlData.ItemDataBound
        If e.Item.ItemType = ListItemType.Item OrElse e.Item.ItemType = ListItemType.AlternatingItem OrElse e.Item.ItemType = ListItemType.SelectedItem Then
            For Each lo_Cell As TableCell In e.Item.Cells
                For Each lo_Control As Control In lo_Cell.Controls
                    If TypeOf lo_Control Is LinkButton AndAlso CType(lo_Control, LinkButton).CommandName = "Select" Then
                        e.Item.Attributes.Add("onclick", Page.ClientScript.GetPostBackClientHyperlink(lo_Control, ""))
                        e.Item.Style("cursor") = "pointer"
                        Exit Sub
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' The grid's column headers follow the custom labels on every request.
    ''' </summary>
    Protected Sub gridEmpControlData_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEmpControlData.Load
        If gridEmpControlData.Columns.Count > 6 Then fp_ImplementCustomLabels()
    End Sub

    Private Shared Function ff_IsSet(ByVal pValue As Object) As Boolean
        Return Not IsDBNull(pValue) AndAlso pValue IsNot Nothing AndAlso CStr(pValue) <> "" AndAlso CStr(pValue) <> "0" AndAlso CStr(pValue).ToUpper <> "FALSE"
    End Function
End Class
End Namespace
