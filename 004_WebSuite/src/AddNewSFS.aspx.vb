' Adds a new row to FeeSchedule from a pop-up window. When SFSBasedOn is checked, it also copies
' the FeeScheduleDetail rows of the schedule selected in cboSchBasedOn under the new ID. The
' drop-down is bound on first load from a DataTable already held in Session under FSTable. Each
' save builds its own empty table and command builder, inserts one row, and registers script that
' closes the window and refreshes the opener. It leaves NewSFSID, ShowNewInfo and NoRecords in
' Session, and sends errors to gp_ExceptionHandler instead of letting them propagate.
Option Explicit On
Imports System.Data
Imports System.Data.OleDb


Public Class AddNewSFS
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Replaced on first load by the Session connection; the insert code reads Session("CnGlobal")
    ''' directly rather than this field.
    ''' </summary>
    Dim con As New OleDbConnection
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' If the stored ID differs from the current session ID, a timeout message is written and
        ' the request ends before the controls are bound.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Recomputed on every request; a missing NoRecords value does not equal True, so
        ' AlternateCheck becomes False.
        If Session("NoRecords") = True Then
            Session("AlternateCheck") = True
        Else
            Session("AlternateCheck") = False
        End If

        If Not Page.IsPostBack Then
            'Get the global connection object.
            con = Session("cnGlobal")

            Dim dtTable As DataTable


            ' FSTable must already be in Session; its FSID column supplies the drop-down values.
            dtTable = CType(Session("FSTable"), DataTable)


            cboSchBasedOn.DataValueField = "FSID"
            cboSchBasedOn.DataSource = dtTable
            cboSchBasedOn.DataBind()
            ' A blank first entry is added after binding and selected, so no schedule is chosen by
            ' default.
            cboSchBasedOn.Items.Insert(0, "")
            cboSchBasedOn.SelectedIndex = 0

            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_sfs.htm','false')") 'Help URL

        End If


    End Sub

    ''' <summary>
    ''' Performs the same steps as lnkSave_Click, except that FSID is stored untrimmed and the
    ''' detail copy runs after the Try block rather than inside it.
    ''' </summary>
    Private Sub ImgAddFeeSch_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        ' Rejects an ID that is blank, starts with a space, or contains a comma or single quote;
        ' for example "B,2" is refused for its comma.
        If txtSFSID.Text.Trim = "" Or txtSFSID.Text.StartsWith(" ") Or txtSFSID.Text.IndexOf(",") >= 0 Or txtSFSID.Text.IndexOf("'") >= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewSFS), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('New SFS','Please enter a valid SFS ID\n. Try removing leading spaces and comma/single quotes from Fee Schedule ID'); </script>")
            Exit Sub
        Else
            ' CheckDuplicateSFS shows the duplicate alert itself, so this branch only exits.
            If CheckDuplicateSFS(txtSFSID.Text.Trim) Then ' returntype boolean, duplicate true then exit, false then create new fs.
                Exit Sub
            End If
        End If

        Try
            Dim odatatadapter As OleDbDataAdapter
            Dim oledbbuilder As OleDbCommandBuilder
            Dim dRow As DataRow
            Dim dtTable As DataTable
            Dim Status As String = Nothing
            ' The condition 1=2 matches no rows, so Fill loads only the FeeSchedule schema. The
            ' new row is then the only row in the table, and the only one Update inserts.
            Dim Sql As String = "Select * from FeeSchedule where 1=2 ;"

            odatatadapter = New OleDbDataAdapter(Sql, CType(Session("CnGlobal"), OleDbConnection))
            dtTable = New DataTable
            ' The builder supplies the INSERT command that Update uses for the added row.
            oledbbuilder = New OleDbCommandBuilder(odatatadapter)

            odatatadapter.Fill(dtTable)
            dRow = dtTable.NewRow()

            dRow("FSID") = txtSFSID.Text 'Insert record
            dRow("FSName") = txtSFSDesc.Text 'Insert record

            If SFSBasedOn.Checked = True Then
                ' The copied schedule's Status is looked up by the drop-down's value; an empty
                ' result becomes Active.
                Status = gf_ExecuteQueryScalar("Select status from FeeSchedule where FSID='" & cboSchBasedOn.SelectedValue.Trim.Replace("'", "''") & "'", Session("CnGlobal"))
                If Status = "" Then
                    Status = "Active"
                End If
            Else
                Status = "Active"
            End If
            dRow("Status") = Status
            ' Stores the server's local time converted to UTC.
            dRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
            dtTable.Rows.Add(dRow)

            odatatadapter.Update(dtTable)
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewSFS), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            Session("NewSFSID") = txtSFSID.Text.Trim
            Session("ShowNewInfo") = True
            Session("NoRecords") = False
        Catch Excep As Exception
            gp_ExceptionHandler(Excep, False, "")
        End Try


        ' Runs after the Try block has finished, whether the insert succeeded or went to the
        ' exception handler.
        If SFSBasedOn.Checked = True Then
            IsertSFSDetail()
        End If

    End Sub
    Private Function CheckDuplicateSFS(ByVal NewSFSID As String) As Boolean

        ' The count is read as Double and stored in an Integer; any value above zero counts as a
        ' duplicate.
        Dim SFSCount As Integer = gf_ExecuteQueryScalar("SELECT Count(*) FROM FeeSchedule WHERE FSID='" & Trim(NewSFSID).Replace("'", "''") & "';", Session("cnGlobal"), "Double")
        If SFSCount > 0 Then
            ' The alert is registered here, so callers only need to check the return value.
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewSFS), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('New SFS','You have entered a duplicate SFS ID.The SFS ID you enter must be unique.'); </script>")
            Return True
        Else
            Return False
        End If

    End Function
    Private Sub IsertSFSDetail()

        Try
            Dim DtTable As DataTable = New DataTable
            Dim ODataAdapter As OleDbDataAdapter
            Dim Dr As DataRow
            Dim OleBuiler As OleDbCommandBuilder
            Dim intLoop As Integer

            ' Loads the source schedule's detail rows, by the selected item's text, into the same
            ' table the copies are added to.
            ODataAdapter = New OleDbDataAdapter("Select * from FeeScheduleDetail where FSID='" & cboSchBasedOn.SelectedItem.Text.Trim.Replace("'", "''") & "'", CType(Session("CnGlobal"), OleDbConnection))
            OleBuiler = New OleDbCommandBuilder(ODataAdapter)
            ODataAdapter.Fill(DtTable)
            ' VB evaluates the loop bound once, so only the original rows are copied. For example,
            ' three source rows give indexes 0 to 2 and three appended rows, and only those added
            ' rows are inserted by Update.
            For intLoop = 0 To DtTable.Rows.Count - 1
                Dr = DtTable.NewRow

                Dr.ItemArray = DtTable.Rows(intLoop).ItemArray
                ' Each copy gets a fresh FSCounter GUID, the current UTC time, and the new
                ' schedule's FSID.
                Dr.Item("FSCounter") = System.Guid.NewGuid
                Dr.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                Dr.Item("FSID") = txtSFSID.Text.Trim
                DtTable.Rows.Add(Dr)
            Next
            ODataAdapter.Update(DtTable)

        Catch ex As Exception
            ' Errors are passed to gp_ExceptionHandler, so a failed copy does not undo the
            ' schedule row already saved.
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' This is the handler wired to the save link. It trims the ID before storing it, and it copies
    ''' details inside the Try block, so an exception from the insert skips the copy.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click

        If txtSFSID.Text.Trim = "" Or txtSFSID.Text.StartsWith(" ") Or txtSFSID.Text.IndexOf(",") >= 0 Or txtSFSID.Text.IndexOf("'") >= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewSFS), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('New SFS','Please enter a valid SFS ID\n. Try removing leading spaces and comma/single quotes from Fee Schedule ID'); </script>")
            Exit Sub
        Else
            If CheckDuplicateSFS(txtSFSID.Text.Trim) Then ' returntype boolean, duplicate true then exit, false then create new fs.
                Exit Sub
            End If
        End If

        Try
            Dim odatatadapter As OleDbDataAdapter
            Dim oledbbuilder As OleDbCommandBuilder
            Dim dRow As DataRow
            Dim dtTable As DataTable
            Dim Status As String = Nothing
            Dim Sql As String = "Select * from FeeSchedule where 1=2 ;"

            odatatadapter = New OleDbDataAdapter(Sql, CType(Session("CnGlobal"), OleDbConnection))
            dtTable = New DataTable
            oledbbuilder = New OleDbCommandBuilder(odatatadapter)

            odatatadapter.Fill(dtTable)
            dRow = dtTable.NewRow()

            dRow("FSID") = txtSFSID.Text.Trim 'Insert record
            dRow("FSName") = txtSFSDesc.Text 'Insert record

            If SFSBasedOn.Checked = True Then
                Status = gf_ExecuteQueryScalar("Select status from FeeSchedule where FSID='" & cboSchBasedOn.SelectedValue.Trim.Replace("'", "''") & "'", Session("CnGlobal"))
                If Status = "" Then
                    Status = "Active"
                End If
            Else
                Status = "Active"
            End If
            dRow("Status") = Status
            dRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
            dtTable.Rows.Add(dRow)

            odatatadapter.Update(dtTable)
            ' Closes the pop-up and calls RefreshOpener on the opener; if that call throws, the
            ' catch just closes the window.
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewSFS), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            Session("NewSFSID") = txtSFSID.Text.Trim
            Session("ShowNewInfo") = True
            Session("NoRecords") = False

            ' The details are copied only after the schedule row is inserted.
            If SFSBasedOn.Checked = True Then
                IsertSFSDetail()
            End If
        Catch Excep As Exception
            gp_ExceptionHandler(Excep, False, "")
        End Try

    End Sub

    Private Sub LnlClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnlClose.Click

        ' Closes the pop-up on the client after the postback, without saving anything.
        Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewSFS), "Close Window", "<script language=Javascript> window.close(); </script>")

    End Sub

    '--------------------------------------------------------------------------------------------------------
    'Procedure      :       'fp_HardCodeControlwidth
    'Description    :        Adding Browser dependent controls. (Changing control size depending on browser)
    'Parameters     :       
    '--------------------------------------------------------------------------------------------------------

    Private Sub fp_HardCodeControlwidth()
        ' Gives both text boxes the same fixed width through inline style.
        txtSFSID.Style.Add("Width", "266")
        txtSFSDesc.Style.Add("Width", "266")

    End Sub
End Class
