#Region " Imports "
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
#End Region

Partial Public Class CurrencyMultiplier
    Inherits System.Web.UI.Page

#Region "Variable Declaration"
    Dim dsCurrencyType As New DataSet
    Private fbAllowAddNew As Boolean = True
    Private fbAllowUpdate As Boolean = True
    Private fbAllowDelete As Boolean = True
    Private fbAllowPrint As Boolean = True
    Public fbAllowRead As Boolean = True
    Private f_dt As New DataTable

#End Region

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Before any other work, the value stored in Session("ID") is compared with the current
        ' session identifier. A mismatch means the session no longer matches the one that logged
        ' in, so the time-out message is written and Response.End stops the request before any
        ' grid or database code runs.
        If Not Session("ID") = Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' This is the page-level gate for the currency screen. It is checked on every request,
        ' postbacks included, so losing the right mid-session blocks further actions. The finer
        ' read, update, delete, add and print rights are applied separately by
        ' fp_ImplementCMSecurities.
        If Session("MainSecurity_CurrencyMultiplier") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' This runs on every request, first loads and postbacks alike. The grid command handlers
        ' that follow all pass Session("cnGlobal") to the query helpers.
        gp_cnGlobal(True)
        ' The order of these calls matters. ddRows must be filled before Bindgrid, because
        ' Bindgrid reads ddRows.SelectedValue for the page size. The permission flags must be
        ' loaded and applied before binding, so hidden columns and the footer are already set when
        ' the grid renders.
        If Not Page.IsPostBack Then
            gp_FillNumofGridRowsDropdown(ddRows)
            fp_GetCMSecurity()
            fp_ImplementCMSecurities()
            fp_ControlAttributes()
            Bindgrid()
            ' The search flag and current page start cleared. gridCM_PageIndexChanged reads the
            ' flag to decide whether to rebind from the database.
            ViewState("SearchCurrMul") = False
            ViewState("CurPage") = 0
        End If


    End Sub

    ''' <summary>
    ''' This wires the help link to a client-side DisplayHelp call. Because only the href is set, no
    ''' server postback happens when the link is clicked.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/currency_manager.htm',1);")
    End Sub

#Region " BindGrid "

    ''' <summary>
    ''' The grid uses custom paging. VirtualItemCount tells the DataGrid how many rows exist in
    ''' total, while the data source holds only the rows for the requested page. With no s_dt, the
    ''' current page is fetched from the database. With s_dt, that table is bound as given, and the
    ''' page size already on the grid is kept.
    ''' </summary>
    Private Sub Bindgrid(Optional ByVal pPageNumber As Integer = 0, Optional ByVal s_dt As DataTable = Nothing)
        Dim iRowcnt As Object

        If s_dt Is Nothing Then

            'To get number of records for the grid virtual items		
            iRowcnt = gf_ExecuteQueryScalar("SELECT COUNT(CurrencyID) FROM CurrencyMultiplier;", Session("cnGlobal"))

            ' An empty scalar result leaves the grid with zero virtual items and therefore a
            ' single empty page. Otherwise the count sets the page total. For example, 23 rows
            ' with 10 rows per page gives 3 pages, and pPageNumber 2 shows the last 3 rows.
            If Not iRowcnt = "" Then
                gridCM.VirtualItemCount = CInt(iRowcnt)
            Else
                gridCM.VirtualItemCount = 0
            End If

            'Indicates to the DataGrid which page to display
            gridCM.CurrentPageIndex = pPageNumber
            ' Page size comes straight from the rows dropdown. A change in ddRows therefore only
            ' takes effect on the next bind, which ddRows_SelectedIndexChanged triggers.
            gridCM.PageSize = CInt(ddRows.SelectedValue)

            Dim fs_CurrMulSQL As String = ""
            fs_CurrMulSQL = "SELECT CurrencyID,Country,CurrentMultiplier, CurrencySymbol, DecimalChar, SeparatorChar, LastUpdated, CountryCode " & _
                             " FROM CurrencyMultiplier ORDER BY Country;"

            'Save query to be used for print report
            Session("fs_CurrMulSQL") = fs_CurrMulSQL
            ' The page number, page size and maximum-record setting are passed to gf_GetDataTable.
            ' The ORDER BY Country in the stored query gives every page the same ordering, so a
            ' page index always maps to the same slice of rows.
            f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_CurrMulSQL"), pPageNumber, ddRows.SelectedValue, Session("MaximumRecords"), False)

            ' The bound table is kept in session so it outlives this request. f_dt itself is
            ' rebuilt on every request.
            Session("CurrencyMdt") = f_dt

            gridCM.DataSource = f_dt
        Else
            'To get number of records for the grid virtual items		
            iRowcnt = gf_ExecuteQueryScalar("SELECT COUNT(CountryCode) FROM CurrencyMultiplier;", Session("cnGlobal"))

            If Not iRowcnt = "" Then
                gridCM.VirtualItemCount = CInt(iRowcnt)
            Else
                gridCM.VirtualItemCount = 0
            End If

            'Indicates to the DataGrid which page to display
            gridCM.CurrentPageIndex = pPageNumber

            gridCM.DataSource = s_dt
        End If

        'Databind the grid control. 
        gridCM.DataBind()
    End Sub

#End Region

#Region " Currency Multiplier Security "

    ''' <summary>
    ''' Every permission starts as allowed, both in session and in the local array. The stored
    ''' settings then clear individual rights. The clearing only applies when security is switched
    ''' on and the user is not SUPERVISOR, so that account always keeps all five rights.
    ''' </summary>
    Private Sub fp_GetCMSecurity()
        Dim psPermissions As String
        Dim pa_CMSecurity(4) As Byte
        Dim pi_Counter As Int16
        Dim pi_index As Int16

        Session("giCM_AllowRead") = True
        Session("giCM_AllowUpdate") = True
        Session("giCM_AllowDelete") = True
        Session("giCM_AllowAdd") = True
        Session("giCM_AllowPrint") = True

        For pi_Counter = 0 To 4
            pa_CMSecurity(pi_Counter) = "1"
        Next

        ' The result is expected as single-character flags separated by pipes, in the order read,
        ' update, delete, add, print. That order is the one used by the If statements below.
        psPermissions = gf_GetSecuritySettings(36, Session("gs_UserID"), Session("cnGlobal"), True, False)

        ' An empty slot between pipes is filled with 1, meaning allowed. Replace does not rescan
        ' its own output, so runs of empty slots need repeated passes. For example, "0|||1"
        ' becomes "0|1||1" after the first pass and "0|1|1|1" after the second.
        psPermissions = psPermissions.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        pi_index = 0
        ' Stepping by 2 reads only the flag characters and skips the pipes. "0|1|1|1|0" is read at
        ' offsets 0, 2, 4, 6 and 8, which yields read denied, update, delete and add allowed, and
        ' print denied.
        For pi_Counter = 0 To Len(Trim(psPermissions)) - 1 Step 2
            Try
                ' A character that is not a digit, or a sixth or later entry that falls outside
                ' the five-slot array, throws here. The exception is swallowed, so the slot keeps
                ' its default of 1, or the extra entry is ignored.
                pa_CMSecurity(pi_index) = CByte(psPermissions.Substring(pi_Counter, 1))
            Catch

            End Try
            pi_index += 1
        Next

        If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            If pa_CMSecurity(0) = 0 Then Session("giCM_AllowRead") = False
            If pa_CMSecurity(1) = 0 Then Session("giCM_AllowUpdate") = False
            If pa_CMSecurity(2) = 0 Then Session("giCM_AllowDelete") = False
            If pa_CMSecurity(3) = 0 Then Session("giCM_AllowAdd") = False
            If pa_CMSecurity(4) = 0 Then Session("giCM_AllowPrint") = False
        End If

    End Sub

    ''' <summary>
    ''' Denied read ends the response outright. The other rights only alter controls. Columns 6 and
    ''' 7 are hidden by index, so these numbers must follow the column order declared in the page
    ''' markup. The add row lives in the grid footer, so hiding the footer removes adding entirely.
    ''' </summary>
    Private Sub fp_ImplementCMSecurities()

        If Session("giCM_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If


        If Session("giCM_AllowUpdate") = False Then
            gridCM.Columns(6).Visible = False
        End If

        If Session("giCM_AllowDelete") = False Then
            gridCM.Columns(7).Visible = False
        End If

        If Session("giCM_AllowAdd") = False Then
            gridCM.ShowFooter = False
        End If

        If Session("giCM_AllowPrint") = False Then
            lnkPrint.Enabled = False
        End If
    End Sub

#End Region

#Region " DataGrid Events "

#Region " Item Bound"
    ''' <summary>
    ''' Each data row, including the row being edited, gets a client-side confirm on its delete
    ''' button. Cancelling the dialog returns false, which stops the postback, so no DELETE command
    ''' reaches fp_CRUD_Oerations.
    ''' </summary>
    Protected Sub gridCM_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridCM.ItemDataBound
        'Find the control in the Footer of Items
        Dim lsbuttondelete As LinkButton

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or _
           e.Item.ItemType = ListItemType.AlternatingItem Then
            'Reference the delete button
            lsbuttondelete = CType(e.Item.FindControl("imgDeleteButton"), LinkButton)
            'Add Attribute to check from java script function to alert message
            lsbuttondelete.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this record?');")
        End If

        Select Case e.Item.ItemType

            Case ListItemType.Footer
                ' To set focus after adding new record
                Dim tb_newCountry As TextBox
                tb_newCountry = DirectCast(e.Item.FindControl("txtNewCountry"), TextBox)
                ' The client ID of the footer's new-country box is kept in ViewState under
                ' CMSetFocus. It is refreshed whenever the footer is bound.
                ViewState("CMSetFocus") = tb_newCountry.ClientID

        End Select
    End Sub
#End Region

#Region " Page Index Changed "

    Protected Sub gridCM_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridCM.PageIndexChanged
        Try

            ' When the search flag is set, only the requested page number is remembered and the
            ' grid is not rebound here. Otherwise the next page is fetched from the database. The
            ' selection and any stored search table are cleared, so later edit and cancel rebinds
            ' use the full query.
            If ViewState("SearchCurrMul") = True Then
                ViewState("CurPage") = e.NewPageIndex
            Else
                gridCM.CurrentPageIndex = e.NewPageIndex
                Bindgrid(e.NewPageIndex)
                gridCM.SelectedIndex = -1
                ViewState("Search_Datatable") = Nothing
            End If

        Catch

        End Try

    End Sub
#End Region

#Region " Pre Render "
    ''' <summary>
    ''' This runs just before rendering, after any rebinds done by the command handlers, so the
    ''' footer and pager layout reflect the final state of the grid.
    ''' </summary>
    Protected Sub gridCM_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles gridCM.PreRender
        'To show the Pager Row even if single page
        gp_SpanDataGridFooter(gridCM)
    End Sub
#End Region

#Region " Item Command "
    Protected Sub gridCM_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridCM.ItemCommand
        fp_CRUD_Oerations(source, e)
    End Sub

#End Region

#End Region

#Region " CRUD "
    Private Sub fp_CRUD_Oerations(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        ' The command name is upper-cased, so matching ignores case. A command name not listed
        ' here does nothing.
        Select Case e.CommandName.ToString.ToUpper

            Case "EDIT"
                fp_EditGridRow(sender, e)

            Case "INSERT"
                fp_InsertNewRecord(sender, e)

            Case "UPDATE"
                fp_UpdateRecord(sender, e)

            Case "DELETE"
                fp_DeleteSelectedRow(sender, e)

            Case "CANCEL"
                fp_CancelRow(sender, e)

        End Select
    End Sub

#Region "fp_EditGridRow "
    ''' <summary>
    ''' The add footer is hidden while a row is in edit mode, so an insert and an update cannot be
    ''' pending at once. The grid must be rebound for the edit template to replace the item
    ''' template. The rebind uses the search table when one is stored, and otherwise the current
    ''' database page.
    ''' </summary>
    Private Sub fp_EditGridRow(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        gridCM.ShowFooter = False
        gridCM.EditItemIndex = CInt(e.Item.ItemIndex)

        If ViewState("Search_Datatable") Is Nothing Then
            Call Bindgrid(gridCM.CurrentPageIndex)
        Else
            Call Bindgrid(gridCM.CurrentPageIndex, ViewState("Search_Datatable"))
        End If
    End Sub
#End Region

#Region "fp_InsertNewRecord"
    Private Sub fp_InsertNewRecord(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        Dim fs_InsertSQL As String = ""
        Dim fsCurrencyID As String

        ' The new key is generated on the server before any checks run. Only its text form goes
        ' into the INSERT, wrapped in a provider-specific literal.
        fsCurrencyID = Guid.NewGuid.ToString()


        Dim tb_newCountry As TextBox = DirectCast(e.Item.FindControl("txtNewCountry"), TextBox)
        Dim tb_newCurrentMultiplier As TextBox = CType(e.Item.FindControl("txtNewCurrentMultiplier"), TextBox)
        Dim tb_newCurrencySymbol As TextBox = CType(e.Item.FindControl("txtNewCurrencySymbol"), TextBox)
        Dim tb_newDecimalChar As TextBox = CType(e.Item.FindControl("txtNewDecimalCharacter"), TextBox)
        Dim tb_newSeparatorChar As TextBox = CType(e.Item.FindControl("txtNewSeparatorCharacter"), TextBox)


        Dim fs_CheckSQL As String
        Try
            If tb_newCountry.Text.Trim = "" Then
                Alert.Show("Country name cannot be blank. Please provide country name.", "", False, "", Page.Title)
                Exit Sub
            End If

            ' Duplicates are found by exact match on the trimmed country name. Apostrophes are
            ' doubled so a name such as O'Brien stays inside the SQL string literal.
            fs_CheckSQL = "SELECT COUNT(*) FROM CurrencyMultiplier WHERE Country ='" & tb_newCountry.Text.Trim.Replace("'", "''") & "';"
            If Integer.Parse(gf_ExecuteQueryScalar(fs_CheckSQL, HttpContext.Current.Session("cnGlobal"))) > 0 Then
                Alert.Show("This country name already exists.Please provide different country name.", "", False, "", Page.Title)
                Exit Sub
            End If

            ' The VALUES appended below must follow this exact column order. Note that LastUpdated
            ' and CurrencySymbol come after SeparatorChar here, unlike the SELECT in Bindgrid.
            fs_InsertSQL = "INSERT INTO CurrencyMultiplier( CurrencyID, Country, CurrentMultiplier, " & _
                            "DecimalChar, SeparatorChar, LastUpdated,CurrencySymbol, CountryCode)"
            fs_InsertSQL = fs_InsertSQL & " VALUES ("
            ' For the JET provider the key is written as a {guid {...}} literal. Other providers
            ' receive it as a quoted string in braces.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                fs_InsertSQL = fs_InsertSQL & " {guid {" & fsCurrencyID & "}}, "
            Else
                fs_InsertSQL = fs_InsertSQL & " '{" & fsCurrencyID & "}', "
            End If

            fs_InsertSQL = fs_InsertSQL & "'" & gf_CleanString(tb_newCountry.Text) & "',"
            ' The multiplier is normalised to invariant decimal text before it is quoted. An
            ' invalid value raises a FormatException, which the Catch below shows as an alert, and
            ' no row is inserted.
            fs_InsertSQL = fs_InsertSQL & "'" & ff_MultiplierLiteral(tb_newCurrentMultiplier.Text) & "',"
            fs_InsertSQL = fs_InsertSQL & "'" & gf_CleanString(tb_newDecimalChar.Text) & "',"
            fs_InsertSQL = fs_InsertSQL & "'" & gf_CleanString(tb_newSeparatorChar.Text) & "',"
            ' With the SQL provider the UTC timestamp is a quoted string and the symbol is an
            ' N-prefixed Unicode literal. Otherwise the date is wrapped in # delimiters and the
            ' symbol is a plain string.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                fs_InsertSQL = fs_InsertSQL & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"
                fs_InsertSQL = fs_InsertSQL & "N'" & gf_CleanString(tb_newCurrencySymbol.Text) & "',"
            Else
                fs_InsertSQL = fs_InsertSQL & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#,"
                fs_InsertSQL = fs_InsertSQL & "'" & gf_CleanString(tb_newCurrencySymbol.Text) & "',"
            End If
            ' A new row never receives a country code; CountryCode is inserted as NULL.
            fs_InsertSQL = fs_InsertSQL & "NULL);"

            gf_ExecuteQuery(Session("cnGlobal"), fs_InsertSQL)

            gridCM.EditItemIndex = -1
            ' The footer comes back only if the user holds the add right. Without this check, a
            ' successful insert would show the footer even to users for whom
            ' fp_ImplementCMSecurities hid it.
            gridCM.ShowFooter = CBool(Session("giCM_AllowAdd"))

            ' When the grid currently shows a single row, binding restarts at the first page. This
            ' keeps the requested page index inside the new page count, for example after the only
            ' row on the last page has gone.
            If (gridCM.Items.Count) = 1 Then
                gridCM.CurrentPageIndex = 0
            End If

            Bindgrid(gridCM.CurrentPageIndex)

            ' The success message is registered as a client script block. It runs when the page
            ' reloads in the browser, after the rebind above.
            Page.ClientScript.RegisterClientScriptBlock(GetType(CurrencyMultiplier), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry saved successfully.','MID'); </script>")

        Catch ex As Exception
            Alert.Show(ex.Message.ToString, "", False, "", Page.Title)
        End Try
    End Sub

#End Region

#Region "Update record"

    Private Sub fp_UpdateRecord(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)
        Dim fsUpdateSQL As String = ""
        Dim fsCheckSQL As String
        Dim fsCurrencyID As String
        ' The hidden CurrencyID label supplies the row key. Parsing it as a Guid before it is used
        ' guarantees that only a well-formed identifier is placed into the SQL text below.
        Dim tsCurrencyID As String = CType(e.Item.FindControl("CurrencyID"), Label).Text
        Dim tb_editCountry As TextBox = CType(e.Item.FindControl("txtEditCountry"), TextBox)
        Dim tb_editCurrentMultiplier As TextBox = CType(e.Item.FindControl("txtEditCurrentMultiplier"), TextBox)
        Dim tb_editCurrencySymbol As TextBox = CType(e.Item.FindControl("txtEditCurrencySymbol"), TextBox)
        Dim tb_editDecimalCharacter As TextBox = CType(e.Item.FindControl("txtEditDecimalCharacter"), TextBox)
        Dim tb_editSeparatorCharacter As TextBox = CType(e.Item.FindControl("txtEditSeparatorCharacter"), TextBox)
        Dim tsGuid As Guid
        If Not Guid.TryParse(tsCurrencyID, tsGuid) Then
            Alert.Show("Country name cannot be blank. Please provide country name.", "", False, "", Page.Title)
            Exit Sub
        End If

        If tb_editCountry.Text.Trim = "" Then
            Alert.Show("Country name cannot be blank. Please provide country name.", "", False, "", Page.Title)
            Exit Sub
        End If

        fsCurrencyID = ""
        If UCase(Session("gs_DataProvider")) = "JET" Then
            fsCurrencyID = " {guid {" & tsCurrencyID & "}} "
        Else
            fsCurrencyID = " '{" & tsCurrencyID & "}' "
        End If

        ' The duplicate check excludes the row being edited through CurrencyID <>. This lets a row
        ' be saved under its own unchanged country name while still rejecting a name already held
        ' by another row.
        fsCheckSQL = "SELECT COUNT(CurrencyID) FROM CurrencyMultiplier WHERE Country ='" & tb_editCountry.Text.Trim.Replace("'", "''") & "' AND CurrencyID <> " & fsCurrencyID & ";"

        ' This check runs outside the Try block, so an exception raised here is not turned into
        ' the alert shown by the Catch below.
        If Integer.Parse(gf_ExecuteQueryScalar(fsCheckSQL, HttpContext.Current.Session("cnGlobal"))) > 0 Then
            Alert.Show("This country name already exists.Please provide different country name.", "", False, "", Page.Title)
            Exit Sub
        End If

        Try

            fsUpdateSQL = fsUpdateSQL & "UPDATE CurrencyMultiplier SET "

            ' CurrencyID is set to the same literal used in the WHERE clause, so the key value
            ' itself never changes.
            fsUpdateSQL = fsUpdateSQL & " CurrencyID=" & fsCurrencyID & ","
            fsUpdateSQL = fsUpdateSQL & " Country='" & gf_CleanString(tb_editCountry.Text) & "',"
            ' Unlike the insert, the multiplier is written here without quotes, as a bare
            ' invariant-culture number such as 1234.5.
            fsUpdateSQL = fsUpdateSQL & " CurrentMultiplier=" & ff_MultiplierLiteral(tb_editCurrentMultiplier.Text.Trim) & ","
            fsUpdateSQL = fsUpdateSQL & " DecimalChar='" & gf_CleanString(tb_editDecimalCharacter.Text) & "',"
            fsUpdateSQL = fsUpdateSQL & " SeparatorChar='" & gf_CleanString(tb_editSeparatorCharacter.Text) & "',LastUpdated="
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                fsUpdateSQL = fsUpdateSQL & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"
                fsUpdateSQL = fsUpdateSQL & " CurrencySymbol=N'" & gf_CleanString(tb_editCurrencySymbol.Text) & "',"
                ' The existing CountryCode is kept when it is non-empty. An empty string becomes
                ' NULL. A NULL code also stays NULL, because the comparison with '' is not true,
                ' so the ELSE branch is taken. The non-SQL branch does the same with IIF.
                fsUpdateSQL = fsUpdateSQL & " CountryCode = CASE " & _
                            " WHEN (CountryCode <> '') THEN CountryCode" & _
                            " ELSE NULL " & _
                            " END "
            Else
                fsUpdateSQL = fsUpdateSQL & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#,"
                fsUpdateSQL = fsUpdateSQL & " CurrencySymbol='" & gf_CleanString(tb_editCurrencySymbol.Text) & "',"
                fsUpdateSQL = fsUpdateSQL & " CountryCode= IIF (CountryCode <> '' , CountryCode, NULL ) "
            End If
            fsUpdateSQL = fsUpdateSQL & "  WHERE CurrencyID = "

            fsUpdateSQL = fsUpdateSQL & "" & fsCurrencyID & ";"
            gf_ExecuteQuery(Session("cnGlobal"), fsUpdateSQL)

            gridCM.EditItemIndex = -1
            gridCM.ShowFooter = CBool(Session("giCM_AllowAdd"))

            If (gridCM.Items.Count) = 1 Then
                gridCM.CurrentPageIndex = 0
            End If

            Bindgrid(gridCM.CurrentPageIndex)

            Page.ClientScript.RegisterClientScriptBlock(GetType(CurrencyMultiplier), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry updated successfully.','MID'); </script>")


        Catch ex As Exception
            Alert.Show(ex.Message.ToString, "", False, "", Page.Title)
        End Try
    End Sub

    ''' <summary>
    ''' gf_ConvertNumToUSDecimal's result is parsed with the invariant culture, and
    ''' NumberStyles.Number accepts a sign, grouping commas and a decimal point. For example,
    ''' "1,234.50" parses to 1234.50 and returns "1234.50", since Decimal keeps its scale. The
    ''' returned text always uses a dot and never grouping.
    ''' </summary>
    Private Function ff_MultiplierLiteral(ByVal psValue As String) As String
        Dim pdValue As Decimal
        If Not Decimal.TryParse(CStr(gf_ConvertNumToUSDecimal(psValue)), System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, pdValue) Then
            ' Both the insert and update callers catch this exception and show its message as an
            ' alert, so a bad multiplier stops the save without writing anything.
            Throw New FormatException("Please provide a valid multiplier.")
        End If
        Return pdValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

#End Region

#Region "fp_DeleteSelectedRow"
    Private Sub fp_DeleteSelectedRow(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        Try
            Dim iRowsAffected As Integer
            Dim tsCutID As String = ""
            Dim pl_Country As Label
            Dim tsGuid As Guid

            tsCutID = CType(e.Item.FindControl("CurrencyID"), Label).Text
            pl_Country = CType(e.Item.FindControl("lblCountry"), Label)

            ' The delete runs only when the label holds a parseable Guid and ff_CanBeDeleted finds
            ' no rows that refer to it. A blank or malformed ID skips straight to the rebind.
            If tsCutID.ToString <> "" AndAlso Guid.TryParse(tsCutID.Trim, tsGuid) Then
                If ff_CanBeDeleted(tsCutID.ToString.Trim) Then '' check if that currency type is being used or not
                    iRowsAffected = gf_ExecuteQuery(Session("cnGlobal"), "DELETE FROM CurrencyMultiplier WHERE " & _
                                                                        "CurrencyID IN (" & IIf(UCase(Session("gs_DataProvider")) = "JET", "{guid {" & tsCutID & "}}", "'" & tsCutID & "'") & ");")
                    ' The ID-history record and the event-log entry are written only when the
                    ' DELETE actually removed a row. The country label text is what gets logged.
                    If iRowsAffected > 0 Then
                        'Adding records to the change_id_history
                        If tsCutID <> "" Then
                            gp_ChangeIDHistoryAddRecord(1, "CurrencyMultiplier", tsCutID, tsCutID, HttpContext.Current.Session("gs_UserID").ToString)
                        End If
                        WriteToEventLogFile(Session("gs_UserID").ToString, "Currency", "Deleted", pl_Country.Text)
                    End If
                Else
                    Alert.Show("You cannot delete this currency type, because it is being used in some transaction.", "", False, "", Page.Title)
                    Exit Sub
                End If
            End If

            Page.ClientScript.RegisterClientScriptBlock(GetType(CurrencyMultiplier), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry deleted successfully.'); </script>")

            gridCM.EditItemIndex = -1
            gridCM.ShowFooter = CBool(Session("giCM_AllowAdd"))

            ' When the grid shows a single row, binding returns to the first page. This happens,
            ' for example, after deleting the only row on the last page, which would otherwise ask
            ' for a page that no longer exists.
            If gridCM.Items.Count = 1 Then
                gridCM.CurrentPageIndex = 0
            End If

            Bindgrid(gridCM.CurrentPageIndex)

        Catch ex As Exception
            Alert.Show(ex.Message.ToString, "", False, "", Page.Title)
        End Try
    End Sub

    ''' <summary>
    ''' A currency counts as in use if any Client row or any Project row refers to it. The Client
    ''' table is checked first, and a match returns False before Project is queried. True is
    ''' returned only when both counts are zero.
    ''' </summary>
    Private Function ff_CanBeDeleted(ByVal strCurID As String) As Boolean
        Dim iNumberOfRecords As Object
        Dim sSql As String

        'Open Connection 
        gp_cnGlobal(True)

        Try

            If Session("gs_DataProvider").ToUpper = "JET" Then
                sSql = "SELECT COUNT(*) FROM Client WHERE CurrencyID={guid {" & strCurID & "}}"
            Else
                sSql = "SELECT COUNT(*) FROM Client WHERE CurrencyID='{" & strCurID & "}'"
            End If

            iNumberOfRecords = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"), "Double")

            If iNumberOfRecords > 0 Then
                Return False
            End If

            If Session("gs_DataProvider").ToUpper = "JET" Then
                sSql = "SELECT COUNT(*) FROM Project WHERE CurrencyID={guid {" & strCurID & "}}"
            Else
                sSql = "SELECT COUNT(*) FROM Project WHERE CurrencyID='{" & strCurID & "}'"
            End If
            iNumberOfRecords = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"), "Double")

            If iNumberOfRecords > 0 Then
                Return False
            End If

            Return True

        Catch ex As Exception
            ' After the handler runs, the function ends without a Return, so it yields the Boolean
            ' default, False. The caller then shows the in-use message and deletes nothing.
            gp_ExceptionHandler(ex, True, "")
        End Try
    End Function
#End Region

#Region " Cancel Row "

    Private Sub fp_CancelRow(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        gridCM.EditItemIndex = -1
        gridCM.ShowFooter = CBool(Session("giCM_AllowAdd"))

        If ViewState("Search_Datatable") Is Nothing Then
            Call Bindgrid(gridCM.CurrentPageIndex)
        Else
            Call Bindgrid(gridCM.CurrentPageIndex, ViewState("Search_Datatable"))
        End If
    End Sub

#End Region

#End Region

#Region " Link_Buttons "

#Region "fp_GetCurrentRates"
    Protected Sub lnkExchangeRate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkExchangeRate.Click
        Try
            Dim fs_ExchangeRateurl As String
            fs_ExchangeRateurl = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CURRENCY_EXCHANGE_RATES_URL", "", False, "")
            If Not fs_ExchangeRateurl = "" Then
                If fs_ExchangeRateurl.Contains("http://") Or fs_ExchangeRateurl.Contains("https://") Then
                    fs_ExchangeRateurl = fs_ExchangeRateurl
                Else
                    fs_ExchangeRateurl = "http://" & fs_ExchangeRateurl
                End If
                Page.ClientScript.RegisterClientScriptBlock(GetType(CurrencyMultiplier), "MyWin", "<script language=Javascript>var Nwnd= window.open('" & fs_ExchangeRateurl & "','CurrencyMultiplier','status=0,top=300,left=10,toolbar=0,height=1000,scrollbars=1,resizable=1, width=1500');Nwnd.focus(); </script>")
                Exit Sub
            Else
                ' When no exchange-rate setting is stored, a fixed public currency page is opened
                ' in the same named popup window. Any exception in this handler is swallowed, so
                ' no popup opens and no message is shown.
                Page.ClientScript.RegisterClientScriptBlock(GetType(CurrencyMultiplier), "MyWin", "<script language=Javascript>var Nwnd= window.open('http://finance.yahoo.com/currency','CurrencyMultiplier','status=0,top=300,left=10,toolbar=0,height=1000,scrollbars=1,resizable=1, width=1500');Nwnd.focus(); </script>")
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Print Report "

    Protected Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_PrintReport()
    End Sub

    Private Sub fp_PrintReport()
        Try
            ' The report is opened with the whole session object, which includes the currency
            ' query that Bindgrid saved under fs_CurrMulSQL. Errors are shown as an alert rather
            ' than breaking the page.
            gp_OpenReport("\Company\Currency.rpt", Session, Page, False, False)
        Catch ex As Exception
            Alert.Show(ex.Message.ToString, "", False, "", Page.Title)
        End Try

    End Sub

#End Region
#End Region

    ''' <summary>
    ''' A row-count change rebinds with default arguments. This returns to page 0 with the new page
    ''' size and uses the full database query even if a search table is stored.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Bindgrid()
    End Sub
End Class
