' Part of the page class br that swaps a project billing grid for a drill-down of one project's
' time entries or expense entries, and back again. The Show handlers get the row from the clicked
' control's client ID and remember its project in ViewState("BRProjectID"). They then build a
' provider-specific query, fetch one page of rows, apply the stored sort, bind the shared
' gridTEDetails and hide the main panels. Time and expense views share that grid, so currentMode
' decides the header labels and whether the OT column shows. fp_CloseTED restores the panels and
' runs the matching update and after-close routines for the current mode.
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web

Partial Class br
    Inherits BasePage

    ''' <summary>
    ''' Shared, so one value is held by the type for every user and request rather than per page;
    ''' True sorts the detail views ascending and False descending.
    ''' </summary>
    Private Shared fp_toggle As Boolean

    ''' <summary>
    ''' Relabels columns by fixed position 4 through 10, so the grid markup must keep at least
    ''' eleven columns in that order. The OT column is found by its exact header markup instead,
    ''' shown for time entries and hidden for expenses.
    ''' </summary>
    Private Sub fp_HandleGridHeaderText()
        If currentMode.Value = "Time" Then
            gridTEDetails.Columns(4).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
            gridTEDetails.Columns(5).HeaderText = Session("gs_Employee_CusLabels_0") & " ID"
            gridTEDetails.Columns(6).HeaderText = Session("Activity_CustomLabel") & " ID"
            gridTEDetails.Columns(7).HeaderText = "<span Title='B-Hrs'>B-Hrs</span>"
            gridTEDetails.Columns(8).HeaderText = "Cost Rate"
            gridTEDetails.Columns(9).HeaderText = "Bill Rate"
            gridTEDetails.Columns(10).HeaderText = "Amount"

            For i As Integer = 0 To gridTEDetails.Columns.Count - 1
                If gridTEDetails.Columns(i).HeaderText = "<span Title='Overtime'>OT</span>" Then
                    gridTEDetails.Columns(i).Visible = True
                End If
            Next
        Else
            gridTEDetails.Columns(4).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
            gridTEDetails.Columns(5).HeaderText = Session("gs_Employee_CusLabels_0") & " ID"
            gridTEDetails.Columns(6).HeaderText = Session("EC_CustomLabel") & " ID"
            gridTEDetails.Columns(7).HeaderText = "Units"
            gridTEDetails.Columns(8).HeaderText = "Cost"
            gridTEDetails.Columns(9).HeaderText = "Markup"
            gridTEDetails.Columns(10).HeaderText = "Amount"

            For i As Integer = 0 To gridTEDetails.Columns.Count - 1
                If gridTEDetails.Columns(i).HeaderText = "<span Title='Overtime'>OT</span>" Then
                    gridTEDetails.Columns(i).Visible = False
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Clearing the stored project forces ShowTimeDetails down the branch that reads the row from
    ''' the sender and fetches page 0.
    ''' </summary>
    Protected Sub fp_GridBRShowTimeDetails(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ViewState("BRProjectID") = Nothing
        ShowTimeDetails(sender, e)
    End Sub
    Protected Sub ShowTimeDetails(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim ProjectID As String
        Dim pSQl As String
        Dim pTimeDetails As DataTable
        Dim IDX As Integer

        'initialize
        txtBufferState.Value = "0"
        currentMode.Value = "Time"
        PageTitleMode.Value = "Time"
        ' The same ddRows value is also passed to the data access call as the page size, so grid
        ' paging and fetched rows stay in step.
        gridTEDetails.PageSize = CInt(ddRows.SelectedValue)


        If Session("ViewTD_BR") = False Then
            Alert.Show("You do not have permission to view time details.", "", False, "", Me.Page.Title)
            Exit Sub
        End If

        ' A null project means a fresh click from a gridBR row; otherwise the stored project is
        ' reused, as when paging or sorting, and the grid's current PageIndex is fetched.
        If Me.ViewState("BRProjectID") Is Nothing Then

            'Get Row Index
            Dim iButtonID As String = sender.clientid
            ' The row number is taken from the nested control's client ID, e.g.
            ' "gridBR_ctl05_gridTimeDetails" becomes "05", then 5, and after subtracting 2 it is
            ' gridBR.Rows(3).
            iButtonID = iButtonID.Replace("gridBR_ctl", "")
            iButtonID = iButtonID.Replace("_gridTimeDetails", "")
            ' A non-numeric remainder leaves silently, after currentMode and the titles have
            ' already been set to Time.
            If Not IsNumeric(iButtonID) Then Exit Sub

            'convert string to integer
            IDX = CInt(iButtonID)

            'subtract by 2 b/c of row offset
            IDX = IDX - 2

            'update hidden field
            CurrentRowIndex.Value = IDX

            'update row back ground color
            gridBR.Rows(IDX).Style.Item("background-color") = "#FFD9C6"

            'get project id
            ProjectID = Server.HtmlDecode(mdlWebUI.gp_GetCellText(gridBR.Rows(IDX), "ProjectID"))
            ' Storing the project here sends later calls for this view through the Else branch.
            Me.ViewState("BRProjectID") = ProjectID

            'build query
            pSQl = ff_BuildTEDetailsSQL(ProjectID)

            'get time details
            pTimeDetails = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), pSQl, 0, CShort(ddRows.SelectedValue), 1000, True)

        Else

            'get project id
            ProjectID = CStr(Me.ViewState("BRProjectID"))

            'build query
            pSQl = ff_BuildTEDetailsSQL(ProjectID)

            'get time details
            pTimeDetails = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), pSQl, CShort(gridTEDetails.PageIndex), CShort(ddRows.SelectedValue), 1000, True)

        End If

        'Records returned?
        If Not pTimeDetails Is Nothing AndAlso pTimeDetails.Rows.Count() > 0 Then
            ' Headers are only relabelled when rows exist, so an empty result leaves the grid
            ' labelled for the previous mode.
            fp_HandleGridHeaderText()

            Dim dv As DataView = pTimeDetails.DefaultView
            ' An empty or missing SortField keeps the query's own order; ToTable then copies the
            ' rows in the view's order so the bound table and the ViewState copy match.
            If Me.ViewState("SortField") <> "" Then
                If fp_toggle Then
                    dv.Sort = Me.ViewState("SortField") & " ASC"
                Else
                    dv.Sort = Me.ViewState("SortField") & " DESC"
                End If
            End If
            pTimeDetails = dv.ToTable()
            gridTEDetails.DataSource = pTimeDetails
            gridTEDetails.DataBind()

            ' The sorted page is kept in ViewState("TimeDetails") for use on later postbacks.
            Me.ViewState("TimeDetails") = pTimeDetails
            'Show time details panel
            pnlactionstrip.Style.Item("display") = "none"
            ' Hiding the action strip, selection panel and main grid while showing the toolbar and
            ' detail div is reversed in fp_CloseTED.
            selectionPanel.Style.Item("display") = "none"
            pnlBRGrid.Style.Item("display") = "none"
            pnlTEDToolbar.Style.Item("display") = "block"
            divTEDetails.Style.Item("display") = "block"

        Else
            ' Reached for both a null table and zero rows; the panels stay as they were.
            Alert.Show("Either there are no " + Session("TECustomLabel") + "(s) associated with the selected " + Session("gs_Project_CusLabels_0").ToString.ToLower + " or your security or filter settings prevent you from viewing the details.", "", False, "", Me.Page.Title)

        End If

    End Sub
    ''' <summary>
    ''' Same reset as fp_GridBRShowTimeDetails, so a fresh click always starts at page 0 of the
    ''' chosen project.
    ''' </summary>
    Protected Sub fp_GridBRShowExpenseDetails(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ViewState("BRProjectID") = Nothing
        ShowExpenseDetails(sender, e)
    End Sub

    ''' <summary>
    ''' Follows the same steps as ShowTimeDetails with the expense query, the ViewExpDetails_BR
    ''' permission and ViewState("ExpenseDetails").
    ''' </summary>
    Protected Sub ShowExpenseDetails(ByVal sender As Object, ByVal e As System.EventArgs)


        Dim ProjectID As String
        Dim pSQl As String
        Dim pExpenseDetails As DataTable
        Dim IDX As Integer


        txtBufferState.Value = "0"
        currentMode.Value = "Expense"
        PageTitleMode.Value = "Expense"

        gridTEDetails.PageSize = CInt(ddRows.SelectedValue)

        'Can this employee view the expense details?
        If Session("ViewExpDetails_BR") = False Then
            Alert.Show("You do not have permission to view expense details.", "", False, "", Me.Page.Title)
            Exit Sub
        End If

        If Me.ViewState("BRProjectID") Is Nothing Then

            ' The client ID is stripped the same way as for time details, e.g.
            ' "gridBR_ctl04_gridExpenseDetails" gives 4, then row 2.
            Dim iButtonID As String = sender.clientid
            iButtonID = iButtonID.Replace("gridBR_ctl", "")
            iButtonID = iButtonID.Replace("_gridExpenseDetails", "")

            'convert string to integer
            IDX = CInt(iButtonID)

            'subtract by 2 b/c of row offset
            IDX = IDX - 2

            'update hidden field
            CurrentRowIndex.Value = IDX

            'update row back ground color
            gridBR.Rows(IDX).Style.Item("background-color") = "#FFD9C6"

            'get project id
            ProjectID = Server.HtmlDecode(mdlWebUI.gp_GetCellText(gridBR.Rows(IDX), "ProjectID"))
            Me.ViewState("BRProjectID") = ProjectID

            'build query
            pSQl = ff_BuildELDetailsSQL(ProjectID)

            'get expense details
            pExpenseDetails = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), pSQl, 0, CShort(ddRows.SelectedValue), 1000, True)

        Else

            'get project id
            ProjectID = CStr(Me.ViewState("BRProjectID"))

            'build query
            pSQl = ff_BuildELDetailsSQL(ProjectID)

            'get expense details
            pExpenseDetails = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), pSQl, CShort(gridTEDetails.PageIndex), CShort(ddRows.SelectedValue), 1000, True)

        End If


        If Not pExpenseDetails Is Nothing AndAlso pExpenseDetails.Rows.Count() > 0 Then
            fp_HandleGridHeaderText()

            Dim dv As DataView = pExpenseDetails.DefaultView
            If Me.ViewState("SortField") <> "" Then
                If fp_toggle Then
                    dv.Sort = Me.ViewState("SortField") & " ASC"
                Else
                    dv.Sort = Me.ViewState("SortField") & " DESC"
                End If
            End If
            pExpenseDetails = dv.ToTable()
            gridTEDetails.DataSource = pExpenseDetails
            gridTEDetails.DataBind()

            Me.ViewState("ExpenseDetails") = pExpenseDetails
            'Show expense details panel
            pnlactionstrip.Style.Item("display") = "none"
            selectionPanel.Style.Item("display") = "none"
            pnlBRGrid.Style.Item("display") = "none"
            pnlTEDToolbar.Style.Item("display") = "block"
            divTEDetails.Style.Item("display") = "block"
        Else
            Alert.Show("Either there are no " + Session("ELCustomLabel") + " entries associated with the selected " + Session("gs_Project_CusLabels_0").ToString.ToLower + " or your security or filter settings prevent you from viewing the details.", "", False, "", Me.Page.Title)
        End If

    End Sub
    ''' <summary>
    ''' Amount is rate times hours times WUD plus the same product times the summed tax percentages.
    ''' E.g. rate 100, 2 hours, WUD 1, taxes 5, 3 and 0 give 200 + 16 = 216. Constant zero columns
    ''' ELCostForeign and CurrencyMultiplier make the result carry the same columns as the expense
    ''' query.
    ''' </summary>
    Private Function ff_BuildTEDetailsSQL(ByVal pProjectID As String) As String


        Dim sSQL As String = "SELECT TEID, TEDate, ProjectID, EmployeeID, ActivityID, TEHours, "
        sSQL += "TECostRate, TEBillRate, TEOT, TEBill as Billable "
        ' The SQL provider rounds a DECIMAL(14,4) to gs_DecimalPlaces; other providers format the
        ' number as text with the session number pattern, commas turned to dots.
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            sSQL += ",ROUND(CAST(((TEBillRate*TEHours*WUD )+"
            sSQL += "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
            sSQL += "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))) AS DECIMAL(14,4))," & gs_DecimalPlaces & ") AS Amount "
        Else
            Dim sNumFormat As String
            sNumFormat = Session("NumberFormat").ToString().Replace(",", ".")

            sSQL += ",FORMAT(((TEBillRate*TEHours*WUD )+"
            sSQL += "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
            sSQL += "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))),'" & sNumFormat & "') AS Amount "
        End If

        sSQL += ",TimeEntry.WUD AS WUD2 "
        sSQL += " ,TEBillStatus,BRID ,TEMemo,TEMemoExists,tetax1 as ELTax1, tetax2 as ELTax2, tetax3 as ELTax3, 0 as ELCostForeign, 0 as CurrencyMultiplier  "
        sSQL += "FROM TimeEntry "
        sSQL += "WHERE (TEBillStatus='L' "
        ' Jet needs the {guid {...}} literal for the batch GUID, while other providers compare
        ' against the braced GUID as a quoted string.
        Select Case UCase(Session("gs_DataProvider"))
            Case "JET" 'JetProvider
                sSQL += " AND BRID = {guid {" & Session("BR_SessionGUID").ToString() & "}} ) AND "
            Case Else
                sSQL += " AND BRID = '{" & Session("BR_SessionGUID").ToString() & "}' ) AND "
        End Select

        ' Single quotes in the project ID are doubled so the value stays inside its string
        ' literal.
        sSQL += "ProjectID='" & Replace(pProjectID, "'", "''") & "'"
        sSQL += " AND TEPosted=-1;"

        Return sSQL

    End Function
    ''' <summary>
    ''' Expense columns are aliased to the time-entry names, e.g. ELUnits as TEHours, ELMarkup as
    ''' TEBillRate and PurchaseTaxRate as WUD2, so the one grid binds either result. ORDER BY ELDate
    ''' applies only when no SortField is stored.
    ''' </summary>
    Private Function ff_BuildELDetailsSQL(ByVal pProjectID As String) As String

        'built query string
        Dim sSQL As String = ""
        sSQL = "SELECT ELID as TEID, ELDate as TEDate, ProjectID, EmployeeID, ExpID as ActivityID, ELUnits as TEHours, "
        sSQL += "ELCost as TECostRate, ELChgAmt as Amount, ELBillable as Billable, ELMarkup as TEBillRate, ElXtra as TEOT, "
        sSQL += "ELMemo as TEMemo, ELMemoFlag as TEMemoExists, BRID, ELBilled as TEBillStatus ,ELTax1, ELTax2, ELTax3, ELCostForeign, CurrencyMultiplier, PurchaseTaxRate as WUD2 "
        sSQL += "FROM ExpenseLog "
        sSQL += "WHERE (ELBilled='L'"

        Select Case UCase(Session("gs_DataProvider").ToString())
            Case "JET" 'JetProvider
                sSQL += " AND BRID = {guid {" & Session("BR_SessionGUID").ToString() & "}}) AND "
            Case Else
                sSQL += " AND BRID = '{" & Session("BR_SessionGUID").ToString() & "}') AND "
        End Select


        sSQL += "(ProjectID = '" & Replace(pProjectID, "'", "''") & "') "
        sSQL += "AND (ELPosted = -1) "
        sSQL += " ORDER BY ELDate;"

        Return sSQL

    End Function
    ''' <summary>
    ''' Panels are restored first, then currentMode, still Time or Expense here, picks which entries
    ''' to update before its after-close routine; the title mode returns to BR last.
    ''' </summary>
    Private Sub fp_CloseTED()

        txtBufferState.Value = "0"
        pnlTEDToolbar.Style.Item("display") = "none"
        divTEDetails.Style.Item("display") = "none"


        pnlactionstrip.Style.Item("display") = "block"
        selectionPanel.Style.Item("display") = "block"
        pnlBRGrid.Style.Item("display") = "block"

        If currentMode.Value = "Time" Then
            fp_UpdateTimeEntries()
            fp_AfterTimeDetailsClose()
        Else
            fp_UpdateExpenseEntries()
            fp_AfterExpenseDetailsClose()
        End If

        PageTitleMode.Value = "BR"

    End Sub
    ''' <summary>
    ''' Uses the same formula as the Amount column in ff_BuildTEDetailsSQL, computed from strings
    ''' parsed by gf_ConvertUSNumToGlobalDecimal.
    ''' </summary>
    Private Function fp_GetTEAmount(ByVal pBillrate As String, ByVal pTEHours As String, _
                                     ByVal pTax1 As String, ByVal pTax2 As String, ByVal pTax3 As String, ByVal pWUD As String, ByVal pTaxOnly As Boolean) As Double
        '----------------------------------------------------------------------------
        'Purpose: Returns the TE Amount
        '
        '    Created:  9/25/10
        '----------------------------------------------------------------------------

        Dim lBillRate As Decimal = gf_ConvertUSNumToGlobalDecimal(pBillrate)
        Dim lTEHours As Decimal = gf_ConvertUSNumToGlobalDecimal(pTEHours)
        Dim lWUD As Decimal = gf_ConvertUSNumToGlobalDecimal(pWUD)
        Dim lTax1 As Decimal = gf_ConvertUSNumToGlobalDecimal(pTax1)
        Dim lTax2 As Decimal = gf_ConvertUSNumToGlobalDecimal(pTax2)
        Dim lTax3 As Decimal = gf_ConvertUSNumToGlobalDecimal(pTax3)
        Dim lAmount As Double

        ' With pTaxOnly only the tax share is returned: rate 100, 2 hours, WUD 1 and taxes 5, 3
        ' and 0 give 16 rather than 216.
        If pTaxOnly Then
            lAmount = lWUD * lTEHours * lBillRate * ((lTax1 + lTax2 + lTax3) / 100)
        Else
            lAmount = (lBillRate * lTEHours * lWUD) + (lWUD * lTEHours * lBillRate * ((lTax1 + lTax2 + lTax3) / 100))
        End If

        ' The Decimal result is widened to Double on assignment to lAmount, so callers get a
        ' Double.
        Return lAmount

    End Function

End Class
