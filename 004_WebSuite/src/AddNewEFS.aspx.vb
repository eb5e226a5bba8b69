' Adds a new row to FeeScheduleExp from a pop-up window. When chkBasedOn is checked, it also
' copies the FeeScheduleDetailExp rows of the schedule picked in ddbasedOn under the new ID. On
' first load the page reads FeeScheduleExp into a DataTable and keeps it, with its adapter, in
' Session. The save click then appends a row to that table and writes it back through the same
' adapter. After saving, registered script closes the window and asks the opener to refresh; all
' database work uses the OleDbConnection held in Session under cnGlobal.
Option Explicit On
Imports System.Data
Imports System.Data.OleDb

Public Class AddNewEFS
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

    '--------------------------------------------------------------------------------------------------------
    'Procedure   : Page_Load
    'Description : Code that runs on page load
    'Parameters  :
    '--------------------------------------------------------------------------------------------------------   
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A mismatch between the stored ID and the current session ID means the session was reset
        ' or never set up, so the timeout message is written and Response.End stops the request
        ' before any control or database code runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Runs on every request, postbacks included; a missing EFS_NoRecords value does not
        ' compare equal to True, so EFS_AlternateCheck becomes False.
        If Session("EFS_NoRecords") = True Then
            Session("EFS_AlternateCheck") = True
        Else
            Session("EFS_AlternateCheck") = False
        End If

        ' The drop-down and the Session copies of the table and adapter are built only on first
        ' load, so the save postback depends on this branch having already run.
        If Not IsPostBack Then
            fp_floodScheduleIdsDropDown()
            fp_setAttributes()
        End If

    End Sub

    '--------------------------------------------------------------------------------------------------------
    'Procedure   : Fp_setAtrributes
    'Description :handles the click events
    'Parameters  : 
    '--------------------------------------------------------------------------------------------------------
    Private Sub fp_setAttributes()
        ' Both links act in the browser only: help opens the page's help topic through
        ' DisplayHelp, and cancel closes the pop-up without posting back.
        lnk_NHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_efs.htm','false')") 'Help URL
        lnk_NCancel.Attributes.Add("onclick", "javascript:window.close()")

    End Sub

    '--------------------------------------------------------------------------------------------------------
    'Procedure   : Fp_getBrowsercompatability
    'Description : Chanaging the size of the text boxes according to browser 
    'Parameters  : 
    '-------------------------------------------------------------------------------------------------------- 
    Private Sub fp_getBrowsercompatability()

        ' Gives both text boxes the same fixed width through inline style.
        txtNewScheduleID.Style.Add("width", "266")
        txtNewScheduleDesc.Style.Add("width", "266")
    
    End Sub

    '--------------------------------------------------------------------------------------------------------
    'Procedure   : Fp_floodScheduleIdsDropDown
    'Description : Populating Existing schedule Ids   
    'Parameters  : 
    '--------------------------------------------------------------------------------------------------------   
    Private Sub fp_floodScheduleIdsDropDown()

        Try


            Dim oDataTable As New DataTable
            ' The four columns selected here are the ones the save later fills, so the cached
            ' table's schema matches the new row.
            Dim oDataAdapter As New OleDbDataAdapter("Select FSExpID,FSNAME,Status,LastUpDated from FeeScheduleExp", CType(Session("cnGlobal"), OleDbConnection))
            Dim cmd As OleDbCommandBuilder

            oDataAdapter.Fill(oDataTable)
            ' The command builder lets the adapter generate the INSERT that Update runs later,
            ' after the adapter is read back from Session.
            cmd = New OleDbCommandBuilder(oDataAdapter)

            'Filling Dropdown With FSExpID
            ddbasedOn.DataValueField = "FSExpID"
            ddbasedOn.DataSource = oDataTable
            ddbasedOn.DataBind()


            ddbasedOn.DataValueField = "FSExpID"
            ddbasedOn.DataSource = oDataTable
            ddbasedOn.DataBind()


            ' Caching the table and adapter lets the save postback add to the same table instead
            ' of querying again.
            Session("dt_ExpSchedule") = oDataTable
            Session("da_ExpSchedule") = oDataAdapter

        Catch ex As Exception
            ' Rethrows the exception unchanged, so errors reach the page's normal error handling.
            Throw
        End Try


    End Sub


    '--------------------------------------------------------------------------------------------------------
    'Procedure   : fp_saveNewScheduleID
    'Description : Saving new Schedule ID
    'Parameters  : 
    '--------------------------------------------------------------------------------------------------------
    Private Sub fp_saveNewScheduleID()

        ' Rejects an ID that is blank, starts with a space, or contains a comma or single quote;
        ' for example " A1" is refused for its leading space, even though the trimmed value would
        ' pass.
        If txtNewScheduleID.Text.Trim = "" Or txtNewScheduleID.Text.StartsWith(" ") Or txtNewScheduleID.Text.IndexOf(",") >= 0 Or txtNewScheduleID.Text.IndexOf("'") >= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewEFS), "Alert Message", "<script language=Javascript> var Msg='Please enter a valid EFS ID\n';Msg+='Try removing leading spaces and comma/single quotes from Fee Schedule ID';alert(Msg); </script>")
            Exit Sub
        End If
        Dim Status As String = Nothing

        If txtNewScheduleID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewEFS), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('New EFS','ScheduleID is Required.'); </script>")
            Exit Sub
        Else

        End If

        ' The duplicate test queries the database, not the cached table, so IDs saved elsewhere
        ' since the page loaded are also caught.
        If ff_chechkDupeID(txtNewScheduleID.Text.Trim) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewEFS), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('New EFS','Duplicate is Required.'); </script>")
            Exit Sub
        End If

        Dim dr As DataRow
        ' The row is created from the Session table, so it has the columns of the first-load
        ' SELECT.
        dr = CType(Session("dt_ExpSchedule"), DataTable).NewRow

        dr.Item("FSExpID") = txtNewScheduleID.Text.Trim
        dr.Item("FSName") = txtNewScheduleDesc.Text.Trim

        If chkBasedOn.Checked Then
            ' A based-on schedule passes its Status to the new one, looked up by the drop-down's
            ' value; if the lookup yields an empty value, the status becomes Active.
            Status = gf_ExecuteQueryScalar("Select status from FeeScheduleExp where FSExpID='" & ddbasedOn.SelectedValue.Trim.Replace("'", "''") & "'", Session("CnGlobal"))
            If Status = "" Then
                Status = "Active"
            End If
        Else
            Status = "Active"
        End If
        dr.Item("Status") = Status
        ' LastUpdated is the server's local time converted to UTC.
        dr.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
        CType(Session("dt_ExpSchedule"), DataTable).Rows.Add(dr)
        ' Rows that came from Fill are unchanged, so Update sends only the newly added row through
        ' the builder's INSERT.
        CType(Session("da_ExpSchedule"), OleDbDataAdapter).Update(CType(Session("dt_ExpSchedule"), DataTable))

        ' Details are copied only after the parent row is saved. Rebuilding the drop-down
        ' afterwards also replaces the cached table and adapter in Session.
        If chkBasedOn.Checked And (Not ddbasedOn.SelectedItem Is Nothing) Then
            fp_FillDetails()
            fp_floodScheduleIdsDropDown()
        End If


        ' Setting EFS_NoRecords to False makes the next page load set EFS_AlternateCheck to False.
        Session("NewRecordAdded") = True
        Session("EFS_NoRecords") = False

        ' The script closes the pop-up and calls RefreshOpener on the opening window; if that call
        ' throws, the catch just closes the window.
        Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewEFS), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
        Session("NewEFSID") = txtNewScheduleID.Text.Trim

        txtNewScheduleID.Text = ""
        txtNewScheduleDesc.Text = ""
        chkBasedOn.Checked = False
    End Sub

    '--------------------------------------------------------------------------------------------------------
    'Procedure   : Sub fp_FillDetails
    'Description : filling dt_Expschedule details 
    'Parameters  : 
    '--------------------------------------------------------------------------------------------------------
    Private Sub fp_FillDetails()

        Try
            ' Loads the source schedule's detail rows by the selected item's text, with single
            ' quotes doubled inside the SQL literal.
            Dim oDataAdapter As New OleDbDataAdapter("select * from FeeScheduleDetailExp where FSExpID='" & ddbasedOn.SelectedItem.Text.Trim.Replace("'", "''") & "'", CType(Session("CnGlobal"), OleDbConnection))
            Dim oDataTable As New DataTable
            Dim oCmdBldr As New OleDbCommandBuilder(oDataAdapter)

            Dim drInsert As DataRow
            Dim intLoop As Integer

            oDataAdapter.Fill(oDataTable)


            For intLoop = 0 To oDataTable.Rows.Count - 1

                ' This page never sets dt_ExpScheduleDetails or da_ExpScheduleDetails, so both
                ' must already be in Session when this runs.
                drInsert = CType(Session("dt_ExpScheduleDetails"), DataTable).NewRow

                ' ItemArray copies every column value. Each copy then gets its own new FSCounter
                ' GUID, a fresh LastUpdated and the new schedule's FSExpID.
                drInsert.ItemArray = oDataTable.Rows(intLoop).ItemArray
                drInsert.Item("FSCounter") = System.Guid.NewGuid
                drInsert.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                drInsert.Item("FSExpID") = txtNewScheduleID.Text.Trim
                CType(Session("dt_ExpScheduleDetails"), DataTable).Rows.Add(drInsert)
            Next
            CType(Session("da_ExpScheduleDetails"), OleDbDataAdapter).Update(CType(Session("dt_ExpScheduleDetails"), DataTable))

        Catch ex As Exception
            Throw
        End Try

    End Sub

    '--------------------------------------------------------------------------------------------------------
    'Procedure   : ff_chechkDupeID
    'Description : check for duplication
    'Parameters  : ID
    '-------------------------------------------------------------------------------------------------------- 


    Private Function ff_chechkDupeID(ByVal id As String) As Boolean
        ' The count is requested as Double and stored in an Integer; any count above zero, such as
        ' 1, returns True and blocks the save.
        Dim count As Integer = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM FeeScheduleExp WHERE FSExpID='" & id.Replace("'", "''") & "';", Session("cnGlobal"), "Double")
        If count > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    '--------------------------------------------------------------------------------------------------------
    'Procedure   : lnk_Nsave_Click
    'Description : click on save btn
    'Parameters  : 
    '--------------------------------------------------------------------------------------------------------     

    Private Sub lnk_Nsave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnk_Nsave.Click

        ' All validation and saving happen in fp_saveNewScheduleID.
        fp_saveNewScheduleID()

    End Sub

End Class
