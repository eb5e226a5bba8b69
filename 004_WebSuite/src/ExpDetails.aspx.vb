Imports System.Data
Imports System.Data.OleDb
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class ExpDetails
    Inherits BasePage

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init

        InitializeComponent()

    End Sub

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here

        If Not Session.Item("ID") = Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' A user without the view permission gets only the message. The grid is never filled.
        If Session.Item("ViewExpDetails_BR") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Page)

        'Check if page is just loaded
        If Not Page.IsPostBack Then

            fp_PopulateGrid()

            'This procedure sets the Custom Label values instead of accessing
            'them via code everytime, refer to Global Procedures for more
            'information on Custom Labels
            fp_SetCustomLabels()

            fp_ApplySecurity(Session.Item("gs_UserID"))

        End If

        ' The memo permission is stored in session on first load and applied again on every
        ' postback.
        txtELMemo.Enabled = CBool(Session("giELAllowMemo"))

        ' This runs after fp_ApplySecurity on every load, so the Save button ends up in whatever
        ' state AllowUpdate_BR gives it.
        If Session("AllowUpdate_BR") = False Then
            lnkSave.Enabled = False
        Else
            lnkSave.Enabled = True
        End If

    End Sub

    Private Sub fp_SetCustomLabels()

        ' Columns 5 to 7 must stay the project, employee and expense-code ID columns, because
        ' their headers are taken from the custom labels.
        gridED.Columns(5).HeaderText = Session("gs_Project_CusLabels_0").ToString & " ID"
        gridED.Columns(6).HeaderText = Session("gs_Employee_CusLabels_0").ToString & " ID"
        gridED.Columns(7).HeaderText = Session.Item("EC_CustomLabel").ToString & " ID"
        gridED.DataBind()

    End Sub

    Private Sub fp_PopulateGrid()
        'Purpose: Populate the Expense Entry grid
        'Argmnts: None
        'Forms: Payments.aspx
        'Notes: Created              07/08/2003
        '       Modified             07/09/2003       1836

        'Purpose of this procedure is to populate the datagrid
        'control. This procedure collects the individual EL
        'items, based on the ProjectID, from the ExpenseLog table
        'and binds it to the gridED datagrid. While in edit mode,
        'this procedure also gets called after an update in order
        'to display latest billing amount for EL item.
        Dim strSQL As New StringBuilder
        Dim daExpenseLog As OleDbDataAdapter = Nothing
        Dim dtExpenseDetails As New DataTable

        Try

            'Query the ExpenseLog table and retrieve the following fields
            strSQL.Append("SELECT ELID, ELDate, ProjectID, EmployeeID, ExpID, ELDescription, ELUnits, ")
            strSQL.Append("ELCost, ELMarkup, ELTaxFlag, ELChgAmt, ElPosted, ELBillable, ")
            strSQL.Append("ELBilled, ELTax1, ELTax2, ELTax3 , ELMemo ")
            '12/03/2010 added for billing split enhancement
            strSQL.Append(", BRID ")
            ' VendorBill is returned as 0 or 1. The Jet branch also treats an empty string as no
            ' vendor bill.
            If Session("gs_DataProvider").ToString.Trim.ToUpper = "SQL" Then
                strSQL.Append(", CASE WHEN VendorBillID IS NULL THEN 0 ELSE 1 END ")
            Else
                strSQL.Append(", IIF(VendorBillID IS NULL OR VendorBillID = '',0,1) ")
            End If

            strSQL.Append("AS VendorBill, ELXtra, ELMemoFlag,ELCostForeign,CurrencyMultiplier FROM ExpenseLog ")
            'Make sure that the marked billed items are included. Otherwise the item was removed from the datagrid
            'upon the mark billed click event, but a requery of the datagrid in this procedure removes the EL item
            'from the datagrid (not updated yet in SQL table yet).
            strSQL.Append("WHERE (((ELBilled)='L') AND ")
            If Session("ReturnURL") = "ManualInvoice.aspx" Then
                ' Passing the value through New Guid gives it a standard format, and throws if the
                ' stored value is not a GUID.
                Dim sSessionGUID As String = New Guid(Session("ExpDetails_SessionGUID").ToString).ToString
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        strSQL.Append(" ( BRID = {guid {" & sSessionGUID & "}} ) AND ")
                    Case Else
                        strSQL.Append(" ( BRID = '{" & sSessionGUID & "}' ) AND ")
                End Select
            End If
            ' OLE DB parameters are bound by position, not by name, so this must stay the only "?"
            ' in the query.
            strSQL.Append("((ProjectID)= ?) ")

            'Select only posted entries
            strSQL.Append("AND ((ELPosted)=-1)) ")
            strSQL.Append(" ORDER BY ELDate;")

            daExpenseLog = New OleDbDataAdapter(strSQL.ToString, CType(Session.Item("cnGlobal"), OleDbConnection))
            daExpenseLog.SelectCommand.Parameters.AddWithValue("@ProjectID", Session.Item("BR_TEDProjectID").ToString)
            daExpenseLog.Fill(dtExpenseDetails)

            gp_BindGrid(gridED, dtExpenseDetails)

            'This variable is used in the Sort event
            'handler of the datagrid
            Session("ExpenseDetails") = dtExpenseDetails

        Catch ex As Exception

        Finally
            strSQL = Nothing
            If daExpenseLog IsNot Nothing Then daExpenseLog.Dispose()
            dtExpenseDetails.Dispose()

        End Try

    End Sub

    Private Sub fp_Return()
        'Purpose: Return to the previous page
        'Argmnts: None
        'Forms: Payments.aspx
        'Notes: Created              07/08/2003       1836
        '       Modified             07/09/2003       1836

        'This purpose of this procedure is to return 
        ' to the user to the previous page

        'Clear the EL item array list as the user may select a 
        'different Revenue ID in TED and the items may have changed
        Session("BR_TEDProjectID") = Nothing
        Session("ExpenseDetails") = Nothing
        Session("BR_SelectedBillNo") = Nothing
        Session("BR_TEDProjectName") = Nothing
        Session("BR_TEDClientID") = Nothing
        'Clear the Browser window's Navigate history so as to
        'prevent user from clicking the Forward button
        Me.MaintainScrollPositionOnPostBack = False
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpDetails), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")

    End Sub

    Private Sub fp_UpdateExpenseEntries()
        'Purpose: Update Employee/Expense Entry data
        'Argmnts: None
        'Forms: Payments.aspx
        'Notes: Created              07/10/2003       1836

        'This purpose of this procedure is to update the ExpenseLog
        'based on any changes to the Description, Mark Bill
        'or Bill fields. This procedure also updates the internal
        'arraylist (Selected Payments) to these changes.

        Dim datExpenseLog As DataTable = Session.Item("ExpenseDetails")
        Dim drEmployee() As DataRow
        Dim mb_Bill, mb_Exclude As Boolean
        Dim strSQL As New StringBuilder
        Dim cmdUpdate As OleDbCommandBuilder = Nothing
        Dim daUpdate As OleDbDataAdapter = Nothing

        Try

            'Query the ExpenseDetails table and retrieve the following fields
            strSQL.Append("SELECT ELID, ELDate, ProjectID, EmployeeID, ExpID, ELDescription, ELUnits, ")
            strSQL.Append("ELCost, ELMarkup, ELTaxFlag, ELChgAmt, ElPosted, ELBillable, ")
            strSQL.Append("ELBilled, ELTax1, ELTax2, ELTax3, ELMemo, ELMemoFlag ")
            '12/03/2010 added for billing split enhancement
            strSQL.Append(", BRID ")
            strSQL.Append(", CurrencyMultiplier, ELCostForeign ")

            strSQL.Append("FROM ExpenseLog;")

            ' The command builder derives the UPDATE statements from this SELECT. ELID must remain
            ' in it so each row can be matched when the table is written back.
            daUpdate = New OleDbDataAdapter(strSQL.ToString, CType(Session.Item("cnGlobal"), OleDbConnection))
            cmdUpdate = New OleDbCommandBuilder(daUpdate)

            ' The memo box belongs to the selected row only, so its text is put into that row
            ' before the grid loop saves everything.
            If Not gridED.SelectedItem Is Nothing Then
                drEmployee = datExpenseLog.Select("ELID='" & gridED.SelectedItem.Cells(1).Text & "'")

                If drEmployee.Length > 0 Then
                    drEmployee(0).BeginEdit()
                    drEmployee(0)("ELMemo") = txtELMemo.Text.Trim
                    If txtELMemo.Text.Trim = "" Then
                        drEmployee(0)("ELMemoFlag") = 0
                    Else
                        drEmployee(0)("ELMemoFlag") = -1
                    End If

                    drEmployee(0).EndEdit()
                End If
            End If

            For intIndex As Integer = 0 To gridED.Items.Count - 1

                Dim gsELEntryID As String = gridED.Items(intIndex).Cells(1).Text
                ' Every grid row is expected to have its ELID in the cached table, because both
                ' come from the same query.
                drEmployee = datExpenseLog.Select("ELID='" & gsELEntryID & "'")

                'Return the cell value based on the grid, row and column
                'values
                mb_Exclude = CBool(ff_GetTemplateCellValue(intIndex, "chkExclude", False))
                mb_Bill = CBool(ff_GetTemplateCellValue(intIndex, "chkMarkBilled", False))

                'If exclude checkbox is checked then mark it Nobilled ("N")
                drEmployee(0).BeginEdit()
                ' Exclude takes priority over Mark Billed. "N" clears BRID, "P" keeps it, and "L"
                ' (still unbilled) ties the row to this session's GUID. The grid query lists only
                ' "L" rows, so rows set to "N" or "P" drop out on the next refresh.
                If mb_Exclude = True Then
                    drEmployee(0)("ELBilled") = "N"
                    '12/07/2010
                    drEmployee(0)("BRID") = DBNull.Value
                ElseIf mb_Bill = True Then
                    drEmployee(0)("ELBilled") = "P"
                Else
                    drEmployee(0)("ELBilled") = "L"
                    '10/29/2010
                    drEmployee(0)("BRID") = Session("ExpDetails_SessionGUID")
                End If
                If Convert.ToBoolean(ff_GetTemplateCellValue(intIndex, "chkBillable", False)) Then
                    drEmployee(0)("ELBillable") = -1
                Else
                    drEmployee(0)("ELBillable") = 0
                End If
                ' Units, cost and markup are rounded to the session's decimal count by formatting
                ' them and converting back. Cost goes through FormatCurrency, so the conversion
                ' parses a currency string in the current culture.
                drEmployee(0)("ELUnits") = CDbl(FormatNumber(ff_GetTemplateCellValue(intIndex, "txtUnits", True), CInt(Session("No_Decimals"))))
                drEmployee(0)("ELCost") = CDec(FormatCurrency(ff_GetTemplateCellValue(intIndex, "txtCost", True), CInt(Session("No_Decimals"))))
                drEmployee(0)("ELMarkup") = CDbl(FormatNumber(ff_GetTemplateCellValue(intIndex, "txtMU", True), CInt(Session("No_Decimals"))))

                'Recalculate Billing Amount based on Units, Fixed Cost
                'Markup and Tax
                If drEmployee(0)("ELUnits").ToString <> "" Then
                    drEmployee(0)("ELChgAmt") = CDbl(drEmployee(0)("ELUnits"))

                End If

                If drEmployee(0)("ELCost").ToString <> "" Then
                    drEmployee(0)("ELChgAmt") = CDbl(drEmployee(0)("ELChgAmt")) * CDbl(drEmployee(0)("ELCost"))

                End If

                If drEmployee(0)("ELMarkup").ToString <> "" Then
                    drEmployee(0)("ELChgAmt") = CDbl(drEmployee(0)("ELChgAmt")) * (1 + CDbl(drEmployee(0)("ELMarkup")) / 100)

                End If

                ' The taxes are added together into one factor rather than applied one after
                ' another. So 5% and 3% give 1.08, not 1.05 × 1.03.
                Dim tax As Double = 1

                If drEmployee(0)("ELTax1").ToString <> "" Then
                    tax = tax + CDbl(drEmployee(0)("ELTax1")) / 100
                End If
                If drEmployee(0)("ELTax2").ToString <> "" Then
                    tax = tax + CDbl(drEmployee(0)("ELTax2")) / 100
                End If
                If drEmployee(0)("ELTax3").ToString <> "" Then
                    tax = tax + CDbl(drEmployee(0)("ELTax3")) / 100
                End If

                ' The final charge is rounded the same way as cost.
                drEmployee(0)("ELChgAmt") = CDec(FormatCurrency(CDbl(drEmployee(0)("ELChgAmt")) * tax, CInt(Session("No_Decimals"))))
                ' Foreign cost = multiplier × the rounded local cost. For example, 1.25 × 40.00 =
                ' 50.00.
                drEmployee(0)("ELCostForeign") = drEmployee(0)("CurrencyMultiplier") * drEmployee(0)("ELCost")

                drEmployee(0).EndEdit()

            Next

            'Update the Expense Details table
            daUpdate.Update(datExpenseLog)

            'This variable is used in the Sort event
            'handler of the datagrid
            Session("ExpenseDetails") = datExpenseLog

            'The purpose of this session variable is to save
            'the fact that Expense Details table updated
            Session("BR_ENTRIES_UPDATED") = "ENTRYDETAILS_UPDATED"

            ' The grid is rebound after the save so that recalculated charges show and rows no
            ' longer marked "L" disappear.
            fp_PopulateGrid()

        Catch ex As Exception
            Me.MaintainScrollPositionOnPostBack = False
            Me.Page.ClientScript.RegisterStartupScript(GetType(ExpDetails), "Save Error", "<script language=Javascript> alert('The expense entries could not be saved. Please check the values entered and try again.'); </script>")

        Finally
            datExpenseLog.Dispose()
            daUpdate.Dispose()
            cmdUpdate.Dispose()
            strSQL = Nothing

        End Try

    End Sub

    Private Function ff_GetTemplateCellValue(ByVal rowID As Integer, ByVal controlName As String, Optional ByVal IsTextBox As Boolean = False) As Object
        'Purpose: Return a DataGrid cell value
        'Argmnts: rowID     DataGrid row ID
        '         controlName
        '         IsTextBox  Boolean value that specifies whether
        '                    to return a textbox value or a checkbox
        '                    value
        'Returns: A control value
        'Forms: Payments.aspx, Expense Details
        'Notes: Created             07/08/2003

        'Purpose of this function is to return a control value for be it
        'the TextBox control or the CheckBox control
        Dim ret As Object = "0"
        Dim rowIDStr As String

        ' Each grid row's controls are found by their generated name, gridED$ctlNN$control, where
        ' NN is the row index plus 2, padded to two digits. Row 0 maps to ctl02, row 7 to ctl09
        ' and row 8 to ctl10. If the control is not found, "0" is returned, which CBool reads as
        ' False.
        If rowID <= 7 Then
            'we need to pad a zero because there is no leading zero
            rowIDStr = "0" & (rowID + 2)
        Else
            rowIDStr = (rowID + 2)
        End If

        If IsTextBox = False Then

            Dim c1 As CheckBox = CType(Me.FindControl("gridED$ctl" & rowIDStr & "$" & controlName), CheckBox)

            If c1 IsNot Nothing Then
                ret = c1.Checked
            End If

        Else
            Dim txtUnit As TextBox = CType(Me.FindControl("gridED$ctl" & rowIDStr & "$" & controlName), TextBox)

            If txtUnit IsNot Nothing Then
                ret = txtUnit.Text
            End If
        End If

        Return ret

    End Function

    '08/20/2006
    Private Sub gridED_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridED.ItemDataBound
        Select Case e.Item.ItemType
            Case ListItemType.Item, ListItemType.AlternatingItem, ListItemType.EditItem
                If e.Item.FindControl("chkExclude") IsNot Nothing Then
                    CType(e.Item.FindControl("chkExclude"), CheckBox).Attributes.Add("onclick", "javascript: toggleExcludeCheckBox('" & CType(e.Item.FindControl("chkExclude"), CheckBox).ClientID & "','gridED');")
                    CType(e.Item.FindControl("chkMarkBilled"), CheckBox).Attributes.Add("onclick", "javascript: toggleBillCheckBox('" & CType(e.Item.FindControl("chkMarkBilled"), CheckBox).ClientID & "','gridED');")
                End If
                If CType(e.Item.FindControl("txtCost"), TextBox) IsNot Nothing Then
                    ' Each Focus call replaces the one before. When all three boxes exist, the
                    ' markup box on the first row ends up with the focus.
                    If e.Item.ItemIndex = 0 Then
                        CType(e.Item.FindControl("txtCost"), TextBox).Focus()
                    End If
                    CType(e.Item.FindControl("txtCost"), TextBox).Attributes.Add("onblur", "javascript:ValidateData(this)")
                End If
                If CType(e.Item.FindControl("txtUnits"), TextBox) IsNot Nothing Then
                    If e.Item.ItemIndex = 0 Then
                        CType(e.Item.FindControl("txtUnits"), TextBox).Focus()
                    End If
                    CType(e.Item.FindControl("txtUnits"), TextBox).Attributes.Add("onblur", "javascript:ValidateData(this)")
                End If
                If CType(e.Item.FindControl("txtMU"), TextBox) IsNot Nothing Then
                    If e.Item.ItemIndex = 0 Then
                        CType(e.Item.FindControl("txtMU"), TextBox).Focus()
                    End If
                    CType(e.Item.FindControl("txtMU"), TextBox).Attributes.Add("onblur", "javascript:ValidateData(this)")
                End If
        End Select

    End Sub

    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        'Purpose: Save an EL entry
        'Argmnts: sender, e   Provides information about the event
        'Notes: Created              07/09/2003

        'This purpose of this procedure is to update
        'the Expense Entries, calling the procedure
        'which does the actual update.
        fp_UpdateExpenseEntries()

    End Sub

    Private Sub gridED_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridED.SortCommand
        'Purpose: Sort a specified DataGrid column
        'Argmnts: source  Object that raised the event
        '         e       Provides information about the event
        'Notes: Created              07/08/2003       1886
        '       Modified             07/10/2003       1886

        'This procedure sorts the datagrid - it toggles between
        'ascending and descending order for a particular column
        Dim myDataView As DataView = Nothing
        Dim sSort As String

        Try

            ' Clicking the same column again flips between ascending and descending. A different
            ' column always starts ascending.
            If Session("EDLastSortField") = e.SortExpression.ToString Then
                'Check the sort order. If its ascending then 
                'change it to descending and vice versa.
                If Session("EDLastSortOrder") = "ASC" Then
                    sSort = e.SortExpression.ToString & " " & "DESC"
                    Session("EDLastSortOrder") = "DESC"

                Else
                    sSort = e.SortExpression.ToString & " " & "ASC"
                    Session("EDLastSortOrder") = "ASC"

                End If

            Else
                'If this is the first time that this column is sorted, then
                'set it to ascending order ("ASC")
                sSort = e.SortExpression.ToString & " " & "ASC"
                Session("EDLastSortOrder") = "ASC"
            End If

            ' The view is built on the cached table, so sorting shows cached values and does not
            ' query the database again.
            myDataView = New DataView(CType(Session("ExpenseDetails"), DataTable))
            myDataView.Sort = sSort

            gridED.DataSource = myDataView
            gridED.DataBind()

            Session("EDLastSortField") = e.SortExpression.ToString

        Catch ex As Exception

        Finally
            myDataView.Dispose()

        End Try

    End Sub

    Private Sub lnkReturn_Click(sender As Object, e As EventArgs) Handles lnkReturn.Click
        'Purpose: Return to the previous page
        'Argmnts: sender, e   Provides information about the event
        'Forms: Payments.aspx
        'Notes: Created              07/10/2003       1836

        'The purpose of this procedure is to
        'call the return procedure (fp_Return)
        fp_Return()


    End Sub

    Protected Sub gridED_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gridED.SelectedIndexChanged

        Try

            Dim drEntry As DataRow
            Dim datEntries As DataTable = Session.Item("ExpenseDetails")

            drEntry = Nothing
            If Not Session.Item("PreviousEL") Is Nothing Then
                ' PreviousEL holds the ELID of the row selected last. Its memo is
                ' written back from the text box before the box is refilled for the newly selected
                ' row.
                Dim drPrevious() As DataRow = datEntries.Select("ELID='" & Session.Item("PreviousEL").ToString & "'")
                If drPrevious.Length > 0 Then
                    drEntry = drPrevious(0)
                End If
                If Not drEntry Is Nothing Then
                    drEntry.BeginEdit()
                    'Ensure memo is saved on navigation to next record in grid
                    drEntry("ELMemo") = txtELMemo.Text.Trim
                    If txtELMemo.Text.Trim = "" Then
                        drEntry("ELMemoFlag") = 0
                    Else
                        drEntry("ELMemoFlag") = -1
                    End If

                    drEntry.EndEdit()
                End If

            End If

            'Populate only for a selected item
            If Not gridED.SelectedItem Is Nothing Then
                'Save the previously selected EL entry's ID
                Session.Item("PreviousEL") = gridED.SelectedItem.Cells(1).Text

                'Select the appropriate row based on the item
                'selected in the grid
                Try

                    drEntry = datEntries.Select("ELID='" & gridED.SelectedItem.Cells(1).Text & "'")(0)

                    'Populate fields
                    If Not drEntry Is Nothing Then
                        txtELMemo.Text = CRTF2Text(drEntry("ELMemo").ToString.Trim)
                    End If

                    ' "&nbsp;" is the placeholder for an empty memo, so it is cleared rather than
                    ' shown.
                    If txtELMemo.Text = "&nbsp;" Then
                        txtELMemo.Text = ""
                    End If

                Catch ex As Exception
                    txtELMemo.Text = ""
                End Try

            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub fp_ApplySecurity(ByVal UID As String)

        Session.Item("giELAllowMemo") = True
        Session.Item("giELAllowUpdate") = True
        ' For the supervisor user, or when security is off, both permissions stay True.
        If Not Session.Item("gs_UserID").ToString.Trim.ToUpper = "SUPERVISOR" And Session.Item("gb_SecurityOn") = True Then
            Dim l_sSecurity As String
            Dim saSecuritySettings() As String

            l_sSecurity = gf_GetSecuritySettings(SecurityModuleID.TimeEntry, UID, CType(Session.Item("cnGlobal"), OleDbConnection), True, False)

            ' The settings come back as one "|"-separated string. Field 16 controls memo editing
            ' and field 1 controls updates, and both are read only when more than 16 fields are
            ' present.
            saSecuritySettings = l_sSecurity.Split("|"c)

            If saSecuritySettings.Length > 16 Then
                If saSecuritySettings(16) = 0 Then
                    Session.Item("giELAllowMemo") = False
                End If
            End If
            If saSecuritySettings.Length > 16 Then
                If saSecuritySettings(1) = 0 Then
                    Session.Item("giELAllowUpdate") = False
                End If

            End If
        End If

        If Session.Item("giELAllowUpdate") = False Then
            lnkSave.Enabled = False
        End If

    End Sub
    '05/05/2011
    Protected Sub Page_LoadComplete(sender As Object, e As EventArgs) Handles Me.LoadComplete
        ' LoadComplete runs after postback events. This means the lock is applied again after any
        ' sort or save has rebound the grid.
        For k As Integer = 0 To gridED.Items.Count - 1
            If Not gridED.Items(k).Cells(4).Text = "" Then
                If Not Session.Item("gs_ClosingDate").ToString.Trim = "" Then
                    ' Rows dated on or before the closing date are disabled. A blank closing date
                    ' or a blank date cell leaves the row editable.
                    If CDate(gridED.Items(k).Cells(4).Text) <= CDate(Session.Item("gs_ClosingDate")) Then
                        gridED.Items(k).Enabled = False
                    End If
                End If
            End If
        Next

    End Sub
End Class
