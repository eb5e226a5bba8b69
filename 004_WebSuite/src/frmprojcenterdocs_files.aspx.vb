Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports System.IO

''' <summary>
''' Page that lists the files linked to the project held in Session("ProjectID_projcenter"). Rows
''' are filtered by the view chosen in ddViewBy, by a LastUpdated date range from ddPeriod or the
''' date boxes, and, when permissions require it, by the current user. The grid pages on the server:
''' a count query sets the total and only one page of rows is bound. Deleting a row and editing its
''' description both run SQL built directly on this page.
''' </summary>
Public Class ProjectCenter_frmprojcenterdocs_files
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlCommands As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblViewBy As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The SelectedIndex of this list drives the query choice in fp_BindGrid, the lookup choice in
    ''' fp_FillDD and the labels in gridLinkedDocuments_ItemDataBound, so the item order set in
    ''' fp_FillCombos matters.
    ''' </summary>
    Protected WithEvents ddViewBy As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblPeriod As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Its SelectedValue is upper-cased and matched against "ALL", "THIS MONTH", "LAST MONTH", "AS
    ''' OF LAST MONTH" and "CUSTOM" in fp_FillDatedd.
    ''' </summary>
    Protected WithEvents ddPeriod As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlDateFrom As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' fp_BindGrid and the CUSTOM period parse this text with CType(..., Date), so it must always
    ''' hold text that parses as a date in the current culture.
    ''' </summary>
    Protected WithEvents txtDateFrom As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblToday As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlDateTo As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtDateTo As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Wrapper for the From/To ID pickers. It is hidden on first load and made visible again by
    ''' fp_FillDD.
    ''' </summary>
    Protected WithEvents divFromTo As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtFrom As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Image whose client onclick is set in fp_FillDD to open the list popup that fills txtFrom.
    ''' </summary>
    Protected WithEvents lstFromID As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lstToID As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblToday0 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Code reads cells by position: 0 is LinkedFileID, 1 is LinkedRecordID, 2 is EntryType, 4 and
    ''' 5 are label cells, 9 is the stored file path or URL, and 10 and 11 hold the update and
    ''' delete buttons. Reordering columns in the markup breaks these reads.
    ''' </summary>
    Protected WithEvents gridLinkedDocuments As Global.System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Receives the culture's short date pattern in a lower-case, two-digit-year form, filled on
    ''' every request in Page_Load.
    ''' </summary>
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField

#Region "  Rpeort Help Functions "

    ''' <summary>
    ''' Order matters on first load. fp_getUserSecurity must store the ViewState permission flags
    ''' before fp_ImplementSecurities and the grid read them. fp_FillDatedd must fill the date boxes
    ''' before fp_GetLastUserInfo binds the grid, because binding parses those boxes. fp_FillCombos
    ''' must fill ddViewBy before its SelectedIndex can be restored.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Security Check
        If Session("ID") <> Session.SessionID Then gp_DisplaySessionTimeOutMessage("") : Response.Write(gs_SessionExpireMessage) : Response.End()

        ' check if user is allowed access to this page
        If Session("MainSecurity_FileAttach") = False Then
            ' Reached when the session flag for file attachments is False. Response.End stops the
            ' request here, so neither the grid nor any handler runs.
            Page.MaintainScrollPositionOnPostBack = False   'ensure the page starts at the top
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Runs on every request, postbacks included, unlike the setup block below.
        gp_AddGlobalClientVar(Page)

        ' Controls, permissions and saved settings are loaded only on the first request. Postbacks
        ' rely on ViewState to keep them.
        If Not Page.IsPostBack Then

            ' get user securities
            fp_getUserSecurity()


            ' Reads the AllowRead flag that fp_getUserSecurity has just stored in ViewState, and
            ' ends the response when it is False.
            fp_ImplementSecurities()
            ' Fill the Selection Controls
            fp_FillDatedd()     '  Date period

            ' Fill Controls
            fp_FillCombos()     '  View By; Employke ID
            'Fill up the controls with the latest user input values
            fp_GetLastUserInfo()
            ' Copies the session project into both range boxes. fp_BindGrid also overwrites these
            ' boxes on every bind.
            If Not IsNothing(Session("ProjectID_projcenter")) OrElse Session("ProjectID_projcenter") <> "" Then
                Me.txtFrom.Text = CType(Session("ProjectID_projcenter"), String)
                Me.txtTo.Text = CType(Session("ProjectID_projcenter"), String)
            End If

            ' On first load, every index lands on a branch that hides divFromTo. Only fp_FillDD,
            ' run when the view changes, makes the pickers visible.
            Select Case ddViewBy.SelectedIndex
                Case 0, 1, 2, 7, 10, 16, 17, 18
                    Me.divFromTo.Visible = False
                Case Else
                    Me.divFromTo.Visible = False
            End Select

        End If
        ' Example: a pattern of "M/d/yyyy" becomes "m/d/yyyy" here and "m/d/yy" after the next
        ' line. A pattern with "yy" but not "yyyy" passes through unchanged.
        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
    End Sub

    ''' <summary>
    ''' Recomputes the date boxes for the new period before rebinding, so the grid query uses the
    ''' new range. The page index is kept and no sort clause is passed.
    ''' </summary>
    Protected Sub ddPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPeriod.SelectedIndexChanged
        fp_FillDatedd() ' Fill dates in datafrom and datato
        fp_BindGrid(gridLinkedDocuments.CurrentPageIndex) ' get data into grid according to values of ddviewby index

    End Sub
    ''' <summary>
    ''' PreRender runs after all postback event handlers, so work done in fp_AddControlAttributes
    ''' sees the final state of the controls.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_AddControlAttributes()
    End Sub

    ''' <summary>
    ''' Deletes one LinkedFiles row by its LinkedFileID, taken from cell 0. Only when the page
    ''' showed a single row and the delete reported "1" does it call gp_UpdateHasLinkedFiles for the
    ''' parent record. It then writes an event log entry and rebinds.
    ''' </summary>
    Protected Sub gridLinkedDocuments_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridLinkedDocuments.DeleteCommand
        Dim lsMessage As String
        ' Cell text comes from a bound column. A row whose cell 0 is empty skips the whole delete
        ' block.
        Dim rowRecordID As String = e.Item.Cells(0).Text
        ' Keeps the parent record ID (cell 1) in ViewState so that each gp_UpdateHasLinkedFiles
        ' branch below passes the same value.
        ViewState("LinkedRecordID") = e.Item.Cells(1).Text
        If rowRecordID <> "" Then

            Dim sSQL As String = "DELETE FROM LinkedFiles "

            ' The GUID literal differs by provider: the "SQL" provider gets a quoted '{...}'
            ' string, and any other provider gets the {guid {...}} escape form.
            If Session("gs_DataProvider") = "SQL" Then
                sSQL += "WHERE LinkedFileID = '{" & rowRecordID & "}';"
            Else
                sSQL += "WHERE LinkedFileID = {guid {" & rowRecordID & "}};"
            End If

            ' gf_ExecuteQuery returns a string. The check below treats only the exact text "1" as
            ' one row deleted.
            lsMessage = gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), sSQL)

            ' Uses And, so both tests are evaluated. Items.Count is the row count of the page
            ' before rebinding, so this branch runs only when the deleted file was the only row on
            ' its page.
            If gridLinkedDocuments.Items.Count = 1 And lsMessage = "1" Then
                ' Cell 2 holds EntryType as numeric text. CStr of an enum member gives its
                ' underlying number as text, so each comparison below is a numeric-string match.
                Dim enType As String = e.Item.Cells(2).Text
                ' Each branch passes the parent table, its key column, the key kind ("GUID" or
                ' "String") and the parent record ID. Entry types with no branch fall through with
                ' no parent update.
                If enType = CStr(FileAttachmentEntryType.ExpenseLog) Then
                    gp_UpdateHasLinkedFiles("ExpenseLog", "ELID", "GUID", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.TimeEntry) Then
                    gp_UpdateHasLinkedFiles("TimeEntry", "TEID", "GUID", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.Project) Then
                    gp_UpdateHasLinkedFiles("Project", "ProjectID", "String", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.Client) Then
                    gp_UpdateHasLinkedFiles("Client", "ClientID", "String", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.Employee) Then
                    gp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.Vendor) Then
                    ' Vendor entries are passed the Employee table and EmployeeID column, the same
                    ' arguments as the Employee branch above.
                    gp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.VendorBill) Then
                    gp_UpdateHasLinkedFiles("VendorBill", "VendorBillID", "GUID", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.Purchase_Order) Then    'Purchase Order
                    gp_UpdateHasLinkedFiles("PurchaseOrder", "POID", "GUID", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.Invoice) Then
                    gp_UpdateHasLinkedFiles("TransactionTable", "TransactionID", "GUID", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.Payment) Then
                    gp_UpdateHasLinkedFiles("Payment", "PayID", "GUID", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.ServiceFeeSchedule) Then
                    gp_UpdateHasLinkedFiles("FeeSchedule", "FSID", "String", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.ExpenseFeeSchedule) Then
                    gp_UpdateHasLinkedFiles("FeeScheduleExp", "FSExpID", "String", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.Budget) Then
                    gp_UpdateHasLinkedFiles("Budget", "BudgetID", "String", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.Estimate) Then
                    ' Estimates share the Budget table and BudgetID key with budgets.
                    gp_UpdateHasLinkedFiles("Budget", "BudgetID", "String", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.ClientContact) Then
                    gp_UpdateHasLinkedFiles("ClientContact", "CliConID", "String", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.Messaging) Then
                    gp_UpdateHasLinkedFiles("MessageTable", "MessageID", "GUID", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.ProjectJournal) Then
                    gp_UpdateHasLinkedFiles("ProjectJournal", "JournalID", "String", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.PTO) Then
                    gp_UpdateHasLinkedFiles("PTORequests", "PTOID", "GUID", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.Activity) Then
                    gp_UpdateHasLinkedFiles("Activity", "ActivityID", "String", ViewState("LinkedRecordID"), True)
                ElseIf enType = CStr(FileAttachmentEntryType.Expense) Then
                    gp_UpdateHasLinkedFiles("Expense", "ExpID", "String", ViewState("LinkedRecordID"), True)
                End If
            End If

            ' FindControl must find a txtDescription text box in the row, otherwise .Text is read
            ' on Nothing and throws.
            WriteToEventLogFile(Session("gs_UserID").ToString, "Link Files", "Delete", CType(e.Item.FindControl("txtDescription"), TextBox).Text)

            ' Example: 16 rows at 15 per page put one row on page 1. After it is deleted only page
            ' 0 exists, so binding starts there.
            If gridLinkedDocuments.Items.Count = 1 Then gridLinkedDocuments.CurrentPageIndex = 0

            ' No sort argument is passed, so the rebound grid has no ORDER BY even if a column was
            ' sorted before.
            fp_BindGrid(gridLinkedDocuments.CurrentPageIndex)

        End If
    End Sub

    ''' <summary>
    ''' Runs once per grid row as it binds. Header, footer and pager rows are skipped. Data rows get
    ''' permission-based button states, type labels taken from ddViewBy items, a shortened file
    ''' name, and a link target that depends on whether the stored value is a web link.
    ''' </summary>
    Protected Sub gridLinkedDocuments_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridLinkedDocuments.ItemDataBound

        ' Uses Or, so every comparison is evaluated. Edit-mode items are not in this list.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then

            ' disable the update and delete button based on the security settings
            e.Item.Cells(10).Enabled = ViewState("giLinkedDocuments_AllowUpdate")
            ' Both flags come from fp_getUserSecurity. A False value disables the button cell for
            ' every row.
            e.Item.Cells(11).Enabled = ViewState("giLinkedDocuments_AllowDelete")

            ' Guards the Integer conversion on the next line. Non-numeric text in cell 2 would
            ' throw there.
            If e.Item.Cells(2).Text <> "" Then
                ' Maps EntryType to the matching ddViewBy item. Example: EntryType 7 sets cell 5
                ' to the text of ddViewBy item 4 and cell 4 to the vendor label followed by "
                ' Bill". Types 15 and any type not listed keep their bound text.
                Select Case CType(e.Item.Cells(2).Text, Integer)
                    Case 1
                        e.Item.Cells(4).Text = CType(Session("ELCustomLabel"), String)
                    Case 2
                        e.Item.Cells(4).Text = "Time Entry"
                        ' Relies on the fixed item order from fp_FillCombos: item 2 is "Time
                        ' Entry".
                        e.Item.Cells(5).Text = ddViewBy.Items(2).Text

                    Case 3
                        e.Item.Cells(5).Text = ddViewBy.Items(3).Text
                    Case 7
                        e.Item.Cells(5).Text = ddViewBy.Items(4).Text
                        e.Item.Cells(4).Text = Session("VNDRCustonLabel") & " Bill"
                    Case 8
                        e.Item.Cells(5).Text = ddViewBy.Items(5).Text
                    Case 9
                        e.Item.Cells(5).Text = ddViewBy.Items(6).Text
                    Case 10
                        e.Item.Cells(5).Text = ddViewBy.Items(7).Text
                    Case 11
                        e.Item.Cells(5).Text = ddViewBy.Items(8).Text
                    Case 12
                        e.Item.Cells(5).Text = ddViewBy.Items(9).Text
                    Case 13
                        e.Item.Cells(5).Text = ddViewBy.Items(10).Text
                    Case 14
                        e.Item.Cells(5).Text = ddViewBy.Items(11).Text
                    Case 15
                    Case 16
                        e.Item.Cells(4).Text = "Messages"
                    Case 17
                        ' Item 12 is the project label followed by " Notes". It names both cells
                        ' for journal entries.
                        e.Item.Cells(4).Text = ddViewBy.Items(12).Text
                        e.Item.Cells(5).Text = ddViewBy.Items(12).Text
                End Select
            End If
            ' Path.GetFileName keeps only the text after the last separator, so a stored path or
            ' URL shows just its file name.
            Dim sFile As String = Path.GetFileName(e.Item.Cells(9).Text)
            ' Example: a 40-character name is cut to its first 25 characters plus "...", giving 28
            ' characters. Names of 30 characters or fewer are shown whole.
            If sFile.Length > 30 Then
                sFile = sFile.Substring(0, 25) + "..."
            End If
            DirectCast(e.Item.FindControl("FileLink"), HyperLink).Text = sFile
            ' FileLink must exist in the row template, because its Text is already set on the line
            ' above.
            If DirectCast(e.Item.FindControl("FileLink"), HyperLink) IsNot Nothing Then
                Dim isWebLink As Boolean = False
                ' Only non-empty values are passed to gf_IsWebLink. An empty value counts as a
                ' file stored in the application.
                If e.Item.Cells(9).Text <> "" Then
                    isWebLink = gf_IsWebLink(e.Item.Cells(9).Text)
                End If
                ' Files stored in the application open through FileAttach.aspx by LinkedFileID.
                ' Uri.EscapeDataString turns braces into %7B and %7D, so an ID such as "{A-B}" is
                ' sent as "%7BA-B%7D".
                If (isWebLink = False) Then
                    'way it was before (for files in app)
                    DirectCast(e.Item.FindControl("FileLink"), HyperLink).NavigateUrl = "~/FileAttach/FileAttach.aspx?FID=" & Uri.EscapeDataString(e.Item.Cells(0).Text)
                Else
                    'that means that File is stored as link
                    If fp_IsWebLinkTarget(e.Item.Cells(9).Text.Trim) Then
                        ' The stored URL becomes the link target only when fp_IsWebLinkTarget
                        ' accepts it. Otherwise the link shows text but keeps no NavigateUrl.
                        DirectCast(e.Item.FindControl("FileLink"), HyperLink).NavigateUrl = e.Item.Cells(9).Text
                    End If
                    ' Replaces the shortened file name, so the stored URL is not displayed as link
                    ' text.
                    DirectCast(e.Item.FindControl("FileLink"), HyperLink).Text = "Linked via URL"
                End If

            End If

        End If
    End Sub

    Private Shared Function fp_IsWebLinkTarget(ByVal url As String) As Boolean
        ' absolute links must be http or https; relative links must not carry a scheme
        Dim target As Uri = Nothing
        If Uri.TryCreate(url, UriKind.Absolute, target) Then
            Return target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps
        End If
        ' Uses the first colon in the string, wherever it falls.
        Dim colon As Integer = url.IndexOf(":"c)
        Dim delimiter As Integer = url.IndexOfAny(New Char() {"/"c, "?"c, "#"c})
        ' colon < 0 is tested first, so delimiter is only compared when a colon exists. A
        ' delimiter index of -1 fails the >= 0 test.
        Return colon < 0 OrElse (delimiter >= 0 AndAlso delimiter < colon)
    End Function

    ''' <summary>
    ''' Sets the page index before binding, because fp_BindGrid also assigns CurrentPageIndex from
    ''' its argument. Any exception in paging or binding is swallowed and the grid keeps what it
    ''' last showed.
    ''' </summary>
    Protected Sub gridLinkedDocuments_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridLinkedDocuments.PageIndexChanged
        Try
            gridLinkedDocuments.CurrentPageIndex = e.NewPageIndex

            ' No sort clause is passed, so a new page comes back without the earlier ORDER BY.
            fp_BindGrid(e.NewPageIndex)

            ' Marks the first row of the new page as selected. Setting SelectedIndex does not
            ' raise SelectedIndexChanged.
            gridLinkedDocuments.SelectedIndex = 0
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Row selection is used to save the row's description. The text from its txtDescription box is
    ''' written back to LinkedFiles, then the grid is rebound.
    ''' </summary>
    Protected Sub gridLinkedDocuments_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridLinkedDocuments.SelectedIndexChanged
        ' Exits when no row is selected, for example if the grid was rebound with no rows.
        If gridLinkedDocuments.SelectedItem Is Nothing Then Exit Sub
        Dim LinkedDocsRecordID As String = gridLinkedDocuments.SelectedItem.Cells(0).Text.Trim
        Dim description As String = CType(gridLinkedDocuments.SelectedItem.FindControl("txtDescription"), TextBox).Text
        If LinkedDocsRecordID <> "" Then
            Dim sSQL As String

            ' An empty description is stored as NULL rather than an empty string. Other text goes
            ' through gf_CleanString before it is placed in quotes.
            If description = "" Then
                sSQL = "UPDATE LinkedFiles SET Description = NULL "
            Else
                sSQL = "UPDATE LinkedFiles SET Description = '" & gf_CleanString(description) & "' "
            End If
            ' Same provider-specific GUID literal forms as in the delete handler.
            If Session("gs_DataProvider") = "SQL" Then
                sSQL += "WHERE LinkedFileID = '{" & LinkedDocsRecordID & "}';"
            Else
                sSQL += "WHERE LinkedFileID = {guid {" & LinkedDocsRecordID & "}};"
            End If
            ' Skips the update when the session holds no connection. The grid is still rebound
            ' below.
            If CType(Session("CnGlobal"), OleDbConnection) IsNot Nothing Then
                gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), sSQL)
            End If

        End If

        ' Called with all defaults: page 0, 15 rows, no sort. Saving a description therefore
        ' returns the user to the first page.
        fp_BindGrid()

    End Sub

    ''' <summary>
    ''' fp_FillDD runs first so the ID pickers and the session lookup table match the new view
    ''' before the grid rebinds. The current page index is kept even though the row count may
    ''' change.
    ''' </summary>
    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged
        fp_FillDD()
        fp_BindGrid(CType(gridLinkedDocuments.CurrentPageIndex, Integer))
    End Sub

    ''' <summary>
    ''' Rebinds, then stores the current view, period, dates and sort for this user through
    ''' fp_SaveDisplaySettings.
    ''' </summary>
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_BindGrid(CType(gridLinkedDocuments.CurrentPageIndex, Integer))
        fp_SaveDisplaySettings()
    End Sub

    ''' <summary>
    ''' Toggles direction when the same column is clicked again, and starts ascending for a new
    ''' column. Example: clicking Description gives "Description ASC", a second click gives
    ''' "Description DESC", and then clicking LastUpdated gives "LastUpdated ASC".
    ''' </summary>
    Protected Sub gridLinkedDocuments_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridLinkedDocuments.SortCommand
        Dim pSortField As String
        '
        ' check to see if the sort column has been clicked before
        ' if it has, then toggle the sort order
        ' if it is new, then set sort to the default - ascending
        ' then set the viewstate
        '
        If ViewState("fs_LastSortField_LD") = e.SortExpression.ToString() Then
            ' When no order is stored yet, the comparison with "ASC" fails and the Else branch
            ' chooses ascending.
            If ViewState("fs_LastSortOrder_LD") = "ASC" Then
                pSortField = e.SortExpression.ToString() & " DESC"
                ViewState("fs_LastSortOrder_LD") = "DESC"
            Else
                pSortField = e.SortExpression.ToString() & " ASC"
                ViewState("fs_LastSortOrder_LD") = "ASC"
            End If
        Else
            pSortField = e.SortExpression.ToString() & " ASC"
            ViewState("fs_LastSortOrder_LD") = "ASC"
        End If
        ' Stored after the comparison above, so the next click compares against this column.
        ViewState("fs_LastSortField_LD") = e.SortExpression.ToString()

        ' rebind the grid - passing the page number just in case the previous sort events cause the # of pages to change
        ' (display the same page - not return to the top of the list each time)
        '
        pSortField = " ORDER BY " & pSortField
        ' The empty argument keeps the default page size of 15. The clause starts with " ORDER BY
        ' " because fp_BindGrid appends it directly after the filters.
        fp_BindGrid(CType(gridLinkedDocuments.CurrentPageIndex, Integer), , pSortField)
    End Sub

    '***************************************************
    '*
    '* Sub Procedures
    '*
    '***************************************************

    Private Sub fp_FillDatedd()
        '******************************************************************************
        'Description: Fill the periods for Selection date range.  This sub is called
        '             from PageLoad and when ddPeriod.Index is changed
        '
        'Parameters: Date Period (what ddPeriod has selected)
        '
        'Returns:    none
        '******************************************************************************
        Dim viewBy As String
        ' fp_FillDatedd sets txtDateFrom and txtDateTo from the period in ddPeriod. Only CUSTOM
        ' enables the date panels and rereads the boxes. For THIS MONTH, on day 15 of a 31-day
        ' month, iDay is 14, the start moves back 14 days to the 1st, and the end is the 1st plus
        ' one month minus one day, the 31st.
        Dim vFirstDate, vSecondDate As Date
        Dim iDay As Integer

        ' disable date fields
        pnlDateFrom.Enabled = False
        ' Both panels stay disabled for every period except CUSTOM, which enables them again
        ' below.
        pnlDateTo.Enabled = False

        ' Get the date Period selected
        viewBy = ddPeriod.SelectedValue.ToString.ToUpper

        ' Define the dates
        If viewBy = "ALL" Then
            ' ALL writes the fixed span straight to the boxes. The check near the end of the
            ' method skips overwriting them, since the Date variables are never set on this
            ' branch.
            txtDateFrom.Text = gf_ConvertDateToString("1", "1", "1970")
            txtDateTo.Text = gf_ConvertDateToString("1", "1", "2099")
        ElseIf viewBy = "THIS MONTH" Then    ' From the first until today
            ' Passing the date through ToString and back through CType depends on the current
            ' culture parsing its own output.
            vFirstDate = CType(Now.Date.ToString, Date)
            vSecondDate = CType(Now.Date.ToString, Date)
            ' With DateInterval.Day, DatePart returns the day of the month. The week arguments
            ' have no effect on the result.
            iDay = CType(Val(DatePart(DateInterval.Day, vFirstDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1, Integer)
            vFirstDate = DateAdd(DateInterval.Day, (-1 * iDay), vFirstDate)
            vSecondDate = DateAdd(DateInterval.Month, 1, vFirstDate)
            vSecondDate = DateAdd(DateInterval.Day, -1, vSecondDate)

        ElseIf viewBy = "LAST MONTH" Then   ' From the first Until the last of Last Month
            ' DateAdd clamps the day. Going back one month from day 31 into a 30-day month gives
            ' day 30, and the next steps then move to that month's 1st and last day.
            vFirstDate = CType(DateAdd(DateInterval.Month, -1, Now.Date).ToString, Date)
            vSecondDate = CType(DateAdd(DateInterval.Month, -1, Now.Date).ToString, Date)
            iDay = CType(Val(DatePart(DateInterval.Day, vFirstDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1, Integer)
            vFirstDate = DateAdd(DateInterval.Day, (-1 * iDay), vFirstDate)
            vSecondDate = DateAdd(DateInterval.Month, 1, vFirstDate)
            vSecondDate = DateAdd(DateInterval.Day, -1, vSecondDate)

        ElseIf viewBy = "AS OF LAST MONTH" Then
            ' Starts at a fixed early date and ends on the last day of the previous month,
            ' computed the same way as LAST MONTH.
            vFirstDate = CType(gf_ConvertDateToString("1", "1", "1970"), Date)
            vSecondDate = CType(DateAdd(DateInterval.Month, -1, Now.Date).ToString, Date)
            iDay = CType(Val(DatePart(DateInterval.Day, vSecondDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1, Integer)
            vSecondDate = DateAdd(DateInterval.Day, (-1 * iDay), vSecondDate)
            vSecondDate = DateAdd(DateInterval.Month, 1, vSecondDate)
            vSecondDate = DateAdd(DateInterval.Day, -1, vSecondDate)

        ElseIf viewBy = "CUSTOM" Then
            pnlDateFrom.Enabled = True
            pnlDateTo.Enabled = True
            ' Rebuilds each date from the day, month and year parsed from the box. Text that does
            ' not parse throws InvalidCastException here, and nothing in this method handles it.
            vFirstDate = CType(gf_ConvertDateToString(CType(txtDateFrom.Text, Date).Day, CType(txtDateFrom.Text, Date).Month, CType(txtDateFrom.Text, Date).Year), Date)
            vSecondDate = CType(gf_ConvertDateToString(CType(txtDateTo.Text, Date).Day, CType(txtDateTo.Text, Date).Month, CType(txtDateTo.Text, Date).Year), Date)
        End If

        ' Assigning a Date to Text converts it with the current culture's default format.
        If ddPeriod.SelectedValue.ToString.ToUpper <> "ALL" Then
            txtDateFrom.Text = vFirstDate
            txtDateTo.Text = vSecondDate
        End If

    End Sub

    ''' <summary>
    ''' fp_FillCombos builds the 13 ddViewBy items, indexes 0 to 12. Several labels come from
    ''' session custom labels. fp_BindGrid, gridLinkedDocuments_ItemDataBound and the saved settings
    ''' all depend on this order.
    ''' </summary>
    Public Sub fp_FillCombos()
        '******************************************************************************
        'Description: This procedure loads the view by combo box.
        '
        'Parameters: 
        '
        'Returns: 
        '
        '******************************************************************************
        Dim oItems As String()
        oItems = New String(12) {"All ", CType(Session("ELCustomLabel"), String), "Time Entry", CType(Session("gs_Project_CusLabels_0"), String), Session("VNDRCustonLabel") & " Bill", CType(Session("PurchaseOrder_CustomLabel"), String), "Invoice", "Payment", "Service Fee Schedule", Session("EC_CustomLabel") & " Fee Schedule", Session("Budget_CustomLabel"), Session("Estimate_CustomLabel"), Session("gs_Project_CusLabels_0") & " Notes"}
        ' Binding a plain string array makes each string both the text and the value of its item.
        ddViewBy.DataSource = oItems
        ddViewBy.DataBind()
    End Sub

    ''' <summary>
    ''' fp_BindGrid builds one SELECT per ddViewBy index, joining LinkedFiles to the owning table so
    ''' that only rows of the session project are returned. It then adds the LastUpdated range, an
    ''' optional restriction to the current user and the sort clause. A separate count query sets
    ''' VirtualItemCount, and gf_GetDataTable returns just the requested page. Any exception ends
    ''' the method silently and leaves the grid as it was.
    ''' </summary>
    Private Sub fp_BindGrid(Optional ByVal pCurrentPage As Short = 0, Optional ByVal pPageSize As Short = 15, Optional ByVal pSortField As String = "")
        '******************************************************************************
        'Description: This sub updates the display grid for the report.
        '
        'Parameters:    pCurrentPage: Page grid
        '               pPageSize: Size page row
        '               pSortField: sort order
        '
        'Returns:   
        '******************************************************************************
        txtFrom.Text = CType(Session("ProjectID_projcenter"), String)
        ' Every bind resets both range boxes to the session project, whatever the user typed.
        txtTo.Text = CType(Session("ProjectID_projcenter"), String)

        Dim vDateFrom As String
        Dim vDateTo As String
        Dim qft As String

        Dim dsItemTbl As DataTable

        qft = ""
        dsItemTbl = New DataTable

        ' Parses the date boxes three times each and rebuilds the dates through
        ' gf_ConvertDateToString. This sits outside the Try, so unparsable text throws to the
        ' caller.
        vDateFrom = gf_ConvertDateToString(CType(txtDateFrom.Text, Date).Day, CType(txtDateFrom.Text, Date).Month, CType(txtDateFrom.Text, Date).Year)
        vDateTo = gf_ConvertDateToString(CType(txtDateTo.Text, Date).Day, CType(txtDateTo.Text, Date).Month, CType(txtDateTo.Text, Date).Year)


        Dim filter As String = String.Empty
        Dim countObj As Object
        Dim filter2 As String


        Try
            Select Case ddViewBy.SelectedIndex
                ' Index 0 combines every supported entry type with UNION ALL and wraps the result
                ' in a derived table aliased LinkedFiles, so the outer clauses can still use
                ' LinkedFiles.LastUpdated and LinkedFiles.EmployeeID. The string ends in "WHERE",
                ' which is why the date clause for index 0 is added without "AND".
                Case 0
                    ' All Files: Time, Expense, P.O., Bill, Invoice 
                    filter = "SELECT * FROM ("

                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM LinkedFiles INNER JOIN ExpenseLog ON LinkedFiles.LinkedRecordID=ExpenseLog.ELID "
                    filter += "WHERE LinkedFiles.EntryType=1 AND ExpenseLog.ProjectID='" & Session("ProjectID_projcenter") & "' "
                    filter += "UNION ALL "

                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM LinkedFiles INNER JOIN TimeEntry ON LinkedFiles.LinkedRecordID=TimeEntry.TEID "
                    filter += "WHERE LinkedFiles.EntryType=2 AND TimeEntry.ProjectID='" & Session("ProjectID_projcenter") & "' "
                    filter += "UNION ALL "
                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    ' Project attachments are matched by value, not by a join.
                    ' gf_GetFileLinkedRecordIDFormat supplies the literal, and concatenating ""
                    ' turns a missing session value into an empty string.
                    filter += "FROM LinkedFiles WHERE LinkedFiles.EntryType=3 AND LinkedFiles.LinkedRecordID = " + gf_GetFileLinkedRecordIDFormat(FileAttachmentEntryType.Project, CType(Session("ProjectID_projcenter") & "", String)) + " "
                    filter += "UNION ALL "
                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM LinkedFiles INNER JOIN TransactionTable ON LinkedFiles.LinkedRecordID=TransactionTable.TransactionInvNum "
                    filter += "WHERE LinkedFiles.EntryType=9 AND TransactionTable.ProjectID='" & Session("ProjectID_projcenter") & "' "

                    filter += "UNION ALL "
                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    ' The join goes through TimeExpense to reach ProjectID. A bill is returned
                    ' once for each TimeExpense row of the project that references it, since UNION
                    ' ALL keeps duplicates.
                    filter += "FROM (LinkedFiles INNER JOIN VendorBill ON LinkedFiles.LinkedRecordID=VendorBill.VendorBillID) INNER JOIN TimeExpense ON TimeExpense.VendorBillID=VendorBill.VendorBillID "
                    filter += "WHERE LinkedFiles.EntryType=7 AND TimeExpense.ProjectID='" & Session("ProjectID_projcenter") & "' "

                    filter += "UNION ALL "
                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM LinkedFiles INNER JOIN PurchaseOrder ON LinkedFiles.LinkedRecordID=PurchaseOrder.PONumber "
                    filter += "WHERE LinkedFiles.EntryType=8 AND PurchaseOrder.ProjectID='" & Session("ProjectID_projcenter") & "' "

                    'added for the PO with detail

                    filter += "UNION ALL "
                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, LinkedFiles.Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    ' Adds purchase orders reached through their detail lines. A purchase order
                    ' matched by both its header and its details appears once per match.
                    filter += "FROM (LinkedFiles INNER JOIN PurchaseOrder ON LinkedFiles.LinkedRecordID=PurchaseOrder.PONumber) INNER JOIN PurchaseOrderDetail ON  PurchaseOrder.POID=PurchaseOrderDetail.POID "
                    filter += "WHERE LinkedFiles.EntryType=8 AND PurchaseOrderDetail.ProjectID='" & Session("ProjectID_projcenter") & "' "

                    'added for the Fee schedule on project
                    filter += "UNION ALL "
                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM LinkedFiles INNER JOIN Project ON LinkedFiles.LinkedRecordID=Project.FSID "
                    filter += "WHERE LinkedFiles.EntryType=11 AND Project.ProjectID='" & Session("ProjectID_projcenter") & "' "

                    filter += "UNION ALL "
                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM LinkedFiles INNER JOIN Project ON LinkedFiles.LinkedRecordID=Project.FSExpID "
                    filter += "WHERE LinkedFiles.EntryType=12 AND Project.ProjectID='" & Session("ProjectID_projcenter") & "' "
                    filter += "UNION ALL "
                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM LinkedFiles INNER JOIN Project ON LinkedFiles.LinkedRecordID=Project.BudgetID "
                    filter += "WHERE LinkedFiles.EntryType=13 AND Project.ProjectID='" & Session("ProjectID_projcenter") & "' "
                    filter += "UNION ALL "
                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM LinkedFiles INNER JOIN Project ON LinkedFiles.LinkedRecordID=Project.EstimateID "
                    filter += "WHERE LinkedFiles.EntryType=14 AND Project.ProjectID='" & Session("ProjectID_projcenter") & "' "
                    filter += "UNION ALL "
                    filter += " SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID FROM LinkedFiles "
                    filter += " INNER JOIN ProjectJournal ON LinkedFiles.LinkedRecordID=ProjectJournal.JournalID "
                    ' The closing parenthesis ends the derived table, and the trailing WHERE is
                    ' completed by the date clause further down.
                    filter += " WHERE LinkedFiles.EntryType=17 AND ProjectJournal.ProjectID='" & Session("ProjectID_projcenter") & "' ) AS LinkedFiles WHERE"
                ' Indexes 1 to 12 each build a single query whose WHERE clause is completed by "
                ' AND LinkedFiles.LastUpdated BETWEEN ...". Index 1 assigns with = while the
                ' others append to the empty string with +=, which gives the same result.
                Case 1
                    filter = "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM LinkedFiles INNER JOIN ExpenseLog ON LinkedFiles.LinkedRecordID=ExpenseLog.ELID "
                    filter += "WHERE LinkedFiles.EntryType=1 AND ExpenseLog.ProjectID='" & Session("ProjectID_projcenter") & "' "
                Case 2
                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM LinkedFiles INNER JOIN TimeEntry ON LinkedFiles.LinkedRecordID=TimeEntry.TEID "
                    filter += "WHERE LinkedFiles.EntryType=2 AND TimeEntry.ProjectID='" & Session("ProjectID_projcenter") & "' "
                Case 3
                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    ' Ends without a trailing space. The date clause appended later begins with a
                    ' space, so the SQL stays well formed.
                    filter += "FROM LinkedFiles WHERE LinkedFiles.EntryType=3 AND LinkedFiles.LinkedRecordID = " + gf_GetFileLinkedRecordIDFormat(FileAttachmentEntryType.Project, CType(Session("ProjectID_projcenter"), String)) + ""

                Case 4
                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM (LinkedFiles INNER JOIN VendorBill ON LinkedFiles.LinkedRecordID=VendorBill.VendorBillID) INNER JOIN TimeExpense ON TimeExpense.VendorBillID=VendorBill.VendorBillID "
                    filter += "WHERE LinkedFiles.EntryType=7 AND TimeExpense.ProjectID='" & Session("ProjectID_projcenter") & "' "
                Case 5
                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM LinkedFiles INNER JOIN PurchaseOrder ON LinkedFiles.LinkedRecordID=PurchaseOrder.PONumber "
                    filter += "WHERE LinkedFiles.EntryType=8 AND PurchaseOrder.ProjectID='" & Session("ProjectID_projcenter") & "' "

                Case 6

                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM LinkedFiles INNER JOIN TransactionTable ON LinkedFiles.LinkedRecordID=TransactionTable.TransactionInvNum "
                    filter += "WHERE LinkedFiles.EntryType=9 AND TransactionTable.ProjectID='" & Session("ProjectID_projcenter") & "' "

                Case 7
                    ' Index 7 leaves the Try block at once. No count or data query runs, and the
                    ' grid keeps its previous rows and page count.
                    Exit Try

                Case 8

                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM LinkedFiles INNER JOIN Project ON LinkedFiles.LinkedRecordID=Project.FSID "
                    filter += "WHERE LinkedFiles.EntryType=11 AND Project.ProjectID='" & Session("ProjectID_projcenter") & "' "

                Case 9
                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM LinkedFiles INNER JOIN Project ON LinkedFiles.LinkedRecordID=Project.FSExpID "
                    filter += "WHERE LinkedFiles.EntryType=12 AND Project.ProjectID='" & Session("ProjectID_projcenter") & "' "

                Case 10
                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM LinkedFiles INNER JOIN Project ON LinkedFiles.LinkedRecordID=Project.BudgetID "
                    filter += "WHERE LinkedFiles.EntryType=13 AND Project.ProjectID='" & Session("ProjectID_projcenter") & "' "

                Case 11
                    filter += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    filter += "FROM LinkedFiles INNER JOIN Project ON LinkedFiles.LinkedRecordID=Project.EstimateID "
                    filter += "WHERE LinkedFiles.EntryType=14 AND Project.ProjectID='" & Session("ProjectID_projcenter") & "' "

                Case 12

                    ' Index 12 is the project notes view and selects journal attachments with
                    ' EntryType 17.
                    filter += " SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, LinkedFiles.EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID FROM LinkedFiles "
                    filter += " INNER JOIN ProjectJournal ON LinkedFiles.LinkedRecordID=ProjectJournal.JournalID "
                    filter += " WHERE LinkedFiles.EntryType=17 AND ProjectJournal.ProjectID='" & Session("ProjectID_projcenter") & "' "
            End Select

            ' filter2 is used only by the count query. It filters LinkedFiles alone with no
            ' project join, and uses the dropdown index itself as the EntryType value.
            filter2 = "WHERE LinkedFiles.EntryType=" & ddViewBy.SelectedIndex & " AND LinkedFiles.LastUpdated BETWEEN "

            ' Index 0 already ends in WHERE. Every other index needs AND to extend its existing
            ' WHERE clause.
            If ddViewBy.SelectedIndex = 0 Then
                filter += " LinkedFiles.LastUpdated BETWEEN "
            Else
                filter += " AND LinkedFiles.LastUpdated BETWEEN "
            End If

            ' Jet needs #...# date literals, while other providers get quoted strings. Both range
            ' ends cover whole days, from 00:00:00 on the first date to 23:59:59 on the last.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                filter = filter & "#" & MakeUSDATE(vDateFrom, False) & " 00:00:00# AND #" & MakeUSDATE(vDateTo, False) & " 23:59:59#  "
                filter2 = filter2 & "#" & MakeUSDATE(vDateFrom, False) & " 00:00:00# AND #" & MakeUSDATE(vDateTo, False) & " 23:59:59#  "
            Else
                filter = filter & "'" & MakeUSDATE(vDateFrom, False) & " 00:00:00' AND '" & MakeUSDATE(vDateTo, False) & "  23:59:59' "
                filter2 = filter2 & "'" & MakeUSDATE(vDateFrom, False) & " 00:00:00' AND '" & MakeUSDATE(vDateTo, False) & "  23:59:59' "
            End If

            'section for employees security
            If ViewState("giLinkedDocuments_AllowReadOthers") = False Then
                ' When the user may not read other users' files, the restriction is added to both
                ' the listing query and the count query.
                qft += " AND LinkedFiles.EmployeeID = '" & Session("gs_UserID") & "' "

            End If
            ' The sort clause is added last, after every filter, for example " ORDER BY
            ' Description ASC". The count query never receives it.
            filter += qft & pSortField
            filter2 += qft

            'write SQL for records count
            If Not ddViewBy.SelectedIndex = 0 Then
                ' Counts for the selected type and date range through filter2.
                countObj = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM LinkedFiles " + filter2, CType(Session("cnGlobal"), OleDbConnection))
            Else
                ' For index 0 the count covers every LinkedFiles row, with no project, date or
                ' user filter.
                countObj = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM LinkedFiles", CType(Session("cnGlobal"), OleDbConnection))
            End If

            ' The count is compared as text. A non-empty result is converted to Integer, and an
            ' empty one means no rows.
            If countObj <> "" Then
                ' VirtualItemCount gives the DataGrid the total row count so it can draw the pager
                ' while only one page of rows is bound.
                gridLinkedDocuments.VirtualItemCount = CType(countObj, Integer)
            Else
                'No records
                gridLinkedDocuments.VirtualItemCount = 0
            End If
            ' Set before binding so the pager and the fetched page agree.
            gridLinkedDocuments.CurrentPageIndex = pCurrentPage

            'end section write sql for record count

            dsItemTbl = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), filter, pCurrentPage, pPageSize, CType(Session("MaximumRecords"), Integer), False)

            ' A Nothing result skips the bind, and the grid keeps its earlier rows.
            If dsItemTbl IsNot Nothing Then

                If ddViewBy.SelectedIndex <> 0 Then
                    ' The type column header takes the selected view's label. The combined view
                    ' uses "Item ID".
                    gridLinkedDocuments.Columns(4).HeaderText = ddViewBy.SelectedItem.Text
                Else
                    gridLinkedDocuments.Columns(4).HeaderText = "Item ID"
                End If

                gridLinkedDocuments.DataSource = dsItemTbl
                gridLinkedDocuments.DataBind()

            End If

        Catch ex As Exception
            'the table cross the page was created and will be deleted in the page unload
        End Try

    End Sub


    ''' <summary>
    ''' Builds the query from LinkedFiles alone. EntryType is compared with the dropdown index, and
    ''' ff_GetFromToFilter adds a LinkedRecordID range for non-zero views. Unlike fp_BindGrid, the
    ''' count and listing here share one WHERE clause, and exceptions go to gp_ExceptionHandler.
    ''' </summary>
    Private Sub fp_BindGridold(Optional ByVal pCurrentPage As Short = 0, Optional ByVal pPageSize As Short = 15, Optional ByVal pSortField As String = "")
        '******************************************************************************
        'Description: This sub updates the display grid for the report.
        '
        'Parameters:    pCurrentPage: Page grid
        '               pPageSize: Size page row
        '               pSortField: sort order
        '
        'Returns:   
        '******************************************************************************
        txtFrom.Text = CType(Session("ProjectID_projcenter"), String)
        txtTo.Text = CType(Session("ProjectID_projcenter"), String)

        Dim vDateFrom As String
        Dim vDateTo As String
        Dim qft As String

        Dim dsItemTbl As DataTable

        qft = ""
        dsItemTbl = New DataTable

        vDateFrom = gf_ConvertDateToString(CType(txtDateFrom.Text, Date).Day, CType(txtDateFrom.Text, Date).Month, CType(txtDateFrom.Text, Date).Year)
        vDateTo = gf_ConvertDateToString(CType(txtDateTo.Text, Date).Day, CType(txtDateTo.Text, Date).Month, CType(txtDateTo.Text, Date).Year)

        Dim filter As String


        Try

            ' The date range is wrapped in parentheses so that it can follow ff_GetFromToFilter's
            ' trailing "AND".
            filter = "(LinkedFiles.LastUpdated BETWEEN "
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                filter = filter & "#" & MakeUSDATE(vDateFrom, False) & " 00:00:00# AND #" & MakeUSDATE(vDateTo, False) & " 23:59:59#) "
            Else
                filter = filter & "'" & MakeUSDATE(vDateFrom, False) & " 00:00:00' AND '" & MakeUSDATE(vDateTo, False) & "  23:59:59') "
            End If

            If ddViewBy.SelectedIndex <> 0 Then
                qft = " AND LinkedFiles.EntryType=" & ddViewBy.SelectedIndex
                ' Example: From "A" and To "B" produce " WHERE (LinkedRecordID BETWEEN 'A' AND
                ' 'B') AND (LinkedFiles.LastUpdated BETWEEN ...)". When either box is blank, only
                ' " WHERE " is added in front.
                filter = ff_GetFromToFilter() & filter
            Else
                filter = " WHERE " & filter
            End If

            'section for employees security
            If ViewState("giLinkedDocuments_AllowReadOthers") = False Then
                qft += " AND LinkedFiles.EmployeeID = '" & Session("gs_UserID") & "'"
            End If
            filter += qft

            ' The count uses the same filter as the listing below, so the pager total matches the
            ' rows that can be paged through.
            Dim countObj As Object = gf_ExecuteQueryScalar("SELECT count(*) FROM LinkedFiles " & filter & ";", CType(Session("cnGlobal"), OleDbConnection))
            If countObj <> "" Then
                gridLinkedDocuments.VirtualItemCount = CType(countObj, Integer)
            Else
                'No records
                gridLinkedDocuments.VirtualItemCount = 0
            End If
            gridLinkedDocuments.CurrentPageIndex = pCurrentPage

            ' The sort clause goes after the filters and before the closing semicolon.
            filter = "SELECT * FROM LinkedFiles " & filter & pSortField & ";"
            dsItemTbl = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), filter, pCurrentPage, pPageSize, CType(Session("MaximumRecords"), Integer), False)


            If ddViewBy.SelectedIndex <> 0 Then
                gridLinkedDocuments.Columns(4).HeaderText = ddViewBy.SelectedItem.Text
            Else
                gridLinkedDocuments.Columns(4).HeaderText = "Item ID"
            End If

            gridLinkedDocuments.DataSource = dsItemTbl
            gridLinkedDocuments.DataBind()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            'the table cross the page was created and will be deleted in the page unload
        End Try

    End Sub

    ''' <summary>
    ''' Called only from Page_PreRender, so anything added here applies after all postback handlers
    ''' have run.
    ''' </summary>
    Private Sub fp_AddControlAttributes()
        '******************************************************************************
        'Description: These attributes can not be added to the ASPX file, otherwise
        '             they get fired during an UpdatePanel Ajax update
        'Parameters: None
        '
        'Returns:
        '
        '******************************************************************************

    End Sub

    ''' <summary>
    ''' fp_getUserSecurity starts with every ViewState permission set to True, reads the settings
    ''' string for code 51, and fills missing fields with "1". It then takes every second character
    ''' as one permission digit. Example: "1|0|1|0|" gives read 1, update 0, delete 1, read-others
    ''' 0. Permissions are lowered only when security is on and the user is not SUPERVISOR.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean
        '******************************************************************************
        'Description: Get security values for each object on the page.
        '
        'Parameters:
        '
        'Returns:
        '
        '******************************************************************************
        Dim li_index As Short
        Dim ls_SecuritySettings As String
        Dim li_indexsecurity As Short
        'array to store security bits
        Dim aryPermiss(4) As Byte
        'assume all access rights on initially
        ViewState("giLinkedDocuments_AllowRead") = True
        ' These ViewState keys are read by fp_ImplementSecurities,
        ' gridLinkedDocuments_ItemDataBound and fp_BindGrid on later postbacks.
        ViewState("giLinkedDocuments_AllowUpdate") = True
        ViewState("giLinkedDocuments_AllowDelete") = True
        ViewState("giLinkedDocuments_AllowReadOthers") = True
        For li_index = 0 To 4
            ' The string "1" converts to the Byte 1, so every slot starts as allowed.
            aryPermiss(li_index) = "1"
        Next li_index
        ls_SecuritySettings = gf_GetSecuritySettings(51, CType(Session("gs_UserID"), String), CType(Session("cnGlobal"), OleDbConnection), True, False)
        'if there's no settings, then permissions default to yes for all users
        ls_SecuritySettings = ls_SecuritySettings.Replace("||", "|1|")
        ' String.Replace does not rescan its own output, so runs of empty fields need repeated
        ' passes. Example: "1|||0" becomes "1|1||0" after the first pass and "1|1|1|0" after the
        ' second. Three passes fill up to four empty fields in a row.
        ls_SecuritySettings = ls_SecuritySettings.Replace("||", "|1|")
        ls_SecuritySettings = ls_SecuritySettings.Replace("||", "|1|")
        'store each control's security permissions in the array
        For li_index = 0 To Len(Trim(ls_SecuritySettings)) - 1 Step 2
            Try
                ' Reads one character per field, so each value must be one character wide. A sixth
                ' value would fall outside the five-slot array, and a non-digit character fails
                ' the Byte conversion. The Catch swallows both cases.
                aryPermiss(li_indexsecurity) = ls_SecuritySettings.Substring(li_index, 1)
            Catch
                ' error raised when there are no more values
            End Try
            li_indexsecurity = li_indexsecurity + 1
        Next
        ' For the SUPERVISOR user, or with security off, the all-True defaults set above are kept.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            'store read, update and delete rights
            ' if the user cannot read the screen, store it inthe viewstate
            If aryPermiss(0) = 0 Then ViewState("giLinkedDocuments_AllowRead") = False
            ' Slot 1 controls the update buttons (cell 10) and slot 2 the delete buttons (cell 11)
            ' in the grid.
            If aryPermiss(1) = 0 Then ViewState("giLinkedDocuments_AllowUpdate") = False
            If aryPermiss(2) = 0 Then ViewState("giLinkedDocuments_AllowDelete") = False
            'if the user cannot read others, store false
            If aryPermiss(3) = 0 Then ViewState("giLinkedDocuments_AllowReadOthers") = False
        End If

        ' Returning Nothing from a Boolean function yields False. The caller in Page_Load ignores
        ' the value.
        Return Nothing
    End Function

    ''' <summary>
    ''' Depends on fp_getUserSecurity having run first. Without the flag it stores, the comparison
    ''' would not be made against a stored value.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        '******************************************************************************
        'Description: Based on the security settings for the user, the page is shown
        '             or access is refused.
        'Parameters:
        '
        'Returns:
        '
        '******************************************************************************
        ' if the user does not have access taken away while sitting on the page, redirect them to the login page
        If ViewState("giLinkedDocuments_AllowRead") = False Then
            Page.MaintainScrollPositionOnPostBack = False   'ensure the page starts at the top
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
    End Sub


    ''' <summary>
    ''' Saves a comma-separated string for this user under "LinkedDocument_DisplaySettings": view
    ''' index, period index, both date values, then the sort clause or an empty field. Any failure
    ''' is swallowed and nothing is written.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        '******************************************************************************
        'Description: Save the latest user input for next time the page is visited.
        '
        'Parameters: none
        '
        'Returns: none
        '******************************************************************************
        Dim pString As String
        Dim pUserID As String
        Try
            'Save latest user input for display settings next time the page is visited
            'pString will contain the display settings in a comma-delimited string
            pUserID = Session("gs_UserID").ToUpper
            ' The Integer index is converted implicitly to the first field of the string.
            pString = ddViewBy.SelectedIndex
            pString += "," & ddPeriod.SelectedIndex
            pString += "," & CType(txtDateFrom.Text, Integer)
            pString += "," & CType(txtDateTo.Text, Integer)
            ' add sort columns
            If Not ViewState("fs_LastSortField_LD") Is Nothing AndAlso ViewState("fs_LastSortField_LD") <> "" Then
                ' The clause is stored with its leading " ORDER BY ", in the same form that
                ' fp_BindGrid appends.
                pString += ", ORDER BY " & ViewState("fs_LastSortField_LD") & " " & ViewState("fs_LastSortOrder_LD")
            Else
                pString += ","
            End If
            'Put all the values in the DB for this user
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "LinkedDocument_DisplaySettings", pString, True, pUserID)
        Catch ex As Exception
            'do not throw an exception error, simply add the default settings
        End Try
    End Sub

    ''' <summary>
    ''' fp_GetLastUserInfo restores view and period from the saved settings and binds page 0. With
    ''' On Error Resume Next, a failing statement is skipped and execution continues with the next
    ''' one.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        '******************************************************************************
        'Description: Get the last settings for this user and fill the controls
        '             accordingly.
        '
        'INPUT Parameters:
        '
        'RETURNS:      Nothing
        '
        '******************************************************************************
        Dim sOne As String
        Dim pUserID As String
        Dim vArray As String()
        On Error Resume Next
        pUserID = CType(Session("gs_UserID").ToUpper, String)

        ' The 0 argument is passed to gf_GetSettings together with the setting key and the user
        ' ID.
        sOne = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), ("LinkedDocument_DisplaySettings"), 0, True, pUserID)
        ' Split function divides text into an array
        vArray = Split(sOne, ",", -1)

        ' Check for a subuscript out of range error
        If UBound(vArray) > 7 Then
            ddViewBy.SelectedIndex = CType(vArray(0), Integer)
            ddPeriod.SelectedIndex = CType(vArray(1), Integer)

            ' load previous sort order
            If vArray(8) <> "" Then
                fp_BindGrid(0, 15, vArray(4))
            Else
                fp_BindGrid(0)
            End If

        Else
            fp_BindGrid(0)
        End If

    End Sub


    ''' <summary>
    ''' fp_FillDD sets up the From/To ID pickers for the chosen view. It builds a lookup query whose
    ''' ID column joins the key and a description with " |. ", sets the list-popup codes vIDS and
    ''' vFlts, and stores the lookup result in Session("LinkedDocumentsTableAjax"). Errors are
    ''' swallowed.
    ''' </summary>
    Private Sub fp_FillDD()
        '******************************************************************************
        'Description: Fill the DD From-To depending on ddView.Selection
        '
        'Parameters:
        '
        'Returns:
        '
        '******************************************************************************
        Dim dt As DataTable
        Dim vFromTo, SQLString As String
        Dim vIDS As Integer
        Dim vFlts As Integer
        SQLString = ""

        ' Shown first and hidden again only by Case Else.
        divFromTo.Visible = True
        Try
            Select Case ddViewBy.SelectedIndex
                Case 3      ' Project ID
                    ' Provider-specific concatenation: the "SQL" provider joins with + and wraps
                    ' nullable names in coalesce, while the other provider uses &.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        SQLString = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "    ' Field used to Display and To check Valid entry
                    Else
                        SQLString = "SELECT ProjectID, ProjectID & "" |. "" & ProjectName  as ID "
                    End If
                    SQLString += " FROM Project "
                    SQLString += " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "

                    ' A saved project filter list that ends in a comma is trimmed before being
                    ' used in IN(...). Example: "A,B," becomes "A,B". An empty setting adds no
                    ' project restriction.
                    vFromTo = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), ("PROJ_FILTERS"), "", True, UCase(Session("gs_UserID")))
                    If vFromTo.EndsWith(",") = True Then
                        vFromTo = vFromTo.Substring(0, vFromTo.Length - 1) ' remove last comma
                    End If
                    If vFromTo <> "" Then
                        SQLString += " AND ProjectID IN(" & vFromTo & ") "
                    End If
                    SQLString += " ORDER BY ProjectID;"
                    ' vIDS and vFlts are only passed on to frmList.aspx in the popup query string.
                    ' Their meaning is defined by that page.
                    vIDS = 1
                    vFlts = 1

                Case 4      ' Client
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        SQLString = "SELECT  ClientID, ClientID + ' |. ' + coalesce(ClientFName,'')  as ID "  ' Field used to display and to check Valid names
                    Else
                        SQLString = "SELECT ClientID, ClientID & "" |. "" & ClientFName  as ID "  ' Field used to display and to check Valid names
                    End If
                    SQLString += " FROM Client WHERE Status = 'Active';"
                    vIDS = 5
                    vFlts = 0

                Case 5      ' Employee
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        SQLString = "SELECT  EmployeeID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "  ' Field used to Display and To check Valid entry
                    Else
                        SQLString = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpFName  as ID "  ' Field used to Display and To check Valid entry
                    End If
                    SQLString += " FROM Employee WHERE Status = 'Active' AND IsSub=-1;"
                    vIDS = 1
                    vFlts = 2

                Case 6      ' Employee
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        SQLString = "SELECT  EmployeeID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "  ' Field used to Display and To check Valid entry
                    Else
                        SQLString = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpFName  as ID "  ' Field used to Display and To check Valid entry
                    End If
                    SQLString += " FROM Employee WHERE Status = 'Active' AND IsSub=0;"
                    vIDS = 1
                    vFlts = 0

                Case 7      ' VendorBill
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        SQLString = "SELECT  BillNumber, BillNumber + ' |. ' + ''  as ID "  ' Field used to Display and To check Valid entry
                    Else
                        SQLString = "SELECT BillNumber, BillNumber & "" |. ""  as ID "
                    End If
                    SQLString += " FROM VendorBill;"
                    vIDS = 21
                    vFlts = 0

                Case 8      ' Purchase Order
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        SQLString = "SELECT  PONumber, PONumber + ' |. ' + ''  as ID "  ' Field used to Display and To check Valid entry
                    Else
                        SQLString = "SELECT PONumber, PONumber & "" |. ""  as ID "
                    End If
                    SQLString += " FROM PurchaseOrder;"
                    vIDS = 20
                    vFlts = 0

                Case 9      ' Invoice
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        SQLString = "SELECT  TransactionInvNum, TransactionInvNum + ' |. ' + ''  as ID "  ' Field used to Display and To check Valid entry
                    Else
                        SQLString = "SELECT TransactionInvNum, TransactionInvNum & "" |. ""  as ID "
                    End If
                    SQLString += " FROM TransactionTable WHERE TransactionInvNum IS NOT NULL;"
                    vIDS = 11
                    vFlts = 0

                Case 11     ' Fee Schedule
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        SQLString = "SELECT  FSID, FSID + ' |. ' + coalesce(FSName,'')  AS ID "  ' Field used to Display and To check Valid entry
                    Else
                        SQLString = "SELECT FSID, FSID & "" |. "" & FSName  AS ID "
                    End If
                    SQLString += " FROM FeeSchedule WHERE Status = 'Active';"
                    vIDS = 13
                    vFlts = 0

                Case 12     ' Expense Fee Schedule
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        SQLString = "SELECT  FSExpID, FSExpID + ' |. ' + coalesce(FSName,'')  AS ID "  ' Field used to Display and To check Valid entry
                    Else
                        SQLString = "SELECT FSExpID, FSExpID & "" |. "" & FSName  AS ID "
                    End If
                    SQLString += " FROM FeeScheduleExp WHERE Status = 'Active';"
                    vIDS = 14
                    vFlts = 1

                Case 13     ' Budget
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        SQLString = "SELECT  BudgetID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  AS ID "  ' Field used to Display and To check Valid entry
                    Else
                        SQLString = "SELECT BudgetID, BudgetID & "" |. "" & BudgetGroupDesc  AS ID "
                    End If
                    SQLString += " FROM Budget WHERE IsEstimate = 0;"
                    vIDS = 15
                    vFlts = 0

                Case 14     ' Estimate
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        SQLString = "SELECT  BudgetID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  AS ID "  ' Field used to Display and To check Valid entry
                    Else
                        SQLString = "SELECT BudgetID, BudgetID & "" |. "" & BudgetGroupDesc  AS ID "
                    End If
                    SQLString += " FROM Budget WHERE IsEstimate = -1;"
                    vIDS = 16
                    vFlts = 0

                Case 15     ' Client Contact
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        SQLString = "SELECT  CliConID, CliConID + ' |. ' + coalesce(CliConCompany,'')  AS ID "  ' Field used to Display and To check Valid entry
                    Else
                        SQLString = "SELECT CliConID, CliConID & "" |. "" & CliConCompany  AS ID "
                    End If
                    SQLString += " FROM ClientContact;"
                    vIDS = 12
                    vFlts = 0

                Case 19     ' Activity
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        SQLString = "SELECT  ActivityID, ActivityID + ' |. ' + coalesce(ActivityDescription,'')  AS ID "  ' Field used to Display and To check Valid entry
                    Else
                        SQLString = "SELECT ActivityID, ActivityID & "" |. "" & ActivityDescription  AS ID "
                    End If
                    SQLString += " FROM Activity WHERE (IsInActive = 0 Or IsInActive Is Null);"
                    vIDS = 3
                    vFlts = 0

                Case 20     ' Expense
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        SQLString = "SELECT  ExpID, ExpID + ' |. ' + coalesce(ExpDescription,'')  AS ID "  ' Field used to Display and To check Valid entry
                    Else
                        SQLString = "SELECT ExpID, ExpID & "" |. "" & ExpDescription  AS ID "
                    End If
                    SQLString += " FROM Expense WHERE (IsInActive = 0 Or IsInActive Is Null);"
                    vIDS = 4
                    vFlts = 0

                Case Else
                    ' For views with no lookup, SQLString stays empty and vIDS and vFlts stay 0.
                    ' The popup handlers below are still attached with those values.
                    Me.divFromTo.Visible = False

            End Select

            ' Opens the list in a window named List_Form, so later clicks reuse it. reqtextbxName
            ' names txtFrom as the box the popup is for.
            lstFromID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & CType(vIDS, String) & "&ReqObj=" & CType(vFlts, String) & "&reqtextbxName=txtFrom" & "&flts=True" & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            lstToID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & CType(vIDS, String) & "&ReqObj=" & CType(vFlts, String) & "&reqtextbxName=txtTo" & "&flts=True" & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")

            ' Requests page 1 with 10 rows. An empty SQLString makes this call fail, and the Catch
            ' swallows the failure.
            dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), SQLString, 1, 10, CType(Session("MaximumRecords"), Integer), True)

            ' The lookup table is kept in session for later requests, replacing any table stored
            ' earlier.
            Session("LinkedDocumentsTableAjax") = dt
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' ff_GetFromToFilter returns " WHERE " followed by an optional LinkedRecordID BETWEEN range,
    ''' always ending ready for another condition. Single quotes are doubled, so "O'Neil" becomes
    ''' 'O''Neil'. When either box is blank, only " WHERE " is returned.
    ''' </summary>
    Private Function ff_GetFromToFilter() As String
        'Get the filter needed according to the combo selection
        Dim filter As String = ""
        Select Case ddViewBy.SelectedIndex
            ' Both branches build the same filter, so every view index gives the same result.
            Case 0, 1, 2, 7, 10, 16, 17, 18
                If (txtFrom.Text.Trim = "") Or (txtTo.Text.Trim = "") Then
                    filter = " WHERE "
                Else
                    filter = " WHERE (LinkedRecordID BETWEEN '" & txtFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtTo.Text.Trim.Replace("'", "''") & "') AND "
                End If
            Case Else
                If (txtFrom.Text.Trim = "") Or (txtTo.Text.Trim = "") Then
                    filter = " WHERE "
                Else
                    filter = " WHERE (LinkedRecordID BETWEEN '" & txtFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtTo.Text.Trim.Replace("'", "''") & "') AND "
                End If
        End Select
        Return filter
    End Function

#End Region

End Class
