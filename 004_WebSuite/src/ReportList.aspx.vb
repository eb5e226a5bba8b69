Imports System
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls

Public Class ReportList
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the table most recently loaded for the grid. The page object is recreated on every
    ''' request, so this table is not carried across postbacks.
    ''' </summary>
    Dim dt As New DataTable
    Dim fs_MaxRecords As Integer

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The session's stored ID must match the current session ID. On a mismatch, the expiry
        ' message is written and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Runs on every request, including postbacks, so the hidden decimal-places field always
        ' reflects the current session value.
        txtDecPlaces.Value = Session("No_Decimals")
        If Not Page.IsPostBack Then
            ' Opens Resources.aspx in a focused popup window and passes the control name TextBox1
            ' in the query string.
            cmdBrowse.Attributes.Add("onclick", "javascript:var Nwnd= window.open('Resources.aspx?reqtextbxName=TextBox1','TestRepFile','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            ' When Textbox1 gains focus, every "::" in its value is replaced by a single space.
            ' For example, "a::b::c" becomes "a b c".
            Textbox1.Attributes.Add("onfocus", "javascript:var regEx = new RegExp ('::', 'gi');this.value=this.value.replace(regEx,' ');")
            fp_ControlAttributes()
            ' This is read only on the first load. It lives in an instance field, so it is gone
            ' again on the next postback.
            fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")
            ' The sort direction starts as ASC. As a result, the first click on any column header
            ' in gridExp_SortCommand produces an ascending sort.
            Session("fs_ReportListLastSortOrder") = "ASC"
            fp_HideShowControls()
            Session("fs_ReportListLastSortOrder") = "ASC"
            ' On first load, the grid is filled before fp_ClickNew. This leaves the grid
            ' unselected and the entry form empty, ready for a new record.
            fp_fillReportListGrid(gridReportList.CurrentPageIndex)
            fp_ClickNew()
        End If

    End Sub

    Private Sub fp_GetExpenseSecurity(ByVal UID As String)

    End Sub

    Private Sub fp_ImplementExpenseSecurity()

    End Sub

    Private Sub fp_MacSettings()
        'NOTE:
        'This sub routine is included to adjust the controls to be Mac firendly because 
        'the size of the screen is different from that of Windows.
        '
        txtReportName.Style.Add("width", "96")
        txtReportFile.Style.Add("width", "96")
        txtGroupName.Style.Add("width", "289")
    End Sub

    ''' <summary>
    ''' Called on first load and after a save. With both links disabled, no update or cancel can
    ''' happen until a row is selected or the form is reset.
    ''' </summary>
    Private Sub fp_HideShowControls()

        lnkUpdate.Enabled = False
        lnkCancel.Enabled = False
    End Sub

    ''' <summary>
    ''' Attaches client-side handlers to the three text boxes: CleanString runs when a box loses
    ''' focus, and AlphaNumericOnly decides whether each keypress is accepted.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        txtReportName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtReportFile.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtGroupName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtReportName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtReportFile.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtGroupName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from non-system rows of ReportList. It counts the rows to decide whether
    ''' the grid is visible, stores the base SELECT, and appends the saved ORDER BY or a default.
    ''' PageNumber defaults to 0. IsUpdate keeps the current selection when binding.
    ''' </summary>
    Private Sub fp_fillReportListGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal IsUpdate As Boolean = False)
        Dim li_count As Integer
        Dim ls_sortstring As String
        Dim ls_Where As String
        Try
            ' The count is fetched as a Double and stored in an Integer. A count of zero hides the
            ' grid entirely instead of showing an empty one.
            li_count = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM ReportList WHERE isSystemReport=0;", _
                                                 Session("cnGlobal"), "Double")
            If li_count > 0 Then
                gridReportList.Visible = True
            Else
                gridReportList.Visible = False

            End If
            ls_Where = "SELECT ReportID,ReportName,ReportFileName,ReportGroup FROM ReportList WHERE isSystemReport=0"

            ' The base SELECT is kept in session so that gridExp_SortCommand can rebuild the query
            ' with a new ORDER BY without repeating this text.
            Session("fs_ReportSelect") = ls_Where

            ' Uses the ORDER BY saved by the sort handler when there is one. For example, " ORDER
            ' BY ReportName ASC" yields "SELECT ... WHERE isSystemReport=0 ORDER BY ReportName
            ' ASC;".
            If Session("fs_ReportListOrderBy") <> "" Then
                ls_sortstring = Session("fs_ReportListOrderBy")
            Else
                ls_sortstring = " ORDER BY LastUpdated DESC"

            End If

            Session("fs_ReportListSQL") = ls_Where & ls_sortstring & ";"

            dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_ReportListSQL"), _
                                 PageNumber, 10, "10000", True)
            If IsUpdate Then
                BindGrid(gridReportList, dt, True)
            Else
                BindGrid(gridReportList, dt)
            End If


        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' The data source is set to Nothing before the new table is assigned and bound. Binding errors
    ''' are not raised; they are shown in Label3.
    ''' </summary>
    Public Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable, Optional ByVal IsUpdate As Boolean = False)
        'IsUPdate is used to check if its already been bound and needs updation so Selectedindex is not set to -1. 
        Try
            grid.DataSource = Nothing
            grid.DataSource = pTable
            grid.DataBind()
            If Not IsUpdate Then
                ' A fresh bind clears the selection. An update rebind skips this, so the row that
                ' was just edited stays selected.
                grid.SelectedIndex = -1
            End If
        Catch ex As Exception
            Me.Label3.Text = ex.Message.ToString
        End Try

    End Sub

    Private Sub gridExp_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridReportList.SelectedIndexChanged
        fp_DisplaySelectedRecord()
    End Sub

    ''' <summary>
    ''' Reads the ID from cell 1 of the selected row and loads that record into the text boxes.
    ''' Because the links are switched before the ID is read, a failure leaves them switched and is
    ''' swallowed silently.
    ''' </summary>
    Private Sub fp_DisplaySelectedRecord()
        'Displays the selected report information in the textboxes and other related 
        'infrormation these contorls

        Try
            'make everything enable and visible 
            lnkUpdate.Enabled = True
            ' Printing is allowed only when the session's AllowPrint_Exp value permits it.
            lnkPrint.Enabled = Session("AllowPrint_Exp")
            lnkSave.Enabled = False
            lnkCancel.Enabled = True
            txtGroupName.Focus()

            Dim ls_id As String = gridReportList.SelectedItem.Cells(1).Text
            fp_ProcessSessionVariables(True, True, ls_id)

            lnkDelete.Attributes.Remove("onclick")
            ' The delete confirmation is attached only while a record is shown. fp_ClickNew
            ' removes it again.
            lnkDelete.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the selected row?');")
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Fills the text boxes from one ReportList row. It acts only when pDoFlood is True and pID is
    ''' non-empty; any other call returns without changing anything.
    ''' </summary>
    Private Sub fp_ProcessSessionVariables(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")
        Dim sSQL As String = String.Empty
        Dim dr As IDataReader = Nothing
        Dim sFields As String = String.Empty

        If pDoFlood Then
            If pID <> "" Then
                ' Single quotes in the ID are doubled before it is placed in the literal, so an ID
                ' such as a'b becomes 'a''b'.
                sSQL = "SELECT * FROM ReportList WHERE ReportID = '" & pID.Replace("'", "''") & "';"
                Try
                    dr = gf_ExecuteReader(sSQL, Session("cnGlobal"))
                    If dr.Read Then
                        ' Concatenating with "" turns a null column into an empty string, so the
                        ' text boxes never receive DBNull.
                        txtReportName.Text = dr("ReportName") & ""
                        txtReportFile.Text = dr("ReportFileName") & ""
                        txtGroupName.Text = dr("ReportGroup") & ""
                    End If
                    gp_CloseReader(dr)


                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    sSQL = Nothing
                    ' Closing the reader again in Finally means it is released even when Read or
                    ' the field access throws.
                    gp_CloseReader(dr)
                    sFields = Nothing
                End Try
            End If
        End If

    End Sub

    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' On Error Resume Next ignores any failure here, so the close script is still attempted.
        On Error Resume Next
        Me.MaintainScrollPositionOnPostBack = False
        ' The registered script closes the browser window when the response loads.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ReportList), "Alert Message", "<script language=Javascript> window.close(); </script>")
    End Sub

    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        Session("ReportListMode") = ""
        fp_ClickNew()
    End Sub

    ''' <summary>
    ''' Puts the form into new-record state: the inputs are enabled, Save is on, Update is off, the
    ''' selection is cleared, the delete confirmation is removed, and the text is cleared. Any
    ''' failure is swallowed.
    ''' </summary>
    Private Sub fp_ClickNew()
        Try
            txtReportFile.Enabled = True
            txtReportName.Enabled = True
            txtReportName.Focus()


            lnkSave.Enabled = True
            lnkUpdate.Enabled = False
            lnkCancel.Enabled = True
            fp_ProcessSessionVariables(True)
            gridReportList.SelectedIndex = -1
            lnkDelete.Attributes.Remove("onclick")
            fp_ClearControls()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Sub fp_ClearControls()
        txtGroupName.Text = ""
        txtReportFile.Text = ""
        txtReportName.Text = ""
    End Sub
    ''' <summary>
    ''' Used after a delete. It refills the grid, then selects and shows the first row.
    ''' </summary>
    Sub fp_CancelCP()
        Try
            lnkUpdate.Enabled = False
            SetGridEditMode()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' When flag is False, the refill is skipped because the caller has already bound the grid. It
    ''' then selects row 0. If the grid is empty, fp_DisplaySelectedRecord fails quietly inside its
    ''' own handler.
    ''' </summary>
    Private Sub SetGridEditMode(Optional ByVal flag As Boolean = True)
        'NOTE: This  sub routine is used as a callback to refresh the grid based on changes 
        '      done in the details page. Depending on whether its an update or a save ,the 
        '      corresponding action would take place
        Try
            If flag = True Then
                fp_fillReportListGrid()
            End If
            gridReportList.SelectedIndex = 0
            fp_DisplaySelectedRecord()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        ' The refill happens before fp_ClickNew, so the cleared form matches a freshly loaded
        ' grid.
        fp_fillReportListGrid()
        fp_ClickNew()
        Session("fs_ReportListWhere") = ""
        ' Cancel is disabled after fp_ClickNew, because fp_ClickNew turns it back on.
        lnkCancel.Enabled = False

    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveRecord()
    End Sub

    ''' <summary>
    ''' Passes when either Textbox1 or txtReportFile has text. Only when both are empty does it
    ''' raise a client-side modal alert and focus txtReportFile.
    ''' </summary>
    Private Function ff_GeneralRequiredFieldsExists() As Boolean
        'TO CHECK FOR REQUIRED FILEDS EXISTANCE
        ' Validation for text boxes
        If Textbox1.Text = "" And txtReportFile.Text = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ReportList), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','ReportFile Name is a required field'); </script>")
            txtReportFile.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checks only the name in Textbox1. When Textbox1 is empty, it returns False without querying,
    ''' even if txtReportFile has text. Any exception leaves the function with its default value of
    ''' False.
    ''' </summary>
    Private Function ff_IsDuplicate() As Boolean
        'This function checks for existance of another report with the same file name as the one that user
        '   entered
        Dim QueryString As String

        Dim lsCustNameXml As String
        Try
            If Textbox1.Text <> "" Then
                lsCustNameXml = Textbox1.Text.Trim
            Else
                lsCustNameXml = txtReportFile.Text.Trim
                Return False
            End If
            If lsCustNameXml <> String.Empty Then
                QueryString = "SELECT COUNT(*) FROM ReportList WHERE ReportFileName='" & lsCustNameXml.Replace("'", "''") & _
                                "'"

                ' The scalar result is compared as a string, so any count other than "0" counts as
                ' a duplicate. The alert text is JavaScript-encoded before being embedded in the
                ' script.
                If (gf_ExecuteQueryScalar(QueryString, Session("cnGlobal")) <> "0") Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ReportList), "Alert", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & "Either the Uploaded file Alraedy exists or" & "\n" & " Cannot Upload " & HttpUtility.JavaScriptStringEncode(Textbox1.Text) & "');</script>")
                    ff_IsDuplicate = True
                    Exit Function
                Else
                    Return False
                End If
            End If

        Catch ex As Exception
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Inserts a new ReportList row. It runs only if the required-field and duplicate checks pass,
    ''' then resets the grid and form. This local dt shadows the page field, so the grid's table is
    ''' untouched.
    ''' </summary>
    Private Sub fp_SaveRecord()
        Dim ds As OleDbDataAdapter
        Dim cb As OleDbCommandBuilder
        Dim dt As DataTable
        Dim sSQL As String
        Dim lsFields As String = String.Empty

        'CHECK FOR EXISTANCE OF ALL REQUIRED FIELDS
        If Not ff_GeneralRequiredFieldsExists() Then
            Exit Sub
        End If
        'CHECK IF THERE ARE ALREADY EXISTING RECORDS WITH SAME InternalReportFilename
        If ff_IsDuplicate() Then
            Exit Sub
        End If

        'ESTABLISHING CONNECTION TO REPORT LIST TABLE
        sSQL = "SELECT * FROM ReportList WHERE 1 = 2 ;"

        ds = New OleDbDataAdapter(sSQL, CType(Session("CnGlobal"), OleDbConnection))
        dt = New DataTable
        cb = New OleDbCommandBuilder(ds)
        Try
            ds.Fill(dt)
            Dim dr As DataRow = dt.NewRow
            ' A new GUID is generated here for each insert, rather than being taken from the form.
            dr("ReportID") = Guid.NewGuid
            dr("ReportName") = gf_CleanString(txtReportName.Text.Trim)
            ' IIf evaluates both branches. It takes Textbox1 trimmed when it has text, otherwise
            ' txtReportFile untrimmed: with "  a.rpt " in Textbox1, "a.rpt" is stored.
            dr("ReportFileName") = gf_CleanString(IIf(Textbox1.Text = "", txtReportFile.Text, Textbox1.Text.Trim))
            dr("ReportGroup") = gf_CleanString(txtGroupName.Text.Trim)
            dr("isSystemReport") = 0
            ' LastUpdated is written in UTC. The grid's default ORDER BY LastUpdated DESC puts
            ' this row first.
            dr("LastUpdated") = Date.UtcNow

            dt.Rows.Add(dr)
            ds.UpdateCommand = cb.GetUpdateCommand
            ' The new row is in the Added state, so Update inserts it using the insert command the
            ' command builder generates.
            ds.Update(dt)

            'ESTABLISH THE INDEX OF THE RECORD TO BE FOCUSED ON GRID,
            'DISPLAY RECORD FOCUSED ON GRID,
            'SET CONTROLS FOR NEXT UPDATE
            Try
            Catch ex As Exception
                'just in case.
            End Try
            fp_HideShowControls()
            fp_fillReportListGrid()
            ' Called last so the form is left empty, with Save and Cancel enabled, for the next
            ' entry.
            fp_ClickNew()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' The adapter, table and builder are created before Try, so none of them can be
            ' Nothing when they are disposed here.
            ds.Dispose() 'Destroy the DA
            ds = Nothing

            dt.Dispose()
            dt = Nothing

            cb.Dispose()
            cb = Nothing

            sSQL = Nothing
        End Try


    End Sub

    Private Function ff_IsDuplicateClientID(ByVal NewExptID As String) As Boolean

    End Function


    Private Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        Session("ReportListMode") = "update"
        fp_ReportListUpdate()
    End Sub

    ''' <summary>
    ''' Updates the selected row with a parameterized statement on its own connection. OleDb binds ?
    ''' parameters by position, so the three AddWithValue calls must stay in the order ReportName,
    ''' ReportFileName, ReportGroup.
    ''' </summary>
    Private Sub fp_ReportListUpdate()
        Dim QueryString As String

        If Not ff_GeneralRequiredFieldsExists() Then
            Exit Sub
        End If
        'CHECK IF THERE ARE ALREADY EXISTING RECORDS WITH SAME REPORT FILE NAME
        If ff_IsDuplicate() Then
            Exit Sub
        End If
        'ESTABLISHING CONNECTION TO REPORT LIST TABLE

        Try
            QueryString = "UPDATE ReportList SET "
            QueryString = QueryString & "ReportName = ?, "
            QueryString = QueryString & "ReportFileName = ? ,"
            QueryString = QueryString & "ReportGroup = ? ,"
            ' The UTC timestamp is embedded as a string produced by MakeUSDATE rather than passed
            ' as a parameter.
            QueryString = QueryString & "LastUpdated= '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            ' The ID comes from cell 1 of the selected row. If no row is selected, this throws and
            ' the exception handler reports it.
            QueryString = QueryString & " WHERE ReportID = " & " {guid {" & gridReportList.SelectedItem.Cells(1).Text & "}};"
            ' A new connection is built from the session connection's connection string. The Using
            ' blocks close it even when the command fails.
            Using cn As New OleDbConnection(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).ConnectionString)
                Using cmd As New OleDbCommand(QueryString, cn)
                    cmd.Parameters.AddWithValue("@ReportName", gf_CleanString(txtReportName.Text))
                    cmd.Parameters.AddWithValue("@ReportFileName", gf_CleanString(IIf(Textbox1.Text = "", txtReportFile.Text, Textbox1.Text.Trim)))
                    cmd.Parameters.AddWithValue("@ReportGroup", gf_CleanString(txtGroupName.Text))
                    cn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using


            'ESTABLISH THE INDEX OF THE RECORD TO BE FOCUSED ON GRID,
            'DISPLAY RECORD FOCUSED ON GRID,
            'SET CONTROLS FOR NEXT UPDATE
            Try
            Catch ex As Exception
                'just in case.
            End Try
            ' Refills page 0 with IsUpdate set to True, so SelectedIndex is not reset to -1 after
            ' the edit.
            fp_fillReportListGrid(, True)

        Catch ex As Exception

            gp_ExceptionHandler(ex, False, "")
        Finally

            QueryString = Nothing
        End Try

    End Sub

    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        fp_DeleteCP()
    End Sub

    Private Sub fp_DeleteCP()
        'DELETES THE RECORD WHICH IS FOCUSSED ON IN THE GRID
        Dim lnretcode As Short = 0
        Dim lsSQL As String = String.Empty

        ' A negative SelectedIndex means no row is chosen. An alert is shown and nothing is
        ' deleted.
        If gridReportList.SelectedIndex < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ReportList), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Select a record to delete'); </script>")
            Exit Sub
        End If

        Try
            ' The ID is wrapped in braces before being passed. The grid is refilled only when
            ' gf_DeleteRecord returns 0.
            lnretcode = gf_DeleteRecord("{" & gridReportList.SelectedItem.Cells(1).Text & "}", "ReportID", "ReportList", Session("gs_DataProvider"), Session("cnGlobal"))
            If lnretcode = 0 Then
                fp_CancelCP()
            End If
            Exit Sub

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            lnretcode = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the sort direction. Clicking the same column again flips between ASC and DESC; a
    ''' different column always starts at ASC. For example, ReportName gives ASC, then ReportName
    ''' again gives DESC, then ReportGroup gives ASC.
    ''' </summary>
    Private Sub gridExp_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridReportList.SortCommand
        Try
            Dim fs_SortByDesc As String
            If Session("fs_ReportListSortField") = e.SortExpression.ToString Then
                If Session("fs_ReportListLastSortOrder") = "ASC" Then
                    fs_SortByDesc = e.SortExpression.ToString & " DESC"
                    Session("fs_ReportListLastSortOrder") = "DESC"
                Else
                    fs_SortByDesc = e.SortExpression.ToString & " ASC"
                    Session("fs_ReportListLastSortOrder") = "ASC"
                End If
            Else
                fs_SortByDesc = e.SortExpression.ToString & " ASC"
                Session("fs_ReportListLastSortOrder") = "ASC"
            End If
            Session("fs_ReportListOrderBy") = " ORDER BY " & fs_SortByDesc
            ' Unlike fp_fillReportListGrid, this query includes the session's fs_ReportListWhere
            ' and uses the session's MaximumRecords value.
            Session("fs_ReportListSQL") = Session("fs_ReportSelect") & Session("fs_ReportListWhere") & Session("fs_ReportListOrderBy") & ";"
            dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_ReportListSQL"), gridReportList.CurrentPageIndex, 10, Session("MaximumRecords"), True)

            BindGrid(gridReportList, dt)

            ' The field is saved only after a successful bind, so the next click on the same
            ' column toggles against it.
            Session("fs_ReportListSortField") = e.SortExpression.ToString
            fp_ProcessSessionVariables(True)
            lnkUpdate.Enabled = False
            ' Passes False because the grid is already bound. The first row is then selected and
            ' shown in the form.
            SetGridEditMode(False)
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBrowse.Click

    End Sub
End Class
