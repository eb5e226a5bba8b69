Imports System.Web.UI
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Data

Partial Public Class Terms
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Maximum record count handed to gf_GetDataTable on every bind; it is a plain field rather
    ''' than view state, so Page_Load reloads it on every request, postbacks included.
    ''' </summary>
    Dim fs_MaxRecords As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Requests whose stored session ID no longer matches the current session get the timeout
        ' message, and Response.End stops the page before anything else runs.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' The module-level permission is checked on every request, before the finer giTR_ flags
        ' are computed or used.
        If Session("MainSecurity_Terms") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If
        fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")
        ' Order matters on first load: fp_getUserSecurityTerms must fill the giTR_ session flags
        ' before fp_ImplementSecurities reads them and before binding, because ItemDataBound
        ' enables cells from the same flags.
        If Page.IsPostBack = False Then
            fp_getUserSecurityTerms(Session("gs_UserID"))
            fp_ImplementSecurities()
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/terms.htm',1)")
            BindGrid("ORDER BY Name;")
            ' Paging reads these two view state entries; starting with SearchTerms False makes
            ' page changes use the default name ordering.
            Me.ViewState.Item("SearchTerms") = False
            Me.ViewState.Item("SearchCriteria") = Nothing
        End If

    End Sub


    Protected Sub gridTerm_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridTerm.CancelCommand
        gridTerm.EditItemIndex = -1
        ' The footer holds the add-new row and is hidden while a row is edited; cancelling brings
        ' it back only if the user may add.
        gridTerm.ShowFooter = Session("giTR_AllowAddNew")
        BindGrid("ORDER BY Name;")
    End Sub

    Protected Sub gridTerm_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridTerm.DeleteCommand
        ' The delete handler passes the key through session state because fp_termDelete takes no
        ' arguments and reads Session("TermID").
        Session("TermID") = CType(e.Item.FindControl("lblTermID"), Label).Text
        fp_termDelete()
    End Sub

    Protected Sub gridTerm_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridTerm.EditCommand
        gridTerm.ShowFooter = False
        ' The grid is rebound after setting EditItemIndex so that the row is rebuilt with its edit
        ' template and txtEditName exists to be read.
        gridTerm.EditItemIndex = e.Item.ItemIndex
        Dim index As Integer
        ' The row is looked up in the grid's inner control table, where item index plus 2 gives
        ' the row position: edit index 3 reads control row 5.
        index = gridTerm.EditItemIndex + 2
        BindGrid("ORDER BY Name;")
        Session("TermID") = CType(gridTerm.Controls(0).Controls(index).FindControl("lblTermID"), Label).Text.Trim()
        ' The name as it was before editing is kept so UpdateCommand can tell whether the user
        ' actually renamed the term.
        Session("TermName") = CType(gridTerm.Controls(0).Controls(index).FindControl("txtEditName"), TextBox).Text.Trim()
    End Sub

    Protected Sub gridTerm_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridTerm.ItemCommand
        ' The footer's add button raises ItemCommand with CommandName INSERT; the check is
        ' case-insensitive through ToUpper.
        If e.CommandName.ToUpper = "INSERT" Then
            fp_saveTerm(source, e)
        End If
    End Sub

    Protected Sub gridTerm_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridTerm.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this record?');")
            ' Data and edit rows get a client-side confirm on the delete link, then cell 4 follows
            ' the delete permission and cell 3 the update permission.
            e.Item.Cells(4).Enabled = CBool(Session("giTR_AllowDelete"))
            e.Item.Cells(3).Enabled = CBool(Session("giTR_AllowUpdate"))
        End If
        If e.Item.ItemType = ListItemType.Footer Then
            e.Item.Cells(4).Enabled = CBool(Session("giTR_AllowAddNew"))
            ' The footer's new-name box client ID is stored so later client script can focus it;
            ' lnkPrint_Click overwrites this with DoNotFocus.
            Me.ViewState.Item("TermsSetFocus") = CType(e.Item.FindControl("txtNewName"), TextBox).ClientID
        End If
    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")

    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Runs on every request, whereas Page_Load sets the same link only on the first load.
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/terms.htm',1);")
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        ' Both arrays have one element each, since Dim x(0) declares upper bound 0.
        Dim SelectionFormula(0) As String
        Dim FormulaFields(0) As String
        Call gp_PrintReport("PV",
                            "Company\Terms.rpt", "", 0, SelectionFormula, FormulaFields, "", False, "", False, Nothing, False, False, "", "", "")
        Me.ViewState("TermsSetFocus") = "DoNotFocus"
    End Sub
    Private Sub gridTerm_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridTerm.PageIndexChanged
        gridTerm.CurrentPageIndex = e.NewPageIndex
        ' When a search is active, the saved criteria string replaces the ordering clause, so
        ' paging keeps the search results.
        If Me.ViewState.Item("SearchTerms") = True Then
            BindGrid(Me.ViewState.Item("SearchCriteria"), e.NewPageIndex)
        Else
            BindGrid("ORDER BY Name;", e.NewPageIndex)
        End If
    End Sub
    Protected Sub gridTerm_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridTerm.UpdateCommand
        Dim lstrTermName As String
        lstrTermName = CType(e.Item.FindControl("txtEditName"), TextBox).Text
        ' The comparison is case-insensitive, so changing "net 30" to "Net 30" skips the duplicate
        ' query; any other name must pass ff_IsDuplicateTermName, which shows its own alert and
        ' blocks the update when a match exists.
        If lstrTermName.ToLower = Session("TermName").ToString.ToLower Then
            fp_termUpdate(source, e)

        ElseIf Not ff_IsDuplicateTermName(lstrTermName) Then
            fp_termUpdate(source, e)
        End If
    End Sub
    Private Sub fp_ImplementSecurities()

        ' A user without read rights gets the permission message and the response ends here,
        ' including when this runs from fp_clearTextBoxes after a delete.
        If Session("giTR_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If
        If Session("giTR_AllowUpdate") = False Then
        End If
        If Session("giTR_AllowDelete") = False Then
        End If
        If Session("giTR_AllowAddNew") = False Then
        End If
        If Session("giTR_AllowPrint") = False Then
            ' Print is the only permission turned into a control state here; the update, delete
            ' and add flags take effect in ItemDataBound and the footer handling.
            lnkPrint.Enabled = False
        End If
    End Sub
    Private Sub BindGrid(Optional ByVal sortfield As String = "ORDER BY Name;", Optional ByVal pageIndex As Integer = 0)
        Dim lobjAdp As OleDbDataAdapter
        Dim lstr_sql As String
        Try
            Dim dt As New DataTable
            lstr_sql = String.Empty
            ' sortfield is appended verbatim, so callers pass a full clause, including the
            ' semicolon.
            lstr_sql = "SELECT * FROM TermsTable " + sortfield
            dt = gf_GetDataTable(Session("cnGlobal"), lstr_sql, pageIndex, 15, fs_MaxRecords, True)
            gridTerm.DataSource = dt
            gridTerm.DataBind()

        Catch ex As Exception
            ' Any data error is shown as a modal alert, with the message escaped by
            ' JavaScriptStringEncode so quotes cannot break the script literal.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & HttpUtility.JavaScriptStringEncode(ex.Message) & "') ; </script>")
        Finally

        End Try
    End Sub

    Private Function fp_getUserSecurityTerms(ByVal UID As String) As Boolean

        Dim lintcnt As Short
        Dim lbytAllowAdd(5) As Byte
        Dim lstrUserModuleSecurity As String
        Dim lintCurrentPosition As Short
        Dim lintCount As Short
        Dim lintLenString As Short
        Dim lintUserSecurityStringPosition As Short
        ' Every permission starts as granted and is only revoked below, so a flag the security
        ' string does not set stays allowed.
        Session("giTR_AllowRead") = True
        Session("giTR_AllowUpdate") = True
        Session("giTR_AllowDelete") = True
        Session("giTR_AllowAddNew") = True
        Session("giTR_AllowPrint") = True

        For lintcnt = 0 To 5
            lbytAllowAdd(lintcnt) = CByte("1")
        Next

        lstrUserModuleSecurity = gf_GetSecuritySettings(38, Session("gs_UserID"), Session("cnGlobal"), True, False)
        ' Replace does not catch overlapping matches, so it is repeated: "1|||0" becomes "1|1||0"
        ' after one pass and "1|1|1|0" after two, filling each empty slot with 1.
        lstrUserModuleSecurity = lstrUserModuleSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        lintcnt = 0
        lintCount = 0
        lintUserSecurityStringPosition = 0
        lintCurrentPosition = 0

        lintLenString = CShort(Len(Trim(lstrUserModuleSecurity)) - 1)

        ' Flags are read from every second character, assuming one-character values between bars:
        ' "1|1|1|0" gives 1, 1, 1, 0 at positions 0, 2, 4, 6.
        For lintCurrentPosition = lintcnt To lintLenString Step 2
            Try
                ' A character that is not a digit, or a fifth-plus slot beyond the array, throws
                ' and is ignored, leaving that slot at its default of 1.
                lbytAllowAdd(lintCount) = CByte(lstrUserModuleSecurity.Substring(lintCurrentPosition, 1))
            Catch
            End Try
            lintCount = CShort(lintCount + 1)
        Next
        ' Stored flags apply only when security is switched on and the user is not SUPERVISOR;
        ' otherwise everything stays allowed.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If lbytAllowAdd(0) = 0 Then
                Session("giTR_AllowRead") = False
            End If
            If lbytAllowAdd(1) = 0 Then
                Session("giTR_AllowUpdate") = False

            End If
            If lbytAllowAdd(2) = 0 Then
                Session("giTR_AllowDelete") = False
            End If
            If lbytAllowAdd(3) = 0 Then
                Session("giTR_AllowAddNew") = False
            End If
            If lbytAllowAdd(4) = 0 Then
                Session("giTR_AllowPrint") = False
            End If
        End If
    End Function
    Public Sub fp_clearTextBoxes()
        ' Only re-applies the permission checks.
        fp_ImplementSecurities()
    End Sub
    Private Sub fp_saveTerm(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)

        Dim lobjCmb As OleDbCommandBuilder
        Dim lobjAdp As OleDbDataAdapter
        Dim lobjRow As DataRow
        Dim ldt As DataTable
        Dim lstr_sql As String
        Dim lstr_termsID As String
        Dim lstr_NewName As String
        Dim lstr_NewDays As String
        lstr_NewDays = CType(e.Item.FindControl("txtNewDays"), TextBox).Text
        lstr_NewName = CType(e.Item.FindControl("txtNewName"), TextBox).Text
        ' Validation runs in order, stopping at the first failure: required fields, integer parse,
        ' range 0 to 365, then duplicate name.
        If lstr_NewDays.Trim = "" Or lstr_NewName.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter all the required fields.') ; </script>")
            CType(e.Item.FindControl("txtNewName"), TextBox).Focus()
            Exit Sub
        End If
        Try
            Dim intData As Integer
            intData = CType(lstr_NewDays, Integer)

        Catch ex As Exception
            CType(e.Item.FindControl("txtNewDays"), TextBox).Text = ""

            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter valid number.') ; </script>")
            Exit Sub
        End Try

        ' The string is compared with numbers through VB conversion, so "366" and "-1" are
        ' rejected while "0" and "365" pass.
        If lstr_NewDays > 365 Or lstr_NewDays < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Value should  be between 0 to 365') ; </script>")

            CType(e.Item.FindControl("txtNewDays"), TextBox).Text = ""
            CType(e.Item.FindControl("txtNewDays"), TextBox).Focus()
            Exit Sub
        End If

        If ff_IsDuplicateTermName(lstr_NewName) = True Then
            Exit Sub
        End If

        Try
            ' The always-false filter returns no rows, only the table schema, which the command
            ' builder needs to generate the INSERT used by Update.
            lstr_sql = "SELECT * FROM TermsTable where 1=0;"

            lobjAdp = New OleDbDataAdapter(lstr_sql, CType(Session("cnGlobal"), OleDbConnection))

            ldt = New DataTable
            lobjCmb = New OleDbCommandBuilder(lobjAdp)
            lobjAdp.Fill(ldt)

            lobjRow = ldt.NewRow
            lstr_termsID = String.Empty

            ' Each new term gets a fresh GUID string as its key, and LastUpdated is stored in UTC.
            lstr_termsID = System.Guid.NewGuid().ToString()
            lobjRow.Item("TermID") = lstr_termsID
            lobjRow.Item("Name") = lstr_NewName
            lobjRow.Item("GraceDays") = lstr_NewDays
            lobjRow.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            ldt.Rows.Add(lobjRow)

            lobjAdp.Update(ldt)
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & HttpUtility.JavaScriptStringEncode(ex.Message) & "') ; </script>")
            Exit Sub
        End Try

        ' Success is reported only in the browser status bar; the edit index is then reset and the
        ' grid rebound so the new row appears in name order.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> window.status='Data Saved Successfully.' ; </script>")

        WriteToEventLogFile(Session("gs_UserID").ToString, "Terms", "New", lstr_NewName)
        gridTerm.EditItemIndex = -1
        BindGrid("ORDER BY Name;")

    End Sub

    Private Function ff_IsDuplicateTermName(ByVal NewTermName As String) As Boolean

        ' Single quotes are doubled for the SQL literal; a count of zero means the name is free,
        ' and any other count also shows the "already exists" alert as a side effect.
        If gf_ExecuteQueryScalar("SELECT COUNT(*) FROM TermsTable WHERE Name='" & NewTermName.Replace("'", "''") & "'", Session("cnGlobal"), "Double") = 0 Then
            Return False
        Else

            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & HttpUtility.JavaScriptStringEncode(NewTermName) + "' +' already exists.' ); </script>")
            Return True
        End If
    End Function
    Private Sub fp_termUpdate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        Try

            Dim lstr_UpdateString As New System.Text.StringBuilder
            Dim lstr_NewDays As String
            Dim lstr_NewName As String
            lstr_NewDays = CType(e.Item.FindControl("txtEditDays"), TextBox).Text
            lstr_NewName = CType(e.Item.FindControl("txtEditName"), TextBox).Text
            ' Grace days are checked only for presence here; a non-numeric value makes CInt throw,
            ' which the outer Catch reports as an alert.
            If lstr_NewDays.Trim = "" Or lstr_NewName.Trim = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter all the required fields.') ; </script>")

                Exit Sub
            End If
            lstr_UpdateString.Append("UPDATE TermsTable SET ")

            lstr_UpdateString.Append("Name='" & lstr_NewName.Replace("'", "''") & "',")
            lstr_UpdateString.Append("GraceDays=" & CInt(lstr_NewDays) & ",")

            ' The date and GUID literal syntax depends on the provider: for SQL, quoted text with
            ' braces, and otherwise #date# with an ODBC {guid {...}} escape.
            If CType(Session("gs_DataProvider"), String).ToUpper = "SQL" Then

                lstr_UpdateString.Append("LastUpdated='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'")

                lstr_UpdateString.Append(" WHERE (TermID = '{" & Session("TermID").Trim & "}')")

            Else
                lstr_UpdateString.Append("LastUpdated=#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#")

                lstr_UpdateString.Append(" WHERE (TermID = {guid {" & Session("TermID").Trim & "}})")

            End If

            gf_ExecuteQuery(Session("cnGlobal"), lstr_UpdateString.ToString)

            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> window.status='Data Updated Successfully.' ; </script>")

            WriteToEventLogFile(Session("gs_UserID").ToString, "Terms", "Modify", lstr_NewName)
            gridTerm.EditItemIndex = -1
            gridTerm.ShowFooter = Session("giTR_AllowAddNew")
            BindGrid("ORDER BY Name;")
            ' Clearing the stored ID and name after a successful update means a later update must
            ' go through EditCommand again to set them.
            Session("TermID") = ""
            Session("TermName") = ""
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & HttpUtility.JavaScriptStringEncode(ex.Message) & "') ; </script>")
        End Try
    End Sub
    Private Sub fp_termDelete()
        Dim lstr_sql As String = ""
        Try

            ' The same provider split as in fp_termUpdate picks the GUID literal form for the key
            ' stored by the delete handler.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lstr_sql = "DELETE FROM TermsTable WHERE TermID ='{" & Session("TermID") & "}'"
            Else
                lstr_sql = "DELETE FROM TermsTable WHERE TermID ={guid {" & Session("TermID") & "}}"
            End If

            ' History, rebind and log happen only when at least one row was removed; with zero
            ' rows the grid is left unchanged.
            If gf_ExecuteQuery(Session("cnGlobal"), lstr_sql) > 0 Then

                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> window.status='Data Deleted Successfully.' ; </script>")
                gp_ChangeIDHistoryAddRecord(1, "TermsTable", Session("TermID").ToString, Session("TermID").ToString, Session("gs_UserID").ToString)
                gridTerm.EditItemIndex = -1
                gridTerm.ShowFooter = Session("giTR_AllowAddNew")
                BindGrid("ORDER BY Name;")
                WriteToEventLogFile(Session("gs_UserID").ToString, "Terms", "Delete", Session("TermName"))
            End If
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & HttpUtility.JavaScriptStringEncode(ex.Message) & "') ; </script>")
        End Try
        ' The stored ID is cleared whether the delete succeeded, matched nothing or failed, and
        ' fp_clearTextBoxes then re-checks permissions.
        Session("TermID") = ""
        fp_clearTextBoxes()
    End Sub

End Class
