' Maintains expense fee schedules: a dropdown of schedule headers from FeeScheduleExp, with an
' editable description and status, and a grid of detail rows from FeeScheduleDetailExp that can be
' added, edited, reprioritised, filtered, sorted and deleted. fp_floodScheduleIdsDropDown and
' fp_floodGrid keep their DataTables and OleDbDataAdapters in Session. Save, update and delete
' change those cached tables, push them back through the adapters and then reload. Page_PreRender
' copies a set of Session keys into ViewState, and Page_Load copies them back when
' Session("SessionExpired") is "True". HideControls switches between the list view and the detail
' editor.
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext


''' <summary>
''' Code-behind for the expense fee schedule page. All working state lives in Session and ViewState
''' keys rather than fields, so each handler reads what earlier requests left there.
''' </summary>
Public Class ExpenseFeeSchedule
    Inherits BasePage

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' Runs in the Init phase, before Page_Load and before control events are raised.
    ''' </summary>
    Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Order matters here: the session and security checks end the response before any data is
    ''' loaded, and the first-load path must fill the schedule dropdown before the grid and header
    ''' fields, which read its selected value.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Check for Session Variable ID to determine whether session Expired
        gp_HandleSessionTimeout(viewstate)

        ' Session("ID") is compared with the live session ID. A mismatch writes the expiry message
        ' and ends the response, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Puts the user's decimal-place setting in a hidden field so client-side rate formatting
        ' can use it.
        txtDecPlaces.Value = Session("No_Decimals")

        gp_AddGlobalClientVar(Page())

        If Not (IsPostBack) Then

            ' Clearing DelFS allows fp_floodScheduleIdsDropDown to pop up the add-schedule window
            ' when no schedules exist; the delete handlers set it to "true" to suppress that
            ' popup.
            Session("DelFS") = ""

            fp_AssignCustomLabels()

            ' Must run before fp_SetAttributes, which adds the add-schedule href only when
            ' lnkNewScheduleID was enabled here.
            fp_CheckSecurity(Session("gs_UserID"))

            ' The assign permission is read back from ViewState("b_AllowAssign") below and again
            ' in Page_PreRender, which decides whether the assign link gets its popup script.
            fp_GetSecurityForAssignModule(52, "EFS", ViewState("b_AllowAssign"))
            If ViewState("b_AllowAssign") = True Then
                lnkAssign.Enabled = True
            Else
                lnkAssign.Enabled = False
            End If
            fp_floodScheduleIdsDropDown()

            fp_PopulateCmbClassification()
            ' Loads the detail rows for whatever schedule the dropdown selected after binding,
            ' which is its first item.
            fp_floodGrid()
            fp_floodOtherfields()
            fp_initProperties()
            fp_SetAttributes()
            ' Snapshots the loaded description, status and ID so later postbacks can tell whether
            ' the user edited them.
            Assignvals()
            fp_BuildAJAXDataTables()

            ' The page opens with a blank entry form ready for a new detail row, while
            ' HideControls shows the list view and hides the edit panel.
            fp_AddNewMode()

            HideControls("Hide Edit Panel")
            ' A non-empty FSExpID in the query string preselects that schedule and runs the same
            ' refresh as a user selection, passing Nothing for sender and arguments.
            If Request.QueryString("FSExpID") IsNot Nothing Then
                If Request.QueryString("FSExpID") <> "" Then
                    ddScheduleID.SelectedValue = Request.QueryString("FSExpID")
                    ddScheduleID_SelectedIndexChanged(Nothing, Nothing)
                End If
            End If
        Else
            ' On this path Session was lost, so permissions and data are rebuilt and the
            ' page-level keys saved into ViewState by Page_PreRender are copied back into Session.
            If Session("SessionExpired") = "True" Then

                fp_CheckSecurity(Session("gs_UserID"))

                fp_GetSecurityForAssignModule(52, "EFS", ViewState("b_AllowAssign"))

                fp_floodGrid()
                fp_floodScheduleIdsDropDown()
                fp_BuildAJAXDataTables()
                ' Each of these keys is written to ViewState in Page_PreRender. Without this copy,
                ' handlers later in the request would see empty Session values.
                Session("DelFS") = ViewState("DelFS")
                Session("str_status") = ViewState("str_status")
                Session("str_desc") = ViewState("str_desc")
                Session("EFS_OrgDesc") = ViewState("EFS_OrgDesc")
                Session("PrevSchedule") = ViewState("PrevSchedule")
                Session("EFS_OrgStatus") = ViewState("EFS_OrgStatus")
                Session("EFS_FSID") = ViewState("EFS_FSID")
                Session("EFS_NoRecords") = ViewState("EFS_NoRecords")
                Session("EFS_AlternateCheck") = ViewState("EFS_AlternateCheck")
                Session("NewEFSID") = ViewState("NewEFSID")
                Session("NewRecordAdded") = ViewState("NewRecordAdded")
                Session("SortField") = ViewState("SortField")
                Session("WhereClause") = ViewState("WhereClause")
                Session("FeeSch_EmployeeFilterList") = ViewState("FeeSch_EmployeeFilterList")
            End If

            ' hid_f is set to "1" by the client confirm raised in fp_delSchedule when the deleted
            ' schedule had linked files. The files are removed using the ID saved in
            ' ViewState("efsid"), and the rest of the load is skipped.
            If Request.Form("hid_f") <> Nothing Then
                If Request.Form("hid_f") = "1" Then
                    gp_DeleteAttachedFiles(ViewState("efsid"), "Expense Fee Schedule", FileAttachmentEntryType.ExpenseFeeSchedule)
                    Exit Sub
                End If
            End If

            ' Runs on every ordinary postback, so edits to the schedule description or status are
            ' saved before any control event handler runs.
            CheckNameStatusChange()
            ' NewEFSID is set outside this page when a new schedule has been added. The page then
            ' rebinds the dropdown, selects the new ID, reloads the grid and header fields, and
            ' clears the key so this runs once.
            If Session("NewEFSID") <> "" Then
                ' Re-enables controls that fp_NoRecordsFound disabled, but only when EFS_NoRecords
                ' is False and EFS_AlternateCheck is True.
                If (Session("EFS_NoRecords") = False) And (Session("EFS_AlternateCheck") = True) Then
                    fp_ReverseNoRecordsFound()
                End If
                fp_floodScheduleIdsDropDown()
                ddScheduleID.SelectedValue = Session("NewEFSID")
                fp_floodGrid()
                fp_floodOtherfields()
                Session("NewEFSID") = ""

                ' The grid's display style is "none" while the detail editor is open. If it is set
                ' and is not "block", the form returns to blank add-new mode.
                If grdExpenseFeeSchedule.Style("display") <> Nothing AndAlso grdExpenseFeeSchedule.Style("display") <> "block" Then
                    fp_AddNewMode()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Save and Update start disabled. fp_AddNewMode and fp_Selectchange turn on the one that fits
    ''' the current mode.
    ''' </summary>
    Private Sub fp_initProperties()
        lnkUpdate.Enabled = False
        lnkSave.Enabled = False

    End Sub
    ''' <summary>
    ''' Fills the Session permission flags that the rest of the page reads, then enables or disables
    ''' the action links. All flags default to True and are narrowed only when
    ''' Session("gb_SecurityOn") is True. The UID argument is not read; the settings are fetched
    ''' with Session("gs_UserID").
    ''' </summary>
    Private Sub fp_CheckSecurity(ByVal UID As String)


        ' Without main access to this module, the permission message is written and the response
        ' ends at once.
        If Session("MainSecurity_EFS") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        Dim permIndex As Short

        Try
            Dim intCounter As Short
            Dim securityString As String

            ' Eight permission slots, each defaulting to 1 (allowed), so a short or missing
            ' settings string grants the missing permissions.
            Dim permArray(7) As Byte

            Session("b_AllowRead") = True
            Session("b_AllowUpdate") = True
            Session("b_AllowDeleteEFS") = True
            Session("b_AllowDeleteEFS_Row") = True
            Session("b_AllowAddNew") = True
            Session("b_AllowPrint") = True
            Session("giEFS_SkipEmployeeControl") = True


            For intCounter = 0 To 7
                permArray(intCounter) = "1"
            Next

            ' The result is a "|"-separated list of single-digit flags, for example
            ' "1|0|1|1|1|1|0".
            securityString = gf_GetSecuritySettings(12, Session("gs_UserID"), Session("cnGlobal"), True, False)

            ' An empty field between pipes becomes "1". Replace is applied three times because a
            ' single pass skips overlapping matches: "|||" becomes "|1||" after the first pass and
            ' "|1|1|" after the second.
            securityString = securityString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' Steps over the separators, reading the characters at even positions. For "1|0|1" it
            ' reads positions 0, 2 and 4, giving slots 1, 0 and 1.
            For intCounter = 0 To Len(Trim(securityString)) - 1 Step 2
                ' Slot indexes past 7 raise an exception that is swallowed, and so is a character
                ' that cannot convert to Byte. In the second case the slot keeps the "1" assigned
                ' just before.
                Try
                    permArray(permIndex) = "1"
                Catch
                End Try
                Try
                    permArray(permIndex) = securityString.Substring(intCounter, 1)
                Catch
                End Try
                permIndex = permIndex + 1
            Next

            If Session("gb_SecurityOn") = True Then
                ' Slot order: 0 read, 1 update, 2 delete schedule, 3 add new, 4 delete detail row,
                ' 5 print, 6 employee control.
                If permArray(0) = 0 Then
                    Session("b_AllowRead") = False
                End If
                If permArray(1) = 0 Then
                    Session("b_AllowUpdate") = False
                End If
                If permArray(2) = 0 Then
                    Session("b_AllowDeleteEFS") = False
                End If
                If permArray(3) = 0 Then
                    Session("b_AllowAddNew") = False
                End If
                If permArray(4) = 0 Then
                    Session("b_AllowDeleteEFS_Row") = False
                End If
                If permArray(5) = 0 Then
                    Session("b_AllowPrint") = False
                End If
                ' For the BAS and LITE product flavors, employee control is always skipped.
                ' Otherwise slot 6 decides: 0 enforces it and any other value skips it.
                If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                    Session("giEFS_SkipEmployeeControl") = True
                Else
                    Session("giEFS_SkipEmployeeControl") = (permArray(6) <> 0)
                End If
            End If

            ' Response.End stops the request. The ThreadAbortException it raises is re-raised
            ' after the Catch, so the page does not render.
            If Session("b_AllowRead") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            If (Session("b_AllowAddNew") = True) Then
                lnkNewScheduleID.Enabled = True
            Else
                lnkNewScheduleID.Enabled = False
            End If

            If (Session("b_AllowUpdate") = True) Then
                lnkUpdate.Enabled = True
            Else
                lnkUpdate.Enabled = False
            End If
            If (Session("b_AllowDeleteEFS") = True) Then
                lnkdelsched.Enabled = True
            Else
                lnkdelsched.Enabled = False
            End If
            If (Session("b_AllowPrint") = True) Then
                lnkPrintEFS.Enabled = True
            Else
                lnkPrintEFS.Enabled = False
            End If


            If (Session("b_AllowDeleteEFS_Row") = True) Then
                lnkDelete.Enabled = True
            Else
                lnkDelete.Enabled = False
            End If

        Catch ex As Exception
            ' Any failure while reading settings leaves the page read-only for changes: update,
            ' delete and add are revoked, while read and print keep the value they already had.
            Session("b_AllowUpdate") = False
            Session("b_AllowDeleteEFS") = False
            Session("b_AllowDeleteEFS_Row") = False
            Session("b_AllowAddNew") = False
            lnkNewScheduleID.Enabled = False
            lnkUpdate.Enabled = False
            lnkdelsched.Enabled = False
            lnkDelete.Enabled = False
        End Try

    End Sub
    ''' <summary>
    ''' Wires client-side script to the server controls: rate formatting on focus and blur, mutual
    ''' clearing of ID text boxes and group dropdowns, autocomplete lookups, full-list popups and
    ''' the writable classification combo.
    ''' </summary>
    Private Sub fp_SetAttributes()
        txtcost.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' The cost field is formatted with the rate decimal-place setting; the markup field passes
        ' 2 and true.
        txtcost.Attributes.Add("onblur", "javascript:RatesEdited('txtcost','" & gs_DecimalPlacesForRates & "')")
        txtMarkup.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMarkup.Attributes.Add("onblur", "javascript:RatesEdited('txtMarkup',,2,true)")
        txtTax1.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtTax1.Attributes.Add("onblur", "javascript:RatesEdited('txtTax1')")
        txtTax2.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtTax2.Attributes.Add("onblur", "javascript:RatesEdited('txtTax2')")
        txtTax3.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtTax3.Attributes.Add("onblur", "javascript:RatesEdited('txtTax3')")

        If lnkNewScheduleID.Enabled Then
            lnkNewScheduleID.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../FeeSchedule/AddNewEFS.aspx','AddNew','status=0,top=300,left=250,toolbar=0,height=210,scrollbars=0,resizable=0, width=510');Nwnd.focus();")
        End If

        If Session("b_AllowDeleteEFS_Row") = True Then
            lnkDelete.Attributes.Add("onclick", "JavaScript:return confirm('Are you sure you want to delete the selected row?');")
        End If

        ' An employee ID and an employee group are alternatives: typing in one clears the other,
        ' and the same holds for expense ID and expense group.
        txtEmp.Attributes.Add("OnChange", "JavaScript:Clear('ddEGID')")
        ddEGID.Attributes.Add("OnChange", "JavaScript:Clear('txtEmp')")
        txtExp.Attributes.Add("OnChange", "JavaScript:Clear('ddXGID')")
        ddXGID.Attributes.Add("OnChange", "JavaScript:Clear('txtExp')")
        txtExp.Attributes.Add("Onfocus", "JavaScript:Change(this,'ddXGID')")
        txtEmp.Attributes.Add("Onfocus", "JavaScript:Change(this,'ddEGID')")
        txtEmp.Attributes.Add("onkeyup", "javascript:GetItemsFS(this,'Emp',event)")
        txtEmp.Attributes.Add("autocomplete", "off")

        txtEmp.Attributes.Add("onblur", "javascript:hideListboxFS('lstMatch','txtEmp')")
        txtExp.Attributes.Add("onkeyup", "javascript:GetItemsFS(this,'Exp',event)")
        txtExp.Attributes.Add("autocomplete", "off")
        txtExp.Attributes.Add("onblur", "javascript:hideListboxFS('lstMatch','txtExp')")
        imgListEmp.Attributes.Add("onclick", "javascript:GetFullList(SetList('txtEmp'),'divFullList','txtEmp');return false;")

        ' Passes the employee-control skip flag to the client so the full expense list can apply
        ' the same restriction as fp_BuildAJAXDataTables.
        ImgListExpense.Attributes.Add("onclick", "javascript:GetFullList(SetList('txtExp','" & Session("giEFS_SkipEmployeeControl") & "'),'divFullList','txtExp');return false;")

        lnklistEmployee.Attributes.Add("onclick", "javascript:GetFullList(SetList('txtEmployee'),'divFullList','txtEmployee');swapDivFullList('#lnklistEmployee');return false;")
        txtEmployee.Attributes.Add("onkeyup", "javascript:GetItemsFS(this,'Emp',event)")
        txtEmployee.Attributes.Add("autocomplete", "off")
        txtEmployee.Attributes.Add("onblur", "javascript:hideListboxFS('lstMatch','txtEmployee')")
        lnklistExpense.Attributes.Add("onclick", "javascript:GetFullList(SetList('txtFExpense','" & Session("giEFS_SkipEmployeeControl") & "'),'divFullList','txtFExpense');swapDivFullList('#lnklistExpense');return false;")
        txtFExpense.Attributes.Add("onkeyup", "javascript:GetItemsFS(this,'Exp',event)")
        txtFExpense.Attributes.Add("autocomplete", "off")
        txtFExpense.Attributes.Add("onblur", "javascript:hideListboxFS('lstMatch','txtFExpense')")

        ' The group list popups receive fixed query strings that select which list the shared
        ' full-list window shows.
        lnklistEmployeeGrpID.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=27&ReqObj=0&includeVendorGroup=true&flts=True','divFullList','txtEmpGrpID');swapDivFullList('#lnklistEmployeeGrpID');return false;")
        txtEmpGrpID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FeeSchEmployeeGrpTable',true)")
        txtEmpGrpID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpGrpID')")
        txtEmpGrpID.Attributes.Add("autocomplete", "off")
        lnklistFExpenseGrp.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=8&ReqObj=0&flts=True','divFullList','txtFExpenseGrp');swapDivFullList('#lnklistFExpenseGrp');return false;")
        txtFExpenseGrp.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FeeSchExpenseGrpTable',true)")
        txtFExpenseGrp.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtFExpenseGrp')")
        txtFExpenseGrp.Attributes.Add("autocomplete", "off")

        cmboClassification.Attributes.Add("onchange", "javascript:setWritableComboAttributes('cmboClassification','txtAddComboItem','lnkShowCombo');")
        lnkShowCombo.Attributes.Add("onclick", "javascript:BindToWritableCombo('cmboClassification','txtAddComboItem','lnkShowCombo');return false;")
        ' Restricts typed classification values to the characters AlphaNumericOnly accepts.
        txtAddComboItem.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

    End Sub
    ''' <summary>
    ''' Rebinds both group dropdowns from active groups only (IsInActive &lt;&gt; -1). Each gets a
    ''' blank first item, so "no group" reads as an empty SelectedValue, which ff_ReqFields relies
    ''' on.
    ''' </summary>
    Private Sub fp_floodEmpExpAndGroupsDropDowns()
        Try
            Dim dt As DataTable
            dt = Nothing

            dt = gf_GetDataTable(CType(Current.Session("cnGlobal"), OleDbConnection), "SELECT EGID FROM EmployeeGroup WHERE IsInActive <> -1;", 0, 1000, Current.Session("MaximumRecords"), True)
            ddEGID.DataSource = dt
            ddEGID.DataValueField = "EGID"
            ddEGID.DataBind()
            ddEGID.Items.Insert(0, "")
            dt = Nothing

            dt = gf_GetDataTable(CType(Current.Session("cnGlobal"), OleDbConnection), "SELECT XGID FROM ExpenseGroup WHERE IsInActive <> -1;", 0, 1000, Current.Session("MaximumRecords"), True)
            ddXGID.DataSource = dt
            ddXGID.DataValueField = "XGID"
            ddXGID.DataBind()
            ddXGID.Items.Insert(0, "")
            dt = Nothing
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try


    End Sub
    ''' <summary>
    ''' Loads the detail rows of the selected schedule, optionally narrowed by filterClause (SQL
    ''' criteria without a leading AND, as built by fpGetFilterCriteria). The order comes from the
    ''' user's saved GRIDSORTFIELD_EFS setting, which defaults to EmployeeID.
    ''' </summary>
    Private Sub fp_floodGrid(Optional ByVal filterClause As String = "")

        Try
            Dim orderByClause As String = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GRIDSORTFIELD_EFS", "EmployeeID", True, Session("gs_UserID").ToUpper)
            Dim dataTable As DataTable
            Dim objDataAdapter As OleDbDataAdapter
            Dim dataCommandBuilder As OleDbCommandBuilder
            Dim strSQL_FSDetails As String

            dataTable = New DataTable()

            ' Filters by SelectedValue, with single quotes doubled for the SQL literal.
            strSQL_FSDetails = "Select * from FeeScheduleDetailExp where FSEXPID='" & ddScheduleID.SelectedValue.Trim().Replace("'", "''") & "' "

            If filterClause <> "" Then
                strSQL_FSDetails += "AND " & filterClause & " "
            End If
            strSQL_FSDetails += orderByClause

            objDataAdapter = New OleDbDataAdapter(strSQL_FSDetails, CType(Session("cnGlobal"), OleDbConnection))
            ' The command builder attached to the adapter supplies the insert, update and delete
            ' commands that later adapter.Update calls use when save, update and delete change the
            ' cached table.
            dataCommandBuilder = New OleDbCommandBuilder(objDataAdapter)
            objDataAdapter.Fill(dataTable)

            ' The grid is bound only when Session("SessionExpired") is exactly "False". On the
            ' session-restore path the table is refreshed but not bound.
            If (Session("SessionExpired") = "False") Then
                grdExpenseFeeSchedule.DataSource = dataTable
                grdExpenseFeeSchedule.DataBind()
            End If

            ' Save, update, delete and row selection all use this cached table and adapter, so it
            ' must be refreshed after each change to the schedule's rows.
            Session("dt_ExpScheduleDetails") = dataTable
            Session("da_ExpScheduleDetails") = objDataAdapter
            ViewState("l_StrSort") = orderByClause
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub
    ''' <summary>
    ''' Loads every schedule header into the dropdown and caches the table and adapter for
    ''' fp_floodOtherfields, UpdateSFSTable and fp_delSchedule.
    ''' </summary>
    Private Sub fp_floodScheduleIdsDropDown()


        Try

            Dim objDataAdapter As OleDbDataAdapter
            Dim dataCommandBuilder As OleDbCommandBuilder
            Dim dataTable As DataTable
            dataTable = New DataTable()

            objDataAdapter = New OleDbDataAdapter("Select FSExpID,FSNAME,Status from FeeScheduleExp", CType(Session("cnGlobal"), OleDbConnection))

            objDataAdapter.Fill(dataTable)
            dataCommandBuilder = New OleDbCommandBuilder(objDataAdapter)

            ' With no schedules at all the page enters its no-records state. Unless a schedule was
            ' just deleted, users who may add are offered the add-schedule window at once. The
            ' empty table is not cached, and later steps are skipped.
            If dataTable.Rows.Count = 0 Then
                fp_NoRecordsFound()
                If Session("DelFS") <> "true" Then
                    If Session("b_AllowAddNew") = True Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Open Window", "<script language=Javascript>var Nwnd= window.open('../FeeSchedule/AddNewEFS.aspx','AddNew','status=0,top=300,left=250,toolbar=0,height=210,scrollbars=0,resizable=0, width=510');Nwnd.focus();</script>")
                    End If
                End If
                Exit Sub

            End If
            ' The dropdown is bound only when SessionExpired is exactly "False". No text field is
            ' set, so each item's text equals its FSExpID value.
            If (Session("SessionExpired") = "False") Then
                ddScheduleID.DataValueField = "FSExpID"
                ddScheduleID.DataSource = dataTable
                ddScheduleID.DataBind()
            End If

            Session("dt_ExpSchedule") = dataTable
            Session("da_ExpSchedule") = objDataAdapter

            ' After a schedule is added, the last item is selected, which assumes the new row
            ' comes last in the query order. The flag is cleared so this happens once.
            If Session("NewRecordAdded") = True Then
                ddScheduleID.SelectedIndex = ddScheduleID.Items.Count - 1
                Session("NewRecordAdded") = False
            End If

            fp_CheckifSFSAssigned()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub
    ''' <summary>
    ''' Copies the selected schedule's name and status from the cached header table into the edit
    ''' fields, and records them in Session for later comparison.
    ''' </summary>
    Private Sub fp_floodOtherfields()

        Dim foundrows() As DataRow

        Try
            If Not (Session("dt_ExpSchedule") Is Nothing) Then

                ' The match is made on the selected value with quotes doubled, because
                ' DataTable.Select uses quoted string literals too.
                foundrows = CType(Session("dt_ExpSchedule"), DataTable).Select("FSExpID='" & ddScheduleID.SelectedValue.Trim().Replace("'", "''") & "'")
                If foundrows.Length > 0 Then
                    If Not IsDBNull(foundrows(0).Item("FSNAME")) Then txtDescription.Text = foundrows(0).Item("FSNAME")
                    If Not IsDBNull(foundrows(0).Item("Status")) Then ddStatus.SelectedValue = foundrows(0).Item("Status")
                    Session("str_status") = foundrows(0).Item("Status")
                    Session("str_desc") = foundrows(0).Item("FSNAME")
                    ' PrevSchedule holds the selected ID with quotes already doubled, ready for
                    ' the Select filter in UpdateSFSTable.
                    Session("PrevSchedule") = ddScheduleID.SelectedItem.Text.Trim().Replace("'", "''")
                End If
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            If Not foundrows Is Nothing Then
                foundrows = Nothing
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Also called directly from Page_Load with Nothing arguments for a query-string preselection.
    ''' Assignvals must follow fp_floodOtherfields so the new schedule's values become the baseline
    ''' for change detection.
    ''' </summary>
    Private Sub ddScheduleID_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddScheduleID.SelectedIndexChanged

        Try

            fp_floodGrid()
            fp_floodOtherfields()
            fp_floodEmpExpAndGroupsDropDowns()
            Assignvals()
            fp_CheckifSFSAssigned()
            fp_clearControls()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub
    ''' <summary>
    ''' Loads the selected grid row into the detail editor. With no row selected it just clears the
    ''' editor. Any failure while reading the row, such as no match for the FSCounter, also clears
    ''' the editor.
    ''' </summary>
    Private Sub fp_Selectchange()
        Dim foundrows() As DataRow

        Try
            fp_floodEmpExpAndGroupsDropDowns()
            fp_showDropdowns(True)
            If grdExpenseFeeSchedule.SelectedIndex = -1 Then
                fp_clearControls()
                Exit Sub
            End If
            ' The row is found by FSCounter, a GUID shown in grid cell 12, so the lookup does not
            ' depend on the grid's current sort. The string index "12" is converted to the integer
            ' 12.
            foundrows = CType(Session("dt_ExpScheduleDetails"), DataTable).Select("FSCounter='" & grdExpenseFeeSchedule.SelectedItem.Cells("12").Text & "'")

            txtEmp.Text = foundrows(0).Item("EmployeeID") & ""
            If (foundrows(0).Item("EGID") & "") <> "" Then
                ' The group value is selected through gf_HandleMissingComboItem, because the
                ' dropdown lists only active groups and the stored group may not be among them.
                gf_HandleMissingComboItem(ddEGID, foundrows(0).Item("EGID"), False, True)
            End If
            txtExp.Text = foundrows(0).Item("ExpID") & ""
            If (foundrows(0).Item("XGID") & "") <> "" Then
                gf_HandleMissingComboItem(ddXGID, foundrows(0).Item("XGID"), False, True)
            End If

            txtTax1.Text = foundrows(0).Item("Tax1_Rate") & ""
            txtTax2.Text = foundrows(0).Item("Tax2_Rate") & ""
            txtTax3.Text = foundrows(0).Item("Tax3_Rate") & ""
            txtcost.Text = foundrows(0).Item("ExpCost") & ""
            txtMarkup.Text = foundrows(0).Item("FSExpMarkup") & ""

            ' Concatenating "" turns DBNull into an empty string before the test. A stored value
            ' of 0 leaves the box unchecked, and any other number, such as -1, checks it.
            If (foundrows(0).Item("Reimbursable") & "") = 0 Then
                chkReimb.Checked = False
            Else
                chkReimb.Checked = True
            End If

            If (foundrows(0).Item("Classification") & "") = "" Then
                cmboClassification.SelectedIndex = 0
                txtAddComboItem.Text = ""
            Else
                cmboClassification.SelectedValue = foundrows(0).Item("Classification")
                txtAddComboItem.Text = foundrows(0).Item("Classification") & ""
            End If

            If (foundrows(0).Item("PriorityNumber") & "") = "" Then
                ddPriorityNum.SelectedIndex = 0
            Else
                ddPriorityNum.SelectedValue = foundrows(0).Item("PriorityNumber")
            End If

            ' The priority dropdown is shown only when editing an existing row; fp_newRecord hides
            ' it.
            ddPriorityNum.Visible = True
            lblPriority.Visible = True

            If (Session("b_AllowUpdate") = True) Then
                lnkUpdate.Enabled = True
            End If
            lnkSave.Enabled = False

            If (Session("b_AllowDeleteEFS_Row") = True) Then
                lnkDelete.Enabled = True
            Else
                lnkDelete.Enabled = False
            End If


        Catch
            fp_clearControls()

        End Try
    End Sub
    Private Sub fp_showDropdowns(ByVal flag As Boolean)
        If flag Then
            txtEmp.Visible = flag
            ddEGID.Visible = flag
            txtExp.Visible = flag
            ddXGID.Visible = flag
        End If
    End Sub
    ''' <summary>
    ''' Applies decimal formatting to grid columns 5 and 9 before any data is bound.
    ''' </summary>
    Private Sub grdExpenseFeeSchedule_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdExpenseFeeSchedule.Init
        gf_ApplyDecimalFormatterToGridColumn(New Object() {grdExpenseFeeSchedule.Columns(5), grdExpenseFeeSchedule.Columns(9)}, New Object() {"Rate", "Amount"}, False)
    End Sub
    ''' <summary>
    ''' Records which row button was pressed. For select commands the grid then raises
    ''' SelectedIndexChanged, which reads ViewState("action") to choose between editing and
    ''' deleting.
    ''' </summary>
    Protected Sub grdExpenseFeeSchedule_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdExpenseFeeSchedule.ItemCommand
        'Get the command name and handle them accordingly

        Select Case e.CommandArgument.ToString()

            Case "SelectRow"
                ViewState("action") = "Select"


            Case "DeleteRow"
                ViewState("action") = "Delete"


            ' The footer's add link opens a blank editor with the list view hidden.
            Case "AddEFSDetailRow"

                fp_newRecord()
                HideControls("Hide Grid")


        End Select
    End Sub
    ''' <summary>
    ''' Sets up per-row delete buttons and the footer add link according to the Session permissions.
    ''' </summary>
    Protected Sub grdExpenseFeeSchedule_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdExpenseFeeSchedule.ItemDataBound

        If e.Item.ItemType = Web.UI.WebControls.ListItemType.Item Or e.Item.ItemType = Web.UI.WebControls.ListItemType.EditItem Or e.Item.ItemType = Web.UI.WebControls.ListItemType.AlternatingItem Then

            ' Cell 12 holds FSCounter, and an empty cell renders as "&nbsp;". Rows without one get
            ' no confirm prompt and a disabled delete button.
            If e.Item.Cells(12).Text.Replace("&nbsp;", "").Trim <> "" Then

                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the selected record?');")
            Else
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Enabled = False
            End If
            ' The permission check runs after the FSCounter check, so a row with a counter still
            ' loses its delete button when deleting detail rows is not allowed.
            If (Not Session("b_AllowDeleteEFS_Row")) Then
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).ToolTip = "Delete disabled due to security reason"
            End If
        End If

        If e.Item.ItemType = Web.UI.WebControls.ListItemType.Footer Then

            If Session("b_AllowAddNew") = True Then
                CType(e.Item.FindControl("lnkNew"), LinkButton).Enabled = True
            Else
                CType(e.Item.FindControl("lnkNew"), LinkButton).Enabled = False
                CType(e.Item.FindControl("lnkNew"), LinkButton).ToolTip = "Add is disabled due to security reason"
            End If

        End If

    End Sub
    ''' <summary>
    ''' A "Delete" action removes the row and clears the selection. Anything else opens the editor
    ''' with the row's values and a freshly loaded priority list.
    ''' </summary>
    Private Sub grdExpenseFeeSchedule_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdExpenseFeeSchedule.SelectedIndexChanged

        If ViewState("action") = "Delete" Then
            fp_DelRecord()
            grdExpenseFeeSchedule.SelectedIndex = -1
        Else
            fp_Selectchange()

            HideControls("Hide Grid")
            pnlSchedule.Style.Add("display", "block")
            Panel1.Style.Add("top", "140px")

            fp_PopulateCmboPriority()

        End If

    End Sub
    ''' <summary>
    ''' Same behaviour as the footer add command: a blank editor with the list view hidden.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        fp_newRecord()
        HideControls("Hide Grid")

    End Sub
    ''' <summary>
    ''' Prepares the editor for a new detail row. A detail row needs an existing schedule, so with
    ''' none the user is told to create one and the group dropdowns are hidden.
    ''' </summary>
    Private Sub fp_newRecord()
        fp_floodEmpExpAndGroupsDropDowns()

        fp_showDropdowns(True)
        ' Reads the cached header table, which is replaced only when fp_floodScheduleIdsDropDown
        ' finds at least one schedule.
        If (CType(Session("dt_ExpSchedule"), DataTable).Rows.Count > 0) Then
            fp_clearControls()
            lnkSave.Enabled = True
            lnkUpdate.Enabled = False

        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("EC_CustomLabel") & "','Please Create a New Schedule First.'); </script>")
            ddEGID.Visible = False
            ddXGID.Visible = False
        End If

        txtAddComboItem.Text = ""

        ddPriorityNum.Visible = False
        lblPriority.Visible = False
    End Sub
    ''' <summary>
    ''' Resets every entry field to blank. The group dropdowns get index -1, which with the inserted
    ''' blank item shows the empty entry.
    ''' </summary>
    Private Sub fp_clearControls()
        ddEGID.SelectedIndex = -1
        ddXGID.SelectedIndex = -1
        txtEmp.Text = ""
        txtExp.Text = ""
        txtcost.Text = ""
        txtMarkup.Text = ""
        txtTax1.Text = ""
        txtTax2.Text = ""
        txtTax3.Text = ""
        txtAddComboItem.Text = ""
        chkReimb.Checked = False

    End Sub
    ''' <summary>
    ''' Same behaviour as lnkSave_Click.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        fp_saveRecord()

    End Sub
    ''' <summary>
    ''' Inserts a new detail row into the cached table and writes it through the cached adapter.
    ''' When an expense ID is given, any blank cost, tax or reimbursable field takes that expense's
    ''' default from the Expense table. Otherwise blanks become 0. Exceptions are passed to
    ''' gp_ExceptionHandler and the row is not written.
    ''' </summary>
    Private Sub fp_saveRecord()

        Dim dtRow As DataRow
        Dim dtRowCopy As DataRow()
        Dim classCount As Integer
        Dim dtExpense As DataTable
        Try

            fp_showDropdowns(False)
            ' Validation fails when both the employee ID and the employee group are blank, or both
            ' the expense ID and the expense group are blank. The message names the employee side
            ' when that side is missing, and the expense side otherwise.
            If Not ff_ReqFields() Then
                If txtEmp.Text = "" And ddEGID.SelectedValue = "" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("EC_CustomLabel") & "','Please choose an " & Session("gs_Employee_CusLabels_0") & " or " & Session("gs_Employee_CusLabels_0") & " Group'); </script>")
                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("EC_CustomLabel") & "','Please choose an " & Session("EC_CustomLabel") & " or " & Session("EC_CustomLabel") & " Group'); </script>")
                End If
                fp_showDropdowns(True)
                Exit Sub
            End If

            dtRow = CType(Session("dt_ExpScheduleDetails"), DataTable).NewRow()
            ' Each detail row gets a new GUID as its FSCounter; grid selection and deletion look
            ' rows up by it.
            dtRow.Item("FSCounter") = System.Guid.NewGuid
            dtRow.Item("FSEXPID") = ddScheduleID.SelectedItem.Text.Trim()

            If txtExp.Text <> "" Then

                'Expense information is already existing
                dtExpense = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Expense", True)

                ' If no Expense row has this ID, the first dtRowCopy(0) below throws and the save
                ' goes to the exception handler with nothing written.
                dtRowCopy = dtExpense.Select("ExpID='" & txtExp.Text.Trim().Replace("'", "''") & "'")

                dtRow.Item("EmployeeID") = txtEmp.Text.Trim()
                dtRow.Item("ExpID") = txtExp.Text.Trim()
                dtRow.Item("EGID") = IIf(ddEGID.SelectedItem.Text.Trim() <> "", ddEGID.SelectedItem.Text.Trim(), DBNull.Value)
                dtRow.Item("XGID") = IIf(ddXGID.SelectedItem.Text.Trim() <> "", ddXGID.SelectedItem.Text.Trim(), DBNull.Value)
                If txtcost.Text.Trim() <> "" Then
                    dtRow.Item("ExpCost") = gf_ConvertUSNumToGlobalDecimal(txtcost.Text.Trim())
                Else
                    dtRow.Item("ExpCost") = dtRowCopy(0).Item("ExpCost")
                End If
                ' Markup has three cases: text → converted value; an empty box → NULL; whitespace
                ' only (empty once trimmed but not "") → the expense's ExpMarkup.
                If txtMarkup.Text.Trim() <> "" Then
                    dtRow.Item("FSExpMarkup") = gf_ConvertUSNumToGlobalDecimal(txtMarkup.Text.Trim())
                ElseIf txtMarkup.Text = "" Then
                    dtRow.Item("FSExpMarkup") = DBNull.Value
                Else
                    dtRow.Item("FSExpMarkup") = dtRowCopy(0).Item("ExpMarkup")
                End If

                If txtTax1.Text.Trim() <> "" Then
                    dtRow.Item("Tax1_Rate") = gf_ConvertUSNumToGlobalDecimal(txtTax1.Text.Trim())
                Else
                    dtRow.Item("Tax1_Rate") = dtRowCopy(0).Item("Tax1_Rate")
                End If

                If txtTax2.Text.Trim() <> "" Then
                    dtRow.Item("Tax2_Rate") = gf_ConvertUSNumToGlobalDecimal(txtTax2.Text.Trim())
                Else
                    dtRow.Item("Tax2_Rate") = dtRowCopy(0).Item("Tax2_Rate")
                End If

                If txtTax3.Text.Trim() <> "" Then
                    dtRow.Item("Tax3_Rate") = gf_ConvertUSNumToGlobalDecimal(txtTax3.Text.Trim())
                Else
                    dtRow.Item("Tax3_Rate") = dtRowCopy(0).Item("Tax3_Rate")
                End If

                ' When unchecked, the flag comes from the expense record rather than 0, so an
                ' unchecked box keeps the expense's default.
                If chkReimb.Checked = True Then
                    dtRow.Item("Reimbursable") = -1
                Else
                    dtRow.Item("Reimbursable") = dtRowCopy(0).Item("Reimbursable")
                End If

                ' The expense defaults are written back into the empty text boxes because
                ' ff_calculateAmount reads the boxes, not the row. For example, cost 50 typed with
                ' all taxes blank and an expense Tax1_Rate of 10 gives an Amount of 55. Markup is
                ' not filled in, so only typed markup affects the amount.
                If txtTax1.Text.Trim() = "" AndAlso dtRowCopy(0).Item("Tax1_Rate") IsNot DBNull.Value Then
                    txtTax1.Text = CStr(dtRowCopy(0).Item("Tax1_Rate"))
                End If
                If txtTax2.Text.Trim() = "" AndAlso dtRowCopy(0).Item("Tax2_Rate") IsNot DBNull.Value Then
                    txtTax2.Text = CStr(dtRowCopy(0).Item("Tax2_Rate"))
                End If
                If txtTax3.Text.Trim() = "" AndAlso dtRowCopy(0).Item("Tax3_Rate") IsNot DBNull.Value Then
                    txtTax3.Text = CStr(dtRowCopy(0).Item("Tax3_Rate"))
                End If
                If txtcost.Text.Trim() = "" AndAlso dtRowCopy(0).Item("ExpCost") IsNot DBNull.Value Then
                    txtcost.Text = CStr(dtRowCopy(0).Item("ExpCost"))
                End If
                dtRow.Item("Amount") = gf_ConvertUSNumToGlobalDecimal(CStr(ff_calculateAmount()))
            Else
                'New Expense to be added
                fp_initializeValues()
                dtRow.Item("EmployeeID") = IIf(txtEmp.Text.Trim() <> "", txtEmp.Text.Trim(), DBNull.Value)
                dtRow.Item("ExpID") = IIf(txtExp.Text.Trim() <> "", txtExp.Text.Trim(), DBNull.Value)
                dtRow.Item("EGID") = ddEGID.SelectedItem.Text.Trim()
                dtRow.Item("XGID") = ddXGID.SelectedItem.Text.Trim()
                dtRow.Item("ExpCost") = gf_ConvertUSNumToGlobalDecimal(txtcost.Text.Trim())
                If txtMarkup.Text.Trim() = "" Then
                    dtRow.Item("FSExpMarkup") = DBNull.Value
                Else
                    dtRow.Item("FSExpMarkup") = gf_ConvertUSNumToGlobalDecimal(txtMarkup.Text.Trim())
                End If
                dtRow.Item("Tax1_Rate") = gf_ConvertUSNumToGlobalDecimal(txtTax1.Text.Trim())
                dtRow.Item("Tax2_Rate") = gf_ConvertUSNumToGlobalDecimal(txtTax2.Text.Trim())
                dtRow.Item("Tax3_Rate") = gf_ConvertUSNumToGlobalDecimal(txtTax3.Text.Trim())
                If chkReimb.Checked = True Then
                    dtRow.Item("Reimbursable") = -1
                Else
                    dtRow.Item("Reimbursable") = 0
                End If
                dtRow.Item("Amount") = gf_ConvertUSNumToGlobalDecimal(CStr(ff_calculateAmount()))
            End If

            ' "Add New ..." is the last combo item added by fp_PopulateCmbClassification. If it is
            ' still in the box, no real classification was typed, and NULL is stored.
            If txtAddComboItem.Text.Trim = "" Then
                dtRow.Item("Classification") = DBNull.Value
            Else
                dtRow.Item("Classification") = IIf(txtAddComboItem.Text.Trim <> "Add New ...", txtAddComboItem.Text.Trim, DBNull.Value)
            End If

            ' The new row goes after the schedule's highest priority. A failed lookup returns -1
            ' and leaves PriorityNumber unset.
            classCount = ff_AssignPriority()
            If classCount <> -1 Then dtRow.Item("PriorityNumber") = classCount

            dtRow.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())

            ' The row must be added to the cached table before Update, which then sends it as an
            ' insert. fp_floodGrid then reloads the table and adapter from the database.
            CType(Session("dt_ExpScheduleDetails"), DataTable).Rows.Add(dtRow)
            CType(Session("da_ExpScheduleDetails"), OleDbDataAdapter).Update(CType(Session("dt_ExpScheduleDetails"), DataTable))

            fp_floodGrid()

            lnkSave.Enabled = False

            If Session("b_AllowUpdate") = True Then
                lnkUpdate.Enabled = False
            End If

            WriteToEventLogFile(Session("gs_UserID").ToString(), "Expense Fee Schedule", "New", ddScheduleID.SelectedItem.Text.Trim())
            fp_PopulateCmbClassification()
            fp_PopulateCmboPriority()

            fp_AddNewMode()

            Alert.Show("Data saved successfully", "SaveEFS", True, "TOP", Page.Title)

        Catch e1 As Exception
            gp_ExceptionHandler(e1, False, "")
        End Try


    End Sub
    ''' <summary>
    ''' Returns the next free priority for the selected schedule: the current maximum plus one, 1
    ''' when the maximum comes back as an empty string, and -1 on any error. For example, priorities
    ''' 1, 2 and 5 give 6.
    ''' </summary>
    Private Function ff_AssignPriority() As Integer
        Try
            Dim classPriorityCounter As String
            classPriorityCounter = gf_ExecuteQueryScalar("SELECT MAX(prioritynumber) FROM FeeScheduledetailExp WHERE FSExpID='" + ddScheduleID.SelectedValue.Replace("'", "''") + "'", Session("CnGlobal"))
            If classPriorityCounter = "" Then
                Return 1
            Else
                Return CInt(classPriorityCounter) + 1
            End If

        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Computes Amount from the text boxes: the three tax percentages are each applied to cost and
    ''' added, then markup is applied to that taxed total. For example, cost 100 with taxes 5, 2 and
    ''' 0 gives 107, and markup 10 adds 10.7 for 117.7. Empty cost or tax boxes must already hold
    ''' "0", which is done by fp_initializeValues or the expense defaults.
    ''' </summary>
    Private Function ff_calculateAmount() As Decimal
        Dim tax1 As Decimal = CDec(gf_ConvertUSNumToGlobalDecimal(txtTax1.Text.Trim()))
        Dim tax2 As Decimal = CDec(gf_ConvertUSNumToGlobalDecimal(txtTax2.Text.Trim()))
        Dim tax3 As Decimal = CDec(gf_ConvertUSNumToGlobalDecimal(txtTax3.Text.Trim()))
        Dim cost As Decimal = CDec(gf_ConvertUSNumToGlobalDecimal(txtcost.Text.Trim()))
        Dim amount As Decimal
        Dim markup As Decimal
        amount = (((tax1 / 100) * cost) + ((tax2 / 100) * cost) + ((tax3 / 100) * cost)) + cost
        ' Markup is skipped only when the box is exactly "". The callers store a NULL markup for
        ' an empty box.
        If txtMarkup.Text <> "" Then
            markup = CDec(gf_ConvertUSNumToGlobalDecimal(txtMarkup.Text.Trim()))
            amount += ((markup / 100) * amount)
        End If
        Return amount

    End Function
    ''' <summary>
    ''' Fills blank tax and cost boxes with "0" so the decimal conversions and ff_calculateAmount do
    ''' not receive empty strings.
    ''' </summary>
    Private Sub fp_initializeValues()
        If txtTax1.Text.Trim() = "" Then txtTax1.Text = "0"
        If txtTax2.Text.Trim() = "" Then txtTax2.Text = "0"
        If txtTax3.Text.Trim() = "" Then txtTax3.Text = "0"
        If txtcost.Text.Trim() = "" Then txtcost.Text = "0"
    End Sub
    ''' <summary>
    ''' A detail row needs an employee or employee group, and also an expense or expense group. For
    ''' example, employee "E1" with expense group "XG" passes, while employee "E1" with no expense
    ''' and no expense group fails.
    ''' </summary>
    Private Function ff_ReqFields() As Boolean

        If (txtEmp.Text = "" And ddEGID.SelectedValue = "") Or (txtExp.Text = "" And ddXGID.SelectedValue = "") Then
            Return False
        End If

        Return True

    End Function
    ''' <summary>
    ''' After updating, the form returns to blank add-new mode with no grid selection.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        fp_updateRecord()
        fp_showDropdowns(False)
        fp_AddNewMode()
        grdExpenseFeeSchedule.SelectedIndex = -1
    End Sub
    ''' <summary>
    ''' Writes the editor's values into the selected detail row, then applies a priority change if
    ''' one was picked. Blank tax and cost boxes keep the stored values, but the Amount is computed
    ''' with them as 0. A blank markup clears the stored markup.
    ''' </summary>
    Private Sub fp_updateRecord()


        Dim foundrows() As DataRow
        Dim strOrigOrdinal As String
        Dim reqOrdinal As Integer
        Dim strUpdatedOrdinal As String

        Try

            If Not ff_ReqFields() Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("EC_CustomLabel") & "','Some or all required fields are missing'); </script>")
                Exit Sub
            End If

            ' The row is found by the FSCounter in grid cell 12. A missing selection or match
            ' raises an exception and goes to the handler.
            foundrows = CType(Session("dt_ExpScheduleDetails"), DataTable).Select("FSCounter='" & grdExpenseFeeSchedule.SelectedItem.Cells(12).Text.Trim() & "'")
            foundrows(0).BeginEdit()

            foundrows(0).Item("EmployeeID") = txtEmp.Text.Trim()
            foundrows(0).Item("ExpID") = txtExp.Text.Trim()
            foundrows(0).Item("EGID") = IIf(ddEGID.SelectedItem.Text.Trim() <> "", ddEGID.SelectedItem.Text.Trim(), DBNull.Value)
            foundrows(0).Item("XGID") = IIf(ddXGID.SelectedItem.Text.Trim() <> "", ddXGID.SelectedItem.Text.Trim(), DBNull.Value)

            If txtTax1.Text.Trim() <> "" Then foundrows(0).Item("Tax1_Rate") = gf_ConvertUSNumToGlobalDecimal(txtTax1.Text.Trim())
            If txtTax2.Text.Trim() <> "" Then foundrows(0).Item("Tax2_Rate") = gf_ConvertUSNumToGlobalDecimal(txtTax2.Text.Trim())
            If txtTax3.Text.Trim() <> "" Then foundrows(0).Item("Tax3_Rate") = gf_ConvertUSNumToGlobalDecimal(txtTax3.Text.Trim())

            If txtcost.Text.Trim() <> "" Then foundrows(0).Item("ExpCost") = gf_ConvertUSNumToGlobalDecimal(txtcost.Text.Trim())
            If txtMarkup.Text.Trim() <> "" Then
                foundrows(0).Item("FSExpMarkup") = gf_ConvertUSNumToGlobalDecimal(txtMarkup.Text.Trim())
            Else
                foundrows(0).Item("FSExpMarkup") = DBNull.Value
            End If

            fp_initializeValues()
            foundrows(0).Item("Amount") = gf_ConvertUSNumToGlobalDecimal(CStr(ff_calculateAmount()))

            ' Unlike a new row, an unchecked box here always stores 0.
            If chkReimb.Checked = True Then
                foundrows(0).Item("Reimbursable") = -1
            Else
                foundrows(0).Item("Reimbursable") = 0
            End If

            If txtAddComboItem.Text.Trim = "" Then
                foundrows(0).Item("Classification") = DBNull.Value
            Else
                foundrows(0).Item("Classification") = IIf(txtAddComboItem.Text.Trim <> "Add New ...", txtAddComboItem.Text.Trim, DBNull.Value)
            End If

            foundrows(0).Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())

            foundrows(0).EndEdit()
            ' Update must run before the priority step, because ff_UpdatePriorityNumber reloads
            ' the rows from the database with a separate adapter.
            CType(Session("da_ExpScheduleDetails"), OleDbDataAdapter).Update(CType(Session("dt_ExpScheduleDetails"), DataTable))

            strOrigOrdinal = ""
            strUpdatedOrdinal = ""

            reqOrdinal = GetDataGridBoundColumnIndexByName(grdExpenseFeeSchedule, "PriorityNumber")

            strOrigOrdinal = grdExpenseFeeSchedule.SelectedItem.Cells(reqOrdinal).Text.Trim()

            ' The grid cell still shows the priority from before the edit. If it differs from the
            ' dropdown choice, the schedule's rows are renumbered. On success the saved sort
            ' becomes "PriorityNumber Asc", so the fp_floodGrid below shows the new order.
            If strOrigOrdinal <> ddPriorityNum.SelectedValue Then
                If ff_UpdatePriorityNumber() Then
                    strUpdatedOrdinal = "PriorityNumber Asc"
                    gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GRIDSORTFIELD_EFS", strUpdatedOrdinal, True, Session("gs_UserID").ToUpper)
                End If
            End If

            WriteToEventLogFile(Session("gs_UserID").ToString(), "Expense Fee Schedule", "Modify", ddScheduleID.SelectedItem.Text.Trim())
            fp_floodGrid()

            fp_PopulateCmbClassification()
            Alert.Show("Data updated successfully", "UpdateEFS", True, "TOP", Page.Title)
        Catch e1 As Exception
            gp_ExceptionHandler(e1, False, "")
        End Try


    End Sub
    ''' <summary>
    ''' Moves the selected row to the priority chosen in ddPriorityNum and shifts the rows in
    ''' between by one. It needs the grid to show every cached row, sorted strictly ascending by
    ''' priority, so that the grid's SelectedIndex is also the row's position in the
    ''' priority-ordered table loaded here. Returns True only after the renumbered table is written;
    ''' any exception returns False.
    ''' </summary>
    Private Function ff_UpdatePriorityNumber() As Boolean
        Dim objDataAdapter As OleDbDataAdapter = Nothing
        Dim dataTable As New DataTable()
        Dim objDataCommandBuilder As OleDbCommandBuilder = Nothing
        Dim origPriorityNumber As String
        Dim reqOrdinal As Integer
        Dim intSelectedPriorityNumber As String

        ' More cached rows than grid rows means the grid is showing only part of the data, so grid
        ' positions would not match table positions.
        If CType(Session("dt_ExpScheduleDetails"), DataTable).Rows.Count > grdExpenseFeeSchedule.Items.Count Then
            Return False
        End If

        'to disable updating of priority number, if atleast a row is in add mode

        If Not (ff_IsGridSortedByPriorityAsc()) Then

            Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("EC_CustomLabel") & "','To change the Priority Number ,please sort the grid in Ascending Priority No.'); </script>")

            ' Leaves without setting a result, so the function returns False.
            Exit Function

        End If

        Try
            objDataAdapter = New OleDbDataAdapter("SELECT FSCounter,PriorityNumber FROM FeeScheduleDetailExp WHERE FSExpID='" + ddScheduleID.SelectedValue.Replace("'", "''") + "' ORDER BY PriorityNumber ASC", CType(Current.Session("cnGlobal"), OleDbConnection))
            objDataAdapter.Fill(dataTable)
            objDataCommandBuilder = New OleDbCommandBuilder(objDataAdapter)

            intSelectedPriorityNumber = CStr(grdExpenseFeeSchedule.SelectedIndex)
            If intSelectedPriorityNumber = -1 Then
                Exit Function
            End If

            reqOrdinal = GetDataGridBoundColumnIndexByName(grdExpenseFeeSchedule, "PriorityNumber")
            origPriorityNumber = grdExpenseFeeSchedule.SelectedItem.Cells(reqOrdinal).Text.Trim()

            If (origPriorityNumber = "&nbsp;") OrElse origPriorityNumber = "" Then

                Return False
            Else

                Dim temp, temp2 As String
                Dim idx As Integer

                ' Moving down, for example priorities 1,2,3,4 with row 0 moved to 3 (dropdown
                ' index 2): row 0 becomes 3, and the loop gives row 1 the value 1 and row 2 the
                ' value 2, leaving 3,1,2,4. The loop end uses the dropdown's SelectedIndex as a
                ' row position.
                If CInt(origPriorityNumber) < CInt(ddPriorityNum.SelectedValue) Then
                    '   new value is Greater, so need to decrement index numbers

                    temp = origPriorityNumber

                    dataTable.Rows(CInt(intSelectedPriorityNumber)).Item(1) = ddPriorityNum.SelectedValue

                    For idx = CInt(intSelectedPriorityNumber) To ddPriorityNum.SelectedIndex - 1
                        temp2 = dataTable.Rows(idx + 1).Item(1)
                        dataTable.Rows(idx + 1).Item(1) = temp
                        temp = temp2
                    Next
                Else
                    ' Moving up, for example priorities 1,2,3,4 with row 3 moved to 2 (dropdown
                    ' index 1): row 3 becomes 2, and the loop walks back giving row 2 the value 4
                    ' and row 1 the value 3, leaving 1,3,4,2.
                    temp = origPriorityNumber

                    dataTable.Rows(CInt(intSelectedPriorityNumber)).Item(1) = ddPriorityNum.SelectedValue

                    For idx = intSelectedPriorityNumber - 1 To ddPriorityNum.SelectedIndex Step -1
                        temp2 = dataTable.Rows(idx).Item(1)
                        dataTable.Rows(idx).Item(1) = temp
                        temp = temp2
                    Next

                End If
            End If
            objDataAdapter.Update(dataTable)
            Return True
        Catch e1 As Exception
            Return False
        Finally
            objDataAdapter = Nothing
            dataTable = Nothing
            objDataCommandBuilder = Nothing
        End Try
    End Function
    ''' <summary>
    ''' True only when every grid row has a priority and each is greater than the one before. For
    ''' example, 1,2,4 passes, while 1,2,2 or an empty cell fails.
    ''' </summary>
    Private Function ff_IsGridSortedByPriorityAsc() As Boolean

        Dim idx, reqOrdinal As Integer
        Dim cellValue As String
        Dim nextExpected As Integer = -1
        cellValue = ""

        reqOrdinal = GetDataGridBoundColumnIndexByName(grdExpenseFeeSchedule, "PriorityNumber")

        For idx = 0 To grdExpenseFeeSchedule.Items.Count - 1
            cellValue = grdExpenseFeeSchedule.Items(idx).Cells(reqOrdinal).Text
            If cellValue <> "" AndAlso CInt(cellValue) > nextExpected Then
                nextExpected = CInt(cellValue)
            Else
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' After deleting, the form returns to blank add-new mode with no grid selection.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        fp_DelRecord()
        fp_AddNewMode()
        grdExpenseFeeSchedule.SelectedIndex = -1

    End Sub
    ''' <summary>
    ''' Deletes the selected detail row, then renumbers the schedule's remaining priorities to 1..n
    ''' in their current order. For example, deleting priority 2 from 1,2,3,4 leaves 1,3,4, which
    ''' becomes 1,2,3. The grid is then reloaded and the editor cleared.
    ''' </summary>
    Private Sub fp_DelRecord()
        Dim objDataCommandorig As New DataTable()
        Dim objDataAdapter As OleDbDataAdapter = Nothing
        Dim objDataCommandBuilder As OleDbCommandBuilder = Nothing
        Dim selectedIndex As Integer = -1
        Dim idx As Integer

        Try
            selectedIndex = grdExpenseFeeSchedule.SelectedIndex
            ' Finds the selected row in the cached detail table by the FSCounter in grid column
            ' 12, so the grid's current sort order does not matter.
            CType(Session("dt_ExpScheduleDetails"), DataTable).Select("FSCounter='" & grdExpenseFeeSchedule.SelectedItem.Cells(12).Text.Trim().Replace("'", "''") & "'")(0).Delete()
            CType(Session("da_ExpScheduleDetails"), OleDbDataAdapter).Update(CType(Session("dt_ExpScheduleDetails"), DataTable))

            Try
                ' The rows are reloaded from the database after the delete, so the renumbering
                ' sees only the remaining rows.
                objDataAdapter = New OleDbDataAdapter("SELECT FSCounter,PriorityNumber FROM FeeScheduleDetailExp WHERE FSExpID='" + ddScheduleID.SelectedValue.Replace("'", "''") + "' ORDER BY PriorityNumber ASC", CType(Session("cnGlobal"), OleDbConnection))
                objDataAdapter.Fill(objDataCommandorig)
                objDataCommandBuilder = New OleDbCommandBuilder(objDataAdapter)
                With objDataCommandorig
                    For idx = 1 To .Rows.Count

                        ' Each changed row is written as soon as it is renumbered. Failures in
                        ' this inner block are reported, and the deletion itself still stands.
                        If idx <> .Rows(idx - 1).Item("PriorityNumber") Then
                            .Rows(idx - 1).Item("PriorityNumber") = idx
                            objDataAdapter.Update(objDataCommandorig)
                        End If
                    Next
                End With
            Catch e1 As Exception
                gp_ExceptionHandler(e1, False, "")
            Finally
                objDataCommandBuilder.Dispose()
                objDataCommandBuilder = Nothing
                objDataCommandorig.Dispose()
                objDataCommandorig = Nothing
                objDataAdapter.Dispose()
                objDataAdapter = Nothing
            End Try
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Expense Fee Schedule", "Delete", ddScheduleID.SelectedItem.Text.Trim())
            fp_floodGrid()
            ' With no selection, fp_Selectchange rebinds the group dropdowns and clears the
            ' editor.
            grdExpenseFeeSchedule.SelectedIndex = -1
            fp_Selectchange()

        Catch e1 As Exception
            gp_ExceptionHandler(e1, False, "")
        End Try

    End Sub
    ''' <summary>
    ''' When the grid is hidden, the detail editor is open, so closing returns to the list view.
    ''' Otherwise the whole form is closed.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        If (grdExpenseFeeSchedule.Style("display")).ToLower() = "none" Then
            HideControls("Hide Edit Panel")
            lnkUpdate.Enabled = False
        Else
            fp_closeform()
        End If

    End Sub
    ''' <summary>
    ''' Returns True when a schedule with this FSExpID already exists.
    ''' </summary>
    Private Function ff_chechkDupeID(ByVal id As String) As Boolean
        Dim count As Integer

        count = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM FeeScheduleExp WHERE FSExpID='" & id.Replace("'", "''") & "';", Session("cnGlobal"), "Double")

        If count > 0 Then

            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Replaces the default "Employee" and "Expense" wording in grid headers and labels with the
    ''' company's custom labels when they differ.
    ''' </summary>
    Private Sub fp_AssignCustomLabels()
        'Assign Employee Custom Label
        If Session("gs_Employee_CusLabels_0") <> "Employee" Then
            grdExpenseFeeSchedule.Columns(1).HeaderText = Session("gs_Employee_CusLabels_0")
            Label10.Text = Session("gs_Employee_CusLabels_0") & ":"
            Label11.Text = Label11.Text.Replace("Employee", Session("gs_Employee_CusLabels_0"))
        End If

        'Assign Expense Custom Label
        If Session("EC_CustomLabel") <> "Expense" Then
            grdExpenseFeeSchedule.Columns(3).HeaderText = Session("EC_CustomLabel")
            Label12.Text = Session("EC_CustomLabel") & ":"
            Label13.Text = Label13.Text.Replace("Expense", Session("EC_CustomLabel"))
        End If
    End Sub

    Private Sub img_NCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        fp_cancelNew()
    End Sub
    ''' <summary>
    ''' Shows the list controls again; fp_ShowPanel enables each permission-guarded link only when
    ''' the user holds that permission.
    ''' </summary>
    Private Sub fp_cancelNew()

        fp_ShowPanel(False, True)
    End Sub

    ''' <summary>
    ''' Same steps as lnkdelsched_Click: DelFS set to "true" keeps fp_floodScheduleIdsDropDown from
    ''' popping up the add window if this was the last schedule.
    ''' </summary>
    Private Sub cmdDelScheduleID_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Session("DelFS") = "true"
        fp_delSchedule()
        fp_AddNewMode()
        HideControls("Hide Edit Panel")
    End Sub
    ''' <summary>
    ''' Deletes the selected schedule header and then clears Project references to it. If files are
    ''' linked, a confirm is raised whose answer comes back in hid_f and is handled by Page_Load on
    ''' the next postback.
    ''' </summary>
    Private Sub fp_delSchedule()
        Dim FileCount As Integer

        Try

            ' The ID is saved in ViewState because the dropdown is rebound below, and the
            ' file-link deletion on the confirm's postback needs the deleted ID.
            ViewState("efsid") = ddScheduleID.Text.Trim()

            ' The row is deleted by dropdown position, which matches the cached table's row
            ' position because the dropdown was bound from that table.
            CType(Session("dt_ExpSchedule"), DataTable).Rows(ddScheduleID.SelectedIndex).Delete()
            CType(Session("da_ExpSchedule"), OleDbDataAdapter).Update(CType(Session("dt_ExpSchedule"), DataTable))

            gp_ChangeIDHistoryAddRecord(1, "FeeScheduleExp", ddScheduleID.Text.Trim(), ddScheduleID.Text.Trim(), Session("gs_UserID").ToString())
            fp_floodScheduleIdsDropDown()
            ' After rebinding, the last remaining schedule is selected, and its rows and fields
            ' are loaded.
            ddScheduleID.SelectedIndex = ddScheduleID.Items.Count - 1
            fp_floodGrid()
            fp_floodOtherfields()
            fp_CheckifSFSAssigned()

            'Update Project Table if this SfS is assigned
            Dim strSql As String = String.Empty
            ' Projects that used the deleted schedule are given an empty FSExpID.
            strSql = "UPDATE Project "
            strSql += "SET FSExpID = '' "
            strSql += "WHERE FSExpID = '" + CStr(ViewState("efsid")).Replace("'", "''") + "';"
            gf_ExecuteQuery(CType(Current.Session("cnGlobal"), OleDbConnection), strSql)

            ' Type code 12 is the same one lnkAttachFiles_Click passes to the file attach window.
            gf_GetLinkFilesCount(12, ViewState("efsid"), FileCount)
            If FileCount > 0 Then
                BQJavaScriptGlobalLib.Confirm("There are one or more files linked.\nThe links to the file(s) will be removed. ", "hid_f")
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub
    ''' <summary>
    ''' Drops the current edit and resets the form to blank add-new mode with no selection.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Try
            fp_cancelOperation()
            fp_floodEmpExpAndGroupsDropDowns()

            fp_showDropdowns(False)
            fp_AddNewMode()
            grdExpenseFeeSchedule.SelectedIndex = -1

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub
    Private Sub fp_cancelOperation()
        lnkSave.Enabled = False
        lnkUpdate.Enabled = False
    End Sub
    ''' <summary>
    ''' MyVal1 is not read. MyVal2 sets the visibility and enabled state of the list controls. Links
    ''' guarded by a permission change only when the user holds it.
    ''' </summary>
    Private Sub fp_ShowPanel(ByVal MyVal1 As Boolean, ByVal MyVal2 As Boolean)


        grdExpenseFeeSchedule.Visible = MyVal2
        lnkHelp.Enabled = MyVal2
        lnkClose.Enabled = MyVal2
        txtDescription.Enabled = MyVal2
        ddScheduleID.Enabled = MyVal2
        ddStatus.Enabled = MyVal2
        lblstatus.Enabled = MyVal2
        lblDesc.Enabled = MyVal2
        lblShID.Enabled = MyVal2
        lnkCancel.Enabled = MyVal2

        If Session("b_AllowPrint") = True Then
            lnkPrintEFS.Enabled = MyVal2
        End If

        If Session("b_AllowAddNew") = True Then
        End If

        If Session("b_AllowDeleteEFS") = True Then
            lnkdelsched.Enabled = MyVal2
        End If


        If Session("b_AllowDeleteEFS_Row") = True Then
            lnkDelete.Enabled = MyVal2
        End If


        If Session("b_AllowUpdate") = True Then
            lnkUpdate.Enabled = MyVal2
        End If
    End Sub
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click

        If (grdExpenseFeeSchedule.Style("display")).ToLower() = "none" Then
            HideControls("Hide Edit Panel")
            lnkUpdate.Enabled = False
        Else
            fp_closeform()
        End If

    End Sub
    ''' <summary>
    ''' Clears this page's cached tables, adapters, permission flags and state keys from Session,
    ''' then asks the client to navigate away. On Error Resume Next lets every later step run even
    ''' if one fails.
    ''' </summary>
    Private Sub fp_closeform()
        On Error Resume Next
        MaintainScrollPositionOnPostBack = False

        Session("WhereClause") = Nothing
        Session("SortField") = Nothing
        Session("dt_ExpScheduleDetails") = Nothing
        Session("da_ExpScheduleDetails") = Nothing
        Session("dt_ExpSchedule") = Nothing
        Session("da_ExpSchedule") = Nothing
        Session("b_AllowRead") = Nothing
        Session("b_AllowUpdate") = Nothing
        Session("b_AllowDeleteEFS") = Nothing
        Session("b_AllowDeleteEFS_Row") = Nothing
        Session("b_AllowAddNew") = Nothing
        Session("b_AllowPrint") = Nothing
        Session("str_desc") = Nothing
        Session("str_status") = Nothing
        Session("NewRecordAdded") = Nothing
        Session("EFS_OrgDesc") = Nothing
        Session("EFS_OrgStatus") = Nothing
        Session("EFS_FSID") = Nothing
        Session("FeeSch_EmployeeFilterList") = Nothing
        Session("FeeSchSEmpTable") = Nothing
        Session("FeeSch_ExpenseFilterList") = Nothing
        Session("FeeSchExpTable") = Nothing
        Session("FeeSchEmployeeGrpTable") = Nothing
        Session("FeeSchExpenseGrpTable") = Nothing


        Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Close Window", "<script language=Javascript> LogoutNavigator();</script>")
    End Sub

    ''' <summary>
    ''' Inserts the editor's values as a new detail row.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_saveRecord()
    End Sub

    ''' <summary>
    ''' After updating, the group dropdowns are rebound and the form returns to blank add-new mode.
    ''' </summary>
    Private Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click

        fp_updateRecord()
        fp_AddNewMode()
        fp_floodEmpExpAndGroupsDropDowns()
        grdExpenseFeeSchedule.SelectedIndex = -1
    End Sub


    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_cancelOperation()


        fp_AddNewMode()
        grdExpenseFeeSchedule.SelectedIndex = -1
    End Sub

    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        fp_DelRecord()
        fp_AddNewMode()
        grdExpenseFeeSchedule.SelectedIndex = -1
    End Sub


    ''' <summary>
    ''' Prints the expense fee schedule list report with no extra filters.
    ''' </summary>
    Private Sub lnkPrintEFS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrintEFS.Click

        gp_PrintReportWithFilters("\Billing\Expense Fee Schedule List.rpt", "", Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' Rebinds the grid sorted by the clicked column. The existing filter boxes and any
    ''' Session("WhereClause") still apply, and the chosen order is saved as the user's
    ''' GRIDSORTFIELD_EFS setting, so fp_floodGrid keeps using it.
    ''' </summary>
    Private Sub grdExpenseFeeSchedule_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdExpenseFeeSchedule.SortCommand
        Dim objDataCommandBuilder As OleDbCommandBuilder
        Dim objDataAdapter As OleDbDataAdapter
        Dim dataTable As DataTable
        Dim dataView As DataView
        Dim strSql As String
        Dim sstrFilterCriteria As String
        Dim l_StrSort As String

        Try
            ' Filters by the selected item's text, which equals its FSExpID value because the
            ' dropdown binds no separate text field.
            strSql = "SELECT * FROM FeeScheduleDetailExp WHERE FSExpID ='" + ddScheduleID.SelectedItem.Text.Trim().Replace("'", "''") + "'"
            sstrFilterCriteria = fpGetFilterCriteria()

            If sstrFilterCriteria <> "" Then
                strSql += " AND " & sstrFilterCriteria
            End If
            If Not Session("WhereClause") Is Nothing AndAlso Session("WhereClause").ToString <> "" Then
                ' WhereClause is appended as it stands, with no " AND " added, so it must carry
                ' its own connector.
                strSql += Session("WhereClause")
            End If
            strSql += ";"

            objDataAdapter = New OleDbDataAdapter(strSql, CType(Session("CnGlobal"), OleDbConnection))
            dataTable = New DataTable()
            objDataCommandBuilder = New OleDbCommandBuilder(objDataAdapter)
            objDataAdapter.Fill(dataTable)

            dataView = New DataView(dataTable)
            Session("SortField") = e.SortExpression

            ' The count is kept per page in ViewState, so the direction alternates with each sort
            ' on this page: an even count gives ASC and an odd count gives DESC. For example, the
            ' first sort is ascending and the next is descending.
            Dim sortCount As Integer = If(ViewState("EFS_SortCount") Is Nothing, 0, CInt(ViewState("EFS_SortCount")))
            If sortCount Mod 2 = 0 Then
                dataView.Sort = (e.SortExpression + (" " & "ASC"))
                l_StrSort = e.SortExpression & " ASC"
            Else
                dataView.Sort = (e.SortExpression + (" " & "DESC"))
                l_StrSort = e.SortExpression & " DESC"
            End If
            ViewState("EFS_SortCount") = sortCount + 1

            grdExpenseFeeSchedule.DataSource = dataView
            grdExpenseFeeSchedule.DataBind()

            ' The same sort string goes to ViewState and to the user's saved settings.
            ViewState("l_StrSort") = l_StrSort
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GRIDSORTFIELD_EFS", l_StrSort, True, Session("gs_UserID").ToUpper)

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Marks the schedule as deleted so fp_floodScheduleIdsDropDown does not pop up the add window
    ''' if no schedules remain, then deletes it and shows the list view.
    ''' </summary>
    Private Sub lnkdelsched_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkdelsched.Click
        Session("DelFS") = "true"
        fp_delSchedule()
        fp_AddNewMode()
        HideControls("Hide Edit Panel")
    End Sub
    Private Sub lnk_NCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        fp_cancelNew()
    End Sub
    ''' <summary>
    ''' Saves edits to the schedule's description or status. The current values are compared with
    ''' the baseline kept in Session by Assignvals or by the previous run of this method, and the
    ''' header is written only when a baseline exists and something differs. The current values then
    ''' become the new baseline.
    ''' </summary>
    Private Sub CheckNameStatusChange()

        Dim str_ExpScheduleDesc As String
        Dim str_ExpScheduleStatus As String
        Dim strOrigDesc As String
        Dim strOrigStatus As String

        strOrigDesc = Session("EFS_OrgDesc")
        strOrigStatus = Session("EFS_OrgStatus")
        str_ExpScheduleDesc = txtDescription.Text.Trim()
        str_ExpScheduleStatus = ddStatus.SelectedItem.Text.Trim()

        If str_ExpScheduleDesc = strOrigDesc And str_ExpScheduleStatus = strOrigStatus Then
            Exit Sub
        Else
            ' Comparing a string with Nothing in VB treats Nothing as "", so this requires at
            ' least one non-empty baseline value. On a fresh load with no baseline nothing is
            ' written.
            If strOrigDesc <> Nothing Or strOrigStatus <> Nothing Then
                If str_ExpScheduleDesc <> strOrigDesc Or str_ExpScheduleStatus <> strOrigStatus Then
                    ' UpdateSFSTable writes both fields whichever name it receives, so a change to
                    ' both writes the row twice.
                    If str_ExpScheduleDesc <> strOrigDesc Then
                        UpdateSFSTable("Desc")
                        If str_ExpScheduleStatus <> strOrigStatus Then
                            UpdateSFSTable("Status")
                        End If
                    Else
                        UpdateSFSTable("Status")
                    End If
                End If
            End If
        End If

        'Store info again to test upon save
        Session("EFS_OrgDesc") = txtDescription.Text
        ' The status baseline is taken from ddStatus.Text (the selected value), while Assignvals
        ' uses the selected item's text.
        Session("EFS_OrgStatus") = ddStatus.Text

    End Sub
    ''' <summary>
    ''' Writes the edited name and status into the cached header row of the schedule recorded in
    ''' PrevSchedule and pushes the change through the cached adapter. Users without update
    ''' permission are skipped silently.
    ''' </summary>
    Private Sub UpdateSFSTable(ByVal FieldName As String)
        Dim dt_SFS_row() As DataRow

        If Session("b_AllowUpdate") = False Then Exit Sub

        ' PrevSchedule already has its quotes doubled by fp_floodOtherfields, so it can go
        ' straight into the filter.
        dt_SFS_row = CType(Session("dt_ExpSchedule"), DataTable).Select("FSExpID='" & Session("PrevSchedule") & "'")
        If ddScheduleID.SelectedIndex <> -1 Then
            dt_SFS_row(0).BeginEdit()
            dt_SFS_row(0).Item("FSName") = txtDescription.Text.Trim()
            dt_SFS_row(0).Item("Status") = ddStatus.SelectedItem.Text.Trim()
            dt_SFS_row(0).EndEdit()
            CType(Session("da_ExpSchedule"), OleDbDataAdapter).Update(CType(Session("dt_ExpSchedule"), DataTable))
        End If
    End Sub
    ''' <summary>
    ''' Records the loaded description, status and schedule ID as the baseline for
    ''' CheckNameStatusChange.
    ''' </summary>
    Private Sub Assignvals()
        If ddScheduleID.SelectedIndex <> -1 Then
            Session("EFS_OrgDesc") = txtDescription.Text.Trim()
            Session("EFS_OrgStatus") = ddStatus.SelectedItem.Text.Trim()
            Session("EFS_FSID") = ddScheduleID.SelectedItem.Text.Trim()
        End If
    End Sub
    ''' <summary>
    ''' Builds the lookup tables in Session that the client autocomplete and full-list scripts read.
    ''' Each row is one ID column made of fields joined by " |. ", such as ID, first and last name
    ''' for employees. SQL Server uses +, COALESCE and CAST, while the other provider uses &amp; and
    ''' IIf.
    ''' </summary>
    Private Sub fp_BuildAJAXDataTables()
        ' Populate datatable for AJAX auto-complete extender
        Dim strSQLstring As String = String.Empty
        Dim cnTemp As OleDbConnection = New OleDbConnection()

        cnTemp = Session("cnGlobal")

        'Employees
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strSQLstring = "SELECT EmployeeID + ' |. ' + coalesce(EmpFName,'') + ' |. '  + coalesce(EmpLName,'') as ID"
        Else
            strSQLstring = "SELECT EmployeeID & "" |. "" & EmpFName & "" |. ""  & EmpLName as ID"
        End If

        strSQLstring = strSQLstring & " FROM Employee WHERE ((Status ='Active'))"

        ' The employee filter list is applied only when chkFilters is checked, and is inserted
        ' into IN(...) as stored.
        If chkFilters.Checked Then
            'If employee filters are applicable
            Session("FeeSch_EmployeeFilterList") = gf_GetSettings(cnTemp, "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))

            If Session("FeeSch_EmployeeFilterList") <> "" Then
                strSQLstring += " AND (EmployeeID IN(" & Session("FeeSch_EmployeeFilterList") & ")) "
            End If
        End If

        Session("FeeSchSEmpTable") = gf_GetDataTable(cnTemp, strSQLstring, 0, 10, 0, True)

        'FExpenses
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strSQLstring = "SELECT ExpID + ' |. ' + ExpDescription + ' |. ' + CAST([Tax1_Rate] as nvarchar(50)) + ' |. ' + CAST([Tax2_Rate] as nvarchar(50)) + ' |. ' + CAST([Tax3_Rate] as nvarchar(50)) + ' |. ' + CASE WHEN Expense.Reimbursable=-1 THEN 'R' ELSE 'NR' END  + ' |. ' + CAST([ExpCost] as nvarchar(50)) + ' |. ' + CAST([ExpMarkup] as nvarchar(50)) as ID  FROM Expense "
        Else
            strSQLstring = "SELECT ExpID + ' |. ' + ExpDescription + ' |. ' & [Tax1_Rate] & ' |. ' & [Tax2_Rate] & ' |. ' & [Tax3_Rate] & ' |. ' & (IIf([Expense].[Reimbursable]=-1,'R','NR')) & ' |. ' & [ExpCost] & ' |. ' & [ExpMarkup] as ID FROM Expense "
        End If

        ' When employee control applies (it is not skipped, security is on, and the user is not
        ' SUPERVISOR), the join keeps only expenses listed for this user in EmployeeControl with
        ' ControlType 3.
        If Session("giEFS_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            strSQLstring += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 3 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
            strSQLstring += " ON Expense.ExpID = EC.ControlID "
        End If

        strSQLstring = strSQLstring + " WHERE IsInActive=0 "

        ' The expense filter list is always read into Session, but it narrows the query only when
        ' chkFilters is checked.
        Session("FeeSch_ExpenseFilterList") = gf_GetSettings(cnTemp, "EXPENSE_FILTERS", "", True, UCase(Session("gs_UserID")))

        If chkFilters.Checked Then
            'If Expense Filters are Selected
            If Session("FeeSch_ExpenseFilterList") <> "" Then
                strSQLstring += " AND (ExpID IN(" & Session("FeeSch_ExpenseFilterList") & ")) "
            End If
        End If

        Session("FeeSchExpTable") = gf_GetDataTable(cnTemp, strSQLstring, 0, 10, 0, True)

        'Employee Groups
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ' Group rows include inactive groups, with the IsInActive flag as the last field (-1
            ' or 0 on SQL Server).
            strSQLstring = "SELECT  EGID + ' |. ' + coalesce(EGNAME,'') + ' |. ' + (CASE WHEN EmployeeGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, EGNAME AS NAME from EmployeeGroup;"
        Else
            strSQLstring = "SELECT  EGID & "" |. ""  & EGNAME & "" |. ""  & IsInActive AS ID, EGNAME AS NAME from EmployeeGroup;"
        End If
        Session("FeeSchEmployeeGrpTable") = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLstring, 0, 10, 0, True)

        'Expense Groups
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strSQLstring = "SELECT  XGID  + ' |. ' +  coalesce(XGNAME,'')  + ' |. ' +  (CASE WHEN ExpenseGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, XGNAME AS NAME from ExpenseGroup;"
        Else
            strSQLstring = "SELECT  XGID & "" |. ""  & XGNAME& "" |. ""  & IsInActive AS ID, XGNAME AS NAME from ExpenseGroup;"
        End If
        Session("FeeSchExpenseGrpTable") = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLstring, 0, 10, 0, True)

    End Sub
    ''' <summary>
    ''' Warns that a schedule must exist first and hides the group dropdowns when the cached header
    ''' table is empty.
    ''' </summary>
    Private Sub fp_CheckNo_EFS()
        If (CType(Session("dt_ExpSchedule"), DataTable).Rows.Count() = 0) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("EC_CustomLabel") & "','Please Create a New Schedule First.'); </script>")
            ddEGID.Visible = False
            ddXGID.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Sets TxtFSAssigned to "True" or "False" depending on whether any project uses the selected
    ''' schedule, so the client side can read it.
    ''' </summary>
    Private Sub fp_CheckifSFSAssigned()
        Dim CheckSql As String
        Dim ProjectCount As Integer

        If ddScheduleID.SelectedIndex = -1 Then
            Exit Sub
        End If

        CheckSql = "SELECT COUNT(*) FROM Project WHERE FSExpID='" & ddScheduleID.SelectedItem.Text.Trim().Replace("'", "''") & "';"
        ProjectCount = gf_ExecuteQueryScalar(CheckSql, Session("cnGlobal"), "Double")

        If ProjectCount > 0 Then
            TxtFSAssigned.Text = CStr(True)
        Else
            TxtFSAssigned.Text = CStr(False)
        End If
    End Sub
    ''' <summary>
    ''' Puts the page in its empty state: no schedules, so the list, header fields and row actions
    ''' are disabled, a warning is shown, and EFS_NoRecords records the state for Page_Load.
    ''' </summary>
    Private Sub fp_NoRecordsFound()
        fp_showDropdowns(False)
        lnkPrintEFS.Enabled = False

        lnkdelsched.Enabled = False
        lnkDelete.Enabled = False
        lnkCancel.Enabled = False
        lnkUpdate.Enabled = False
        lnkSave.Enabled = False
        lblShID.Enabled = False
        lblDesc.Enabled = False
        lblstatus.Enabled = False
        ddStatus.Enabled = False
        ddScheduleID.Enabled = False
        txtDescription.Enabled = False

        ddScheduleID.Items.Clear()
        txtDescription.Text = ""
        lblWarning.Style.Add("display", "block")
        lblWarning.Text = "No records were found in your company file."
        grdExpenseFeeSchedule.Visible = False

        Session("EFS_NoRecords") = True

    End Sub
    ''' <summary>
    ''' Undoes fp_NoRecordsFound once schedules exist. Print and delete-schedule follow the Session
    ''' permissions, and lnkDelete is enabled outright.
    ''' </summary>
    Private Sub fp_ReverseNoRecordsFound()
        If Session("b_AllowPrint") = True Then
            lnkPrintEFS.Enabled = True
        Else
            lnkPrintEFS.Enabled = False
        End If

        If Session("b_AllowDeleteEFS") = True Then
            lnkdelsched.Enabled = True
        Else
            lnkdelsched.Enabled = False
        End If

        lnkDelete.Enabled = True
        lnkCancel.Enabled = True
        lblShID.Enabled = True
        lblDesc.Enabled = True
        lblstatus.Enabled = True
        ddStatus.Enabled = True
        ddScheduleID.Enabled = True
        txtDescription.Enabled = True

        lblWarning.Style.Add("display", "none")
        lblWarning.Text = ""
        grdExpenseFeeSchedule.Visible = True

        Session("EFS_NoRecords") = False
        Session("EFS_AlternateCheck") = False

    End Sub
    ''' <summary>
    ''' Rebuilds the autocomplete tables so they follow the new filter setting.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkFilters.CheckedChanged
        fp_BuildAJAXDataTables()
    End Sub

    ''' <summary>
    ''' Resets the editor to a blank new-row form with all ID inputs visible. Save follows update
    ''' permission, while Delete and Update stay off until a row is selected.
    ''' </summary>
    Private Sub fp_AddNewMode()
        ddEGID.Visible = True
        ddXGID.Visible = True
        txtEmp.Visible = True
        txtExp.Visible = True
        lnkDelete.Enabled = False
        lnkUpdate.Enabled = False
        fp_clearControls()

        If Session("b_AllowUpdate") = True Then
            lnkSave.Enabled = True
        Else
            lnkSave.Enabled = False
        End If
        fp_floodEmpExpAndGroupsDropDowns()

    End Sub

    ''' <summary>
    ''' Runs after the event handlers, so it sees the final selection. It sets the assign and
    ''' delete-schedule links, hides Save and Update unless they are enabled, and copies the Session
    ''' state into ViewState for Page_Load to restore. Any exception here is swallowed so the page
    ''' still renders.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        Try
            ' Do not enable Fee Schedule Assignment when Fee Schedule selected is Inactive
            If ddScheduleID.SelectedIndex <> -1 Then
                ' Assignment is offered only for an active schedule and only when
                ' ViewState("b_AllowAssign") allows it. The schedule ID is URL-escaped and then
                ' JavaScript-escaped before it goes into the popup script.
                If Not (ff_CheckInActiveScheduleID()) Then
                    LnkAssign.Enabled = ViewState("b_AllowAssign")
                    If LnkAssign.Enabled Then
                        LnkAssign.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/Assign.aspx?VWBY=EFS&SchdlID=" + System.Web.HttpUtility.JavaScriptStringEncode(Uri.EscapeDataString(ddScheduleID.SelectedItem.Text)) + "','Assign','status=0,top=70,left=70,toolbar=0,height=410,scrollbars=1,resizable=1,width=840');Nwnd.focus();return false;")
                    End If
                Else
                    LnkAssign.Attributes.Remove("onclick")
                    LnkAssign.Enabled = False
                End If
            End If

            If Session("b_AllowDeleteEFS") = True AndAlso ddScheduleID.Items.Count > 0 Then

                lnkdelsched.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected Expense Fee Schedule?');return false;")
            Else
                lnkdelsched.Attributes.Remove("onclick")

            End If

            ' A hidden grid means there is no list to work with, so both entry buttons are turned
            ' off.
            If grdExpenseFeeSchedule.Visible = False Then
                lnkSave.Enabled = False
                lnkUpdate.Enabled = False
            End If

            lnkSave.Visible = lnkSave.Enabled
            lnkUpdate.Visible = lnkUpdate.Enabled


            ' These are the same keys Page_Load restores when Session("SessionExpired") is "True",
            ' so the two lists must stay in step.
            ViewState("DelFS") = Session("DelFS")
            ViewState("str_status") = Session("str_status")
            ViewState("str_desc") = Session("str_desc")
            ViewState("EFS_OrgDesc") = Session("EFS_OrgDesc")
            ViewState("PrevSchedule") = Session("PrevSchedule")
            ViewState("EFS_OrgStatus") = Session("EFS_OrgStatus")
            ViewState("EFS_FSID") = Session("EFS_FSID")
            ViewState("EFS_NoRecords") = Session("EFS_NoRecords")
            ViewState("EFS_AlternateCheck") = Session("EFS_AlternateCheck")
            ViewState("NewEFSID") = Session("NewEFSID")
            ViewState("NewRecordAdded") = Session("NewRecordAdded")
            ViewState("SortField") = Session("SortField")
            ViewState("WhereClause") = Session("WhereClause")
            ViewState("FeeSch_EmployeeFilterList") = Session("FeeSch_EmployeeFilterList")

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' True when the selected schedule's status is anything other than 'Active'.
    ''' </summary>
    Private Function ff_CheckInActiveScheduleID() As Boolean
        Dim ScheduleCount As Integer
        Dim CheckScheduleSql As String

        CheckScheduleSql = "SELECT COUNT(*) FROM FeeScheduleExp WHERE FSExpID='" & ddScheduleID.SelectedItem.Text.Replace("'", "''") & "' AND status<>'Active'"
        ScheduleCount = gf_ExecuteQueryScalar(CheckScheduleSql, Session("cnGlobal"), "Double")

        If ScheduleCount > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Opens the file attachment window for the selected schedule, passing its escaped ID and type
    ''' code 12. Window options come from Session("FileLinkingWindowsOpenParams").
    ''' </summary>
    Protected Sub lnkAttachFiles_Click(sender As Object, e As System.EventArgs) Handles lnkAttachFiles.Click
        Dim strID As String 'to hold the Schedule ID to pass to the file attach window
        Dim myScript As String


        If ddScheduleID.SelectedIndex <> -1 Then

            strID = ddScheduleID.SelectedItem.Text


            myScript = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & Uri.EscapeDataString(strID)
            myScript += "&Type=" & CStr(12) & "'"


            If strID <> "" Then
                ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "MyWin", myScript + ",'FileAttach'," & _
                 Session("FileLinkingWindowsOpenParams") & ");Wnd.focus()</script>")
            End If

        End If

    End Sub

    'Show/Hide Grid and Edit Panel
    Public Sub HideControls(Optional pMode As String = "Hide Grid")
        ' Modes are compared trimmed and case-insensitively; a value other than "Hide Edit Panel"
        ' or "Hide Grid" changes nothing.
        Dim pMod = pMode.Trim().ToUpper()
        ' List view: the schedule dropdown, header panel and grid are shown, the detail panel is
        ' hidden, and help points at the list topic.
        If pMod = ("Hide Edit Panel").Trim().ToUpper() Then
            ddScheduleID.Enabled = True
            pnlSchedule.Style.Add("display", "block")
            grdExpenseFeeSchedule.Style.Add("display", "block")
            Panel1.Style.Add("display", "none")
            lnkSave.Enabled = False
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Expense_Fee_Schedule_List.htm','false')")
            lnkClose.Visible = False

            lnkAttachFiles.Visible = True
            DivMoreFilters.Visible = True
            lnkSaveEFS.Visible = True
        ElseIf pMod = ("Hide Grid").Trim().ToUpper() Then
            ddScheduleID.Enabled = False
            pnlSchedule.Style.Add("display", "none")
            grdExpenseFeeSchedule.Style.Add("display", "none")
            Panel1.Style.Add("display", "block")
            Panel1.Style.Add("top", "50px")
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Expense_Fee_Schedule_Details.htm','false')")
            lnkClose.Text = "Return"
            lnkClose.Visible = True
            lnkSaveEFS.Visible = False
            lnkAttachFiles.Visible = False
            DivMoreFilters.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' ReturnURL is cleared before the shared filter window opens, with txtEmp as its target box.
    ''' </summary>
    Protected Sub lnkEmpProjFilters_Click(sender As Object, e As EventArgs) Handles lnkEmpProjFilters.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Me.Page, "txtEmp")
    End Sub
    Protected Sub lnkExpensFilters_Click(sender As Object, e As EventArgs) Handles lnkExpensFilters.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("EXPENSE", Me.Page, "txtExp")
    End Sub
    Protected Sub txtEmp_TextChanged(sender As Object, e As EventArgs) Handles txtEmp.TextChanged
        txtExp.Focus()
    End Sub
    ''' <summary>
    ''' Fills the classification combo with the distinct employee titles and existing
    ''' classifications. A blank item goes first and "Add New ..." goes last; save and update treat
    ''' "Add New ..." as no value. The JET query drops empty strings, and the others drop NULLs.
    ''' </summary>
    Public Sub fp_PopulateCmbClassification()

        Dim strSQL As String

        If UCase(Session("gs_DataProvider")) = "JET" Then
            strSQL = "SELECT DISTINCT Classification FROM"
            strSQL += " ("
            strSQL += " SELECT DISTINCT EmpTitle as Classification FROM Employee"
            strSQL += " UNION "
            strSQL += " SELECT DISTINCT Classification FROM FeeScheduleDetailExp"
            strSQL += " )"
            strSQL += " WHERE Classification <> ''"
        Else
            strSQL = "SELECT DISTINCT tblTemp.Classification FROM"
            strSQL += " ("
            strSQL += " SELECT DISTINCT EmpTitle as Classification FROM Employee"
            strSQL += " UNION "
            strSQL += " SELECT DISTINCT Classification FROM FeeScheduleDetailExp"
            strSQL += " ) as tblTemp"
            strSQL += " WHERE Classification is not null"
        End If
        cmboClassification.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strSQL, True)
        cmboClassification.DataTextField = "Classification"
        cmboClassification.DataValueField = "Classification"
        cmboClassification.DataBind()
        cmboClassification.Items.Insert(0, "")
        cmboClassification.Items.Insert(cmboClassification.Items.Count, "Add New ...")
    End Sub
    ''' <summary>
    ''' Lists every distinct PriorityNumber in FeeScheduleDetailExp across all schedules in
    ''' ascending order. pSelectedItem is not read.
    ''' </summary>
    Public Sub fp_PopulateCmboPriority(Optional ByVal pSelectedItem As String = "")
        Dim strSQL As String

        strSQL = "SELECT DISTINCT PriorityNumber FROM "
        strSQL += "FeeScheduleDetailExp ORDER BY PriorityNumber ASC"
        ddPriorityNum.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strSQL, True)
        ddPriorityNum.DataTextField = "PriorityNumber"
        ddPriorityNum.DataValueField = "PriorityNumber"
        ddPriorityNum.DataBind()

    End Sub
    Protected Sub cmdAttachFiles_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs)
        lnkAttachFiles_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Reloads the grid narrowed by the filter boxes, or unfiltered when all are blank.
    ''' </summary>
    Private Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click

        Dim strFilter As String
        strFilter = fpGetFilterCriteria()

        If strFilter <> String.Empty Then
            fp_floodGrid(strFilter)
        Else
            fp_floodGrid()
        End If

    End Sub

    ''' <summary>
    ''' Joins the non-blank filter boxes into criteria with AND, doubling quotes. For example,
    ''' employee "E1" and expense "X'1" give "EmployeeID='E1' AND ExpID='X''1'". The result has no
    ''' leading AND, as fp_floodGrid expects.
    ''' </summary>
    Private Function fpGetFilterCriteria() As String
        Dim strFilter As String

        strFilter = ""

        If txtEmployee.Text <> "" Then

            strFilter = "EmployeeID='" + txtEmployee.Text.Trim.Replace("'", "''") + "'"

        End If

        If txtEmpGrpID.Text <> "" Then

            If strFilter = String.Empty Then
                strFilter = "EGID='" + txtEmpGrpID.Text.Trim.Replace("'", "''") + "'"
            Else
                strFilter = strFilter + " AND EGID='" + txtEmpGrpID.Text.Trim.Replace("'", "''") + "'"
            End If

        End If

        If txtFExpense.Text <> "" Then

            If strFilter = String.Empty Then
                strFilter = "ExpID='" + txtFExpense.Text.Trim.Replace("'", "''") + "'"
            Else
                strFilter = strFilter + " AND ExpID='" + txtFExpense.Text.Trim.Replace("'", "''") + "'"
            End If

        End If

        If txtFExpenseGrp.Text <> "" Then

            If strFilter = String.Empty Then
                strFilter = "XGID='" + txtFExpenseGrp.Text.Trim.Replace("'", "''") + "'"
            Else
                strFilter = strFilter + " AND XGID='" + txtFExpenseGrp.Text.Trim.Replace("'", "''") + "'"
            End If

        End If

        Return strFilter


    End Function


    ''' <summary>
    ''' Page_Load already ran CheckNameStatusChange earlier in this postback and reset the baseline,
    ''' so this call writes only if the values still differ from it.
    ''' </summary>
    Private Sub lnkSaveEFS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSaveEFS.Click
        CheckNameStatusChange()

    End Sub


End Class
