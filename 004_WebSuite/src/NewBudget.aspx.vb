#Region "Imports"
Imports System.Data.OleDb
Imports BQTimeLock2015Netx64

#End Region
Partial Public Class NewBudget
    Inherits System.Web.UI.Page
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Holds nothing; it is kept only for the Web Form Designer layout.
    ''' </summary>
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region "Variable Declaration"

    ''' <summary>
    ''' Scratch SQL text shared by several methods. ff_DuplicatebudgetID overwrites it, which is why
    ''' fp_SaveBudget only builds its INSERT after the duplicate check has returned.
    ''' </summary>
    Private f_SQL As String
    Private f_Cmd As OleDbCommand
    Private f_dt As DataTable
    Private f_drow As DataRow
    ''' <summary>
    ''' Set in fp_SaveBudget to a provider-specific date literal. The same text is written into both
    ''' LastUpdated and CreatedOn.
    ''' </summary>
    Private fs_LastUpdated As String = ""

#End Region

#Region " Web Form Code "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A session whose stored "ID" no longer matches the current SessionID is treated as
        ' expired. The page writes the timeout message and Response.End stops processing, so none
        ' of the setup below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Combo filling, labels and client-side handlers are set up only on the first request;
        ' postbacks keep them through view state.
        If Not IsPostBack Then


            fp_fillbudgetCombo()

            ' A custom label from the session replaces the default wording. For example, "Project"
            ' gives the title "Create New Project".
            If Session("Budget_CustomLabel") & "" <> "" Then
                chkBasedOn.Text = "Base " & Session("Budget_CustomLabel") & " on"
                lblTitle.Text = "Create New " & Session("Budget_CustomLabel")
            End If

            lnkNewHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_budget.htm',false)")
            txtNewID.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
            txtNewID.Attributes.Add("onblur", "javascript:CleanString(this)")
            lnkNewCancel.Attributes.Add("onclick", "javascript:window.close()")
            txtNewID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
            txtNewDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        End If

    End Sub

    Private Sub fp_MacSettings()
        txtNewID.Style.Add("width", "266")
        txtNewDesc.Style.Add("width", "266")
        ddBudgetBased.Style.Add("width", "266")
    End Sub


    ''' <summary>
    ''' The list text joins ID and description as "ID |. Description", for example "B1 |. Main
    ''' Group". SQL Server needs + and quoted strings for this, while the other provider uses &amp;
    ''' and doubled double quotes.
    ''' </summary>
    Private Sub fp_fillbudgetCombo()
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            f_SQL = "Select BudgetID,  BudgetID + ' |. ' + BudgetGroupDesc as myText  "
        Else
            f_SQL = "SELECT BudgetID, BudgetID & "" |. "" & BudgetGroupDesc  as myText  "
        End If


        ' Only budgets that are not estimates are offered as sources to copy from.
        f_SQL += " from Budget WHERE IsEstimate = 0"

        ddBudgetBased.DataValueField = "BudgetID"
        ddBudgetBased.DataTextField = "myText"

        f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), f_SQL, 1, 10, Session("MaximumRecords"), True)

        ' A blank row is inserted at position 0 so the list opens on an empty value. An empty
        ' SelectedValue is how fp_SaveBudget tells "no source budget" apart from a real one.
        f_drow = f_dt.NewRow
        f_drow(0) = ""
        f_dt.Rows.InsertAt(f_drow, 0)
        ddBudgetBased.DataSource = f_dt
        ddBudgetBased.DataBind()

    End Sub

    Private Sub lnkNewOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNewOk.Click
        fp_SaveBudget()
    End Sub


    ''' <summary>
    ''' Validates the new ID, inserts the Budget row, and optionally copies the header fields,
    ''' activities and expenses from the chosen source budget. It then closes the window and
    ''' refreshes the opener.
    ''' </summary>
    Private Sub fp_SaveBudget()
        Dim lrst_Budget As System.Data.IDataReader = Nothing
        Dim ls_Sql As String = String.Empty

        ' IDs containing a period are rejected before any database work is done.
        If InStr(txtNewID.Text, ".") > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(NewBudget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','Status: Please enter a valid " & Session("Budget_CustomLabel") & " ID.'); </script>")
            Exit Sub
        End If

        ' ff_DuplicatebudgetID registers its own alert, so this method only has to stop here.
        If ff_DuplicatebudgetID(txtNewID.Text) Then
            Exit Sub
        End If


        ' Date literals are delimited with quotes for SQL Server and with # for the other
        ' provider.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            fs_LastUpdated = "'" & MakeUSDATE(System.DateTime.UtcNow, True) & "'"
        Else
            fs_LastUpdated = " #" & MakeUSDATE(System.DateTime.UtcNow, True) & "# "
        End If
        ' Based on a  Budget
        If chkBasedOn.Checked And ddBudgetBased.SelectedValue <> "" Then
            ' Reads the source budget's EmployeeID, FSID and FSExpID so the new row inherits them.
            ' One INSERT is run for each row the reader returns.
            ls_Sql = "SELECT EmployeeID,FSID,FSExpID FROM Budget WHERE BudgetID='" & Replace(ddBudgetBased.SelectedValue, "'", "''") & "' "
            Try
                lrst_Budget = gf_ExecuteReader(ls_Sql, Session("cnGlobal"))
                Do While lrst_Budget.Read
                    f_SQL = "INSERT INTO Budget(BudgetID,BudgetGroupDesc,Status,EmployeeID,FSID,FSExpID,LastUpdated,CreatedOn, HasLinkedFiles, ApprovalStatus)"
                    f_SQL += " VALUES('" & Replace(txtNewID.Text, "'", "''") & "','" & Replace(txtNewDesc.Text, "'", "''") & "','Active','" & Replace(lrst_Budget.Item("EmployeeID") & "", "'", "''") & "','" & Replace(lrst_Budget.Item("FSID") & "", "'", "''") & "','" & Replace(lrst_Budget.Item("FSExpID") & "", "'", "''") & "'," & fs_LastUpdated & "," & fs_LastUpdated & ","
                    f_SQL += " NULL, NULL );"
                    ' An insert that affects no rows is turned into an exception. The Catch then
                    ' shows an alert and exits before logging or copying child rows.
                    If gf_ExecuteQuery(Session("cnGlobal"), f_SQL) < 1 Then Throw New Exception("Unable to add " & txtNewID.Text)
                Loop
            Catch ex As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(NewBudget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','Status: The " & Session("Budget_CustomLabel") & " could not be saved.'); </script>")
                Exit Sub
            Finally
                ' Runs on every exit from the Try, including the Exit Sub in Catch, so the reader
                ' is always closed.
                gp_CloseReader(lrst_Budget)
            End Try

        Else ' blank Budget
            f_SQL = "INSERT INTO Budget(BudgetID,BudgetGroupDesc,Status,LastUpdated,CreatedOn, HasLinkedFiles, ApprovalStatus)"
            f_SQL += " VALUES('" & Replace(txtNewID.Text, "'", "''") & "','" & Replace(txtNewDesc.Text, "'", "''") & "','Active'," & fs_LastUpdated & "," & fs_LastUpdated & ","
            f_SQL += " NULL, NULL );"
            gf_ExecuteQuery(Session("cnGlobal"), f_SQL)
        End If

        Try
            ' Errors from logging are swallowed, so a logging failure cannot block the copy or the
            ' window close.
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString, "Budget", "New", txtNewID.Text.Trim & " ")
            Catch ex As Exception
            End Try
            ' Activities are copied first, then expenses, both taken from the source budget.
            If chkBasedOn.Checked = True And ddBudgetBased.SelectedValue <> "" Then
                f_SQL = "SELECT * FROM BudgetActivity WHERE BudgetID ='" & Replace(ddBudgetBased.SelectedValue, "'", "''") & "'"
                fp_Add_Budget_Services_Expenses(f_SQL)

                f_SQL = "SELECT * FROM BudgetExpense WHERE BudgetID ='" & Replace(ddBudgetBased.SelectedValue, "'", "''") & "'"
                fp_Add_Budget_Services_Expenses(f_SQL)

            End If
            Session("BudgetMode") = "New Activity"
            fp_fillbudgetCombo()
            ' Closes the dialog and asks the opener to refresh. If the opener call throws, the
            ' script still closes the window.
            Page.ClientScript.RegisterClientScriptBlock(GetType(NewBudget), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")




            Session("NewBudgetID") = txtNewID.Text.Trim

        Catch ex As Exception
            ' The Budget row already exists by this point, which is why the message says "not
            ' saved completely" rather than "not saved".
            Page.ClientScript.RegisterClientScriptBlock(GetType(NewBudget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','Status: The " & Session("Budget_CustomLabel") & " could not be saved completely.'); </script>")
        Finally
            ' The form is cleared whether or not the copy succeeded.
            txtNewID.Text = ""
            txtNewDesc.Text = ""
            chkBasedOn.Checked = False
            ddBudgetBased.SelectedValue = ""
        End Try
    End Sub

    ''' <summary>
    ''' Copies every row matched by sSql into the same table. OleDbCommandBuilder derives the INSERT
    ''' from the single-table SELECT *, so the query must return the table's key. Example: three
    ''' source rows give six rows in dt, and Update inserts only the three Added rows.
    ''' </summary>
    Sub fp_Add_Budget_Services_Expenses(ByVal sSql As String)
        Dim da As New OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
        Dim dt As New DataTable
        Dim ocopybldr As New OleDbCommandBuilder(da)
        Dim i As Integer
        Dim sCount As Integer
        Dim row As DataRow

        da.Fill(dt)
        sCount = dt.Rows.Count

        If sCount > 0 Then
            ' The loop bound is taken before any rows are added, so newly added rows are never
            ' copied again.
            For i = 0 To sCount - 1
                row = dt.NewRow
                row.ItemArray = dt.Rows(i).ItemArray
                ' Column 0 receives a new Guid, which assumes the first column is a GUID key.
                ' BudgetID is then pointed at the new budget.
                row(0) = System.Guid.NewGuid
                row("BudgetID") = txtNewID.Text
                row("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                dt.Rows.Add(row)
            Next
            da.Update(dt)
        End If
        dt = Nothing
    End Sub

    ''' <summary>
    ''' Counts existing Budget rows with this ID. If any exist, it registers the duplicate alert and
    ''' returns True.
    ''' </summary>
    Function ff_DuplicatebudgetID(ByVal lv_NewId As String) As Boolean
        Dim lv_Count As Integer

        f_SQL = "SELECT COUNT(*) FROM Budget WHERE BudgetID ='" & Replace(lv_NewId, "'", "''") & "'"

        lv_Count = gf_ExecuteQueryScalar(f_SQL, Session("cnGlobal"), "Double")

        If lv_Count > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(NewBudget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','You have entered a duplicate  " & Session("Budget_CustomLabel") & " ID.  " & Session("Budget_CustomLabel") & " ID must be a unique value.'); </script>")
            Return True
        Else
            Return False
        End If
    End Function
#End Region

    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Copies the session's BudgetMode into view state on every render, including the "New
        ' Activity" value set after a save.
        ViewState("BudgetMode") = Session("BudgetMode")
    End Sub
End Class
