' Sets up the fee schedule page: it wires client-side script onto its input controls, loads the
' schedule list into the FSID dropdown and the selected schedule's detail rows into SFSGrid, and
' reacts to schedule changes and grid commands. The schedule list is cached in Session("FSTable")
' by ff_FillFeeScheduleCombo and reused by Refresh_SFSDT, and the employee rate table is cached in
' Session("FSEmp_Table"). Permission flags in ViewState and Session decide whether add, assign and
' delete links are live. fp_ControlAttributes reads FSID's selection and item count, so its result
' depends on FSID having been bound first.
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math

Partial Public Class ServiceFeeSchedule
    Inherits BasePage

#Region "Functions"

#Region "Page Load functions"

    ''' <summary>
    ''' Attaches script attributes to the page's controls. Beyond the fixed handlers, it also uses
    ''' the FSID selection, the delete and assign permission flags, a session skip flag and the
    ''' decimal-place settings, so its output changes with that state.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        'Changes done to set the drop down to priority number box when you select AGID .
        cboNewEmpGID.Attributes.Add("onchange", "javascript:__doPostBack('cboNewEmpGID');")
        ' The text boxes and group combos are paired, txtActivity with cboNewActivityGID and
        ' txtEmp with cboNewEmpGID. A change on one side passes the other control's id to the
        ' client Disable function.
        txtActivity.Attributes.Add("OnChange", "JavaScript:Disable(1,'cboNewActivityGID');")
        txtActivity.Attributes.Add("Onfocus", "JavaScript:Change(this,'cboNewActivityGID');")
        txtEmp.Attributes.Add("Onfocus", "JavaScript:Change(this,'cboNewEmpGID');")
        txtEmp.Attributes.Add("OnChange", "JavaScript:Disable(1,'cboNewEmpGID');")
        cboNewActivityGID.Attributes.Add("OnChange", "JavaScript:Disable(1,'txtActivity');")


        ' The add dialog is attached only while the link is enabled; otherwise its href is left
        ' untouched.
        If lnkAddNewSFS.Enabled = True Then lnkAddNewSFS.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../FeeSchedule/AddNewSFS.aspx','AddNew','status=0,top=300,left=250,toolbar=0,height=200,scrollbars=0,resizable=0, width=500');Nwnd.focus();")

        'Added for Security Override option
        If ViewState("SFS_AllowDelete") = True Then
            ' When the user cancels the confirm box, it returns false, which stops the postback.
            lnkDelete.Attributes.Add("onclick", "JavaScript:return confirm('Are you sure you want to delete the selected row?');")
        End If

        'User can enter a name, double click to select from the full list, or select from an autocompleteList. The autocomplete list is bound to textbox, not single click
        lnklistEmployee.Attributes.Add("onclick", "javascript:" + "GetFullList(SetList('txtEmployee'),'divFullList','txtEmployee');swapDivFullList('#lnklistEmployee');" + "document.getElementById('Hidden1').value=1;" + "return false;")
        ' The session skip flag is put into the script as a quoted literal when the page renders.
        ' The client function gets the value the server held at that moment, not a live value.
        lnklistFActivity.Attributes.Add("onclick", "javascript:" + "GetFullList(SetList('txtFActivity','" & Session("giSFS_SkipEmployeeControl") & "'),'divFullList','txtFActivity');swapDivFullList('#lnklistFActivity');" + "document.getElementById('Hidden1').value=1;" + "return false;")
        ' Browser autocomplete is turned off on each of these boxes so the browser's own
        ' suggestions don't cover the lstMatch list that the keyup handler fills. The blur handler
        ' hides that list again.
        txtEmployee.Attributes.Add("onkeyup", "javascript:" + "GetItemsFS(this,'Emp',event);")
        txtEmployee.Attributes.Add("autocomplete", "off")
        txtEmployee.Attributes.Add("onblur", "javascript:" + "hideListboxFS('lstMatch','txtEmployee')")
        txtFActivity.Attributes.Add("onkeyup", "javascript:" + "GetItemsFS(this,'Act',event)")
        txtFActivity.Attributes.Add("autocomplete", "off")
        txtFActivity.Attributes.Add("onblur", "javascript:" + "hideListboxFS('lstMatch','txtFActivity')")
        ' The group lookups pass fixed query strings. The employee group lookup also asks for
        ' consultants and the vendor group.
        lnklistEmployeeGrpID.Attributes.Add("onclick", "javascript:" + "GetFullList('frm=tc1&txtBx=27&ReqObj=0&showConsultants=True&includeVendorGroup=true&flts=True','divFullList','txtEmpGrpID');swapDivFullList('#lnklistEmployeeGrpID');" + "return false;")
        lnklistFActivityGrp.Attributes.Add("onclick", "javascript:" + "GetFullList('frm=tc1&txtBx=7&ReqObj=0&flts=True','divFullList','txtFActivityGrp');swapDivFullList('#lnklistFActivityGrp');" + "return false;")
        ' Group ID boxes use GetItems with a table name, while the employee and activity boxes use
        ' GetItemsFS with an 'Emp' or 'Act' type.
        txtEmpGrpID.Attributes.Add("onkeyup", "javascript:" + "GetItems(this,event,'FeeSchEmployeeGrpTable',true)")
        txtEmpGrpID.Attributes.Add("onblur", "javascript:" + "hideListbox('lstMatch','txtEmpGrpID')")
        txtEmpGrpID.Attributes.Add("autocomplete", "off")
        txtFActivityGrp.Attributes.Add("onkeyup", "javascript:" + "GetItems(this,event,'FeeSchActivityGrpTable',true)")
        txtFActivityGrp.Attributes.Add("onblur", "javascript:" + "hideListbox('lstMatch','txtFActivityGrp')")
        txtFActivityGrp.Attributes.Add("autocomplete", "off")

        txtEmp.Attributes.Add("onkeyup", "javascript:" + "GetItemsFS(this,'Emp',event)")
        txtEmp.Attributes.Add("autocomplete", "off")
        txtEmp.Attributes.Add("onblur", "javascript:" + "hideListboxFS('lstMatch','txtEmp')")
        txtActivity.Attributes.Add("onkeyup", "javascript:" + "GetItemsFS(this,'Act',event)")
        txtActivity.Attributes.Add("autocomplete", "off")
        txtActivity.Attributes.Add("onblur", "javascript:" + "hideListboxFS('lstMatch','txtActivity')")

        ' Opening the full list sets Hidden1 to 1. The onfocus handlers below check that flag and
        ' post back when focus returns to the box after a pick from the list.
        imgListEmp.Attributes.Add("onclick", "javascript:" + "GetFullList(SetList('txtEmp'),'divFullList','txtEmp');" + "document.getElementById('Hidden1').value=1;" + "return false;")
        ImgListActivity.Attributes.Add("onclick", "javascript:" + "GetFullList(SetList('txtActivity','" & Session("giSFS_SkipEmployeeControl") & "'),'divFullList','txtActivity');" + "document.getElementById('Hidden1').value=1;" + "return false;")

        ' The postback target is the box's own id, so the server can tell which box was picked
        ' into.
        txtEmp.Attributes.Add("onfocus", "if( document.getElementById('Hidden1').value==1) __doPostBack('txtEmp','');")
        txtActivity.Attributes.Add("onfocus", "if( document.getElementById('Hidden1').value==1) __doPostBack('txtActivity','');")

        ' The rate, tax and minimum-hours boxes pass the configured decimal places to
        ' CheckDecimalChar. The multiplier boxes pass a 'BRMULT' or 'PRMULT' tag instead, and
        ' txtNewOTMul passes neither.
        txtNewBillRate.Attributes.Add("onfocus", "javascript:" + "Focused(this)")
        txtNewBillRate.Attributes.Add("onblur", "javascript:" + "CheckDecimalChar('txtNewBillRate','','" & gs_DecimalPlacesForRates & "')")
        txtNewBRMult.Attributes.Add("onfocus", "javascript:" + "Focused(this)")
        txtNewBRMult.Attributes.Add("onblur", "javascript:" + "CheckDecimalChar('txtNewBRMult','BRMULT')")
        txtNewCostRate.Attributes.Add("onfocus", "javascript:" + "Focused(this)")
        txtNewCostRate.Attributes.Add("onblur", "javascript:" + "CheckDecimalChar('txtNewCostRate','','" & gs_DecimalPlacesForRates & "')")
        txtNewCostRateMult.Attributes.Add("onfocus", "javascript:" + "Focused(this)")
        txtNewCostRateMult.Attributes.Add("onblur", "javascript:" + "CheckDecimalChar('txtNewCostRateMult','PRMULT')")
        txtNewOTMul.Attributes.Add("onfocus", "javascript:" + "Focused(this)")
        txtNewOTMul.Attributes.Add("onblur", "javascript:" + "CheckDecimalChar('txtNewOTMul')")
        txtNewMinHrs.Attributes.Add("onfocus", "javascript:" + "Focused(this)")
        txtNewMinHrs.Attributes.Add("onblur", "javascript:" + "CheckDecimalChar('txtNewMinHrs','','" & gs_DecimalPlacesForUnits & "')")

        txtTax1.Attributes.Add("onfocus", "javascript:" + "Focused(this)")
        txtTax1.Attributes.Add("onblur", "javascript:" + "CheckDecimalChar('txtTax1','','" & gs_DecimalPlacesForRates & "')")
        txtTax2.Attributes.Add("onfocus", "javascript:" + "Focused(this)")
        txtTax2.Attributes.Add("onblur", "javascript:" + "CheckDecimalChar('txtTax2','','" & gs_DecimalPlacesForRates & "')")
        txtTax3.Attributes.Add("onfocus", "javascript:" + "Focused(this)")
        txtTax3.Attributes.Add("onblur", "javascript:" + "CheckDecimalChar('txtTax3','','" & gs_DecimalPlacesForRates & "')")


        'Added for user defined Classification
        cmboClassification.Attributes.Add("onchange", "javascript:setWritableComboAttributes('cmboClassification','txtAddComboItem','lnkShowCombo');")
        ' Returning false keeps the link from posting back, so the combo is rebuilt on the client
        ' only.
        lnkShowCombo.Attributes.Add("onclick", "javascript:BindToWritableCombo('cmboClassification','txtAddComboItem','lnkShowCombo');return false;")
        ' Key presses in the new-item box are filtered by AlphaNumericOnly; a false return drops
        ' the key.
        txtAddComboItem.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        'Added for User Manual
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/fee_schedule_list.htm','false')")

        ' The assign link is only touched when a schedule is selected; with no selection it keeps
        ' whatever state it already had.
        If FSID.SelectedIndex <> -1 Then

            ' For an inactive schedule, the onclick is removed as well as the link being disabled,
            ' because attributes added on earlier requests persist across postbacks.
            If ff_CheckInActiveScheduleID() = False Then
                LnkAssign.Enabled = CBool(ViewState("SFS_Assign"))
                ' The schedule name is URL-escaped first and then JavaScript-string-encoded,
                ' because it sits in a query string inside a quoted script string. For example,
                ' "A&B" becomes "A%26B" before the script encoding.
                If LnkAssign.Enabled = True Then LnkAssign.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/Assign.aspx?VWBY=SFS&SchdlID=" & System.Web.HttpUtility.JavaScriptStringEncode(Uri.EscapeDataString(FSID.SelectedItem.Text)) & "','Assign','status=0,top=70,left=70,toolbar=0,height=410,scrollbars=1,resizable=1,width=840');Nwnd.focus();return false;")

            Else
                LnkAssign.Attributes.Remove("onclick")
                LnkAssign.Enabled = False
            End If

        End If
        ' The delete confirm is added only when schedules exist, delete is allowed and
        ' LnkFileCount is 0. With an empty list, any previous onclick is stripped.
        If FSID.Items.Count > 0 Then
            If ViewState("SFS_AllowDelete") = True Then
                If ViewState("LnkFileCount") = 0 Then
                    lnkDeleteSFS.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected Service Fee Schedule?');return false;")
                End If
            End If
        Else
            lnkDeleteSFS.Attributes.Remove("onclick")
        End If

        ' Blocking key presses means the priority number can only be changed with the mouse, not
        ' by typing into the dropdown.
        ddPriorityNum.Attributes.Add("onkeypress", "javascript:return false;")

    End Sub

    ''' <summary>
    ''' Binds FSID and the detail grid. It returns False when there is nothing to show and True once
    ''' a schedule's rows are bound. pNewID, when given, selects that schedule instead of the first
    ''' one.
    ''' </summary>
    Private Function ff_FillFeeScheduleCombo(Optional ByVal pNewID As String = "") As Boolean

        Dim sSQL As String

        Dim tbl As DataTable
        Dim tblSFSDetail As DataTable
        Dim drSNFS As DataRow
        Dim col(1) As DataColumn
        Dim key(0) As Object
        Dim sFSID As String
        Dim SFSgridsort As String

        Dim sSQLSFSDT As String

        Dim FSCount As String = ""

        sSQL = "SELECT FSID,FSName,Status FROM FeeSchedule "

        ' This counts every schedule, ignoring the Active filter. That lets the code below tell an
        ' empty table apart from a filter that hides every row.
        FSCount = gf_ExecuteQueryScalar("SELECT COUNT(FSID) FROM FeeSchedule", CType(Session("cnGlobal"), OleDbConnection))
        If Me.chkActiveSfs.Checked = True Then
            sSQL = sSQL & "Where Status='Active'"
        End If

        ' When the Active box is checked, the cached list holds only active schedules, so
        ' Refresh_SFSDT later reuses that filtered list.
        tbl = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 10, 0, True)

        Session("FSTable") = tbl

        ' Example: the Active filter is on and 3 schedules exist, all inactive. Here tbl has 0
        ' rows but FSCount is "3", so the code skips this branch and shows a blank entry. Only a
        ' truly empty table ("0") reaches the no-records path, which opens the add dialog when
        ' adding is permitted.
        If pNewID = "" AndAlso tbl.Rows.Count = 0 AndAlso FSCount = "0" Then
            fp_NoRecordsFound()

            If Session("SFS_AddNew") = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.ServiceFeeSchedule), _
                        "Open Window", _
                        "<script language=Javascript>" & _
                        "var Nwnd= window.open('../FeeSchedule/AddNewSFS.aspx','AddNew','status=0,top=300," & _
                        "left=250,toolbar=0,height=200,scrollbars=0,resizable=0, width=500');Nwnd.focus();</script>")

            End If

            Return False
        Else

            ' A filter that matches nothing clears the name and sets the status combo to match the
            ' filter: index 0 when the box is checked, index 1 when it is not.
            If pNewID = "" AndAlso tbl.Rows.Count = 0 Then
                TxtSFSName.Text = ""
                If Me.chkActiveSfs.Checked = True Then
                    SFSStatus.SelectedIndex = 0
                Else
                    SFSStatus.SelectedIndex = 1
                End If
                ' The table is copied before the blank row is inserted, so the table cached in
                ' Session("FSTable") stays free of the placeholder row.
                tbl = tbl.Copy()
                ' The empty row at index 0 gives the dropdown one blank entry, so it renders
                ' without a real selection.
                tbl.Rows.InsertAt(tbl.NewRow, 0)
                FSID.DataSource = tbl
                FSID.DataBind()
                SFSGrid.DataSource = Nothing
                SFSGrid.DataBind()

                Return False

            End If
        End If

        ' A primary key on FSID is needed for Rows.Find below.
        col(0) = tbl.Columns("FSID")
        tbl.PrimaryKey = col

        Me.FSID.DataValueField = "FSID"
        Me.FSID.DataSource = tbl
        Me.FSID.DataBind()
        ' A pNewID must be present in the bound list; setting SelectedValue to a value that is not
        ' in the list throws.
        If pNewID = "" Then
            Me.FSID.SelectedIndex = 0
        Else
            Me.FSID.SelectedValue = pNewID
        End If

        key(0) = Me.FSID.SelectedItem

        drSNFS = tbl.Rows.Find(key)

        ' The found row is used directly, so the selected schedule must exist in tbl.
        Me.TxtSFSName.Text = drSNFS.Item("FSName").ToString()

        sFSID = Me.FSID.SelectedValue

        Dim strSFSStatus As String
        strSFSStatus = drSNFS.Item("Status").ToString()

        If strSFSStatus = "Active" Then
            Me.SFSStatus.SelectedIndex = 0
        Else
            Me.SFSStatus.SelectedIndex = 1
        End If

        ' The sort column comes from the user's GRIDSORTFIELD_SFS setting and falls back to
        ' EmployeeID.
        SFSgridsort = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GRIDSORTFIELD_SFS", "EmployeeID", True, Session("gs_UserID").ToUpper)

        ' Single quotes in the ID are doubled before it is put in the literal, so O'Brien becomes
        ' O''Brien.
        sSQLSFSDT = "Select FScounter,EmployeeID,EGID,ActivityID,AGID,FSBillRate,FSCostRate,FSOTMulti,FSDirectMulti,FSBRMarkup,FSMinHours,FSMemo,classification,PriorityNumber,Tax1_Rate,Tax2_Rate,Tax3_Rate from FeeScheduledetail where FSID='" & sFSID.Replace("'", "''") & "' " & SFSgridsort
        tblSFSDetail = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQLSFSDT, 0, 10, 0, True)

        Me.SFSGrid.DataSource = tblSFSDetail

        Me.SFSGrid.DataBind()

        ' The detail row count is kept in view state for later postbacks;
        ' FSID_SelectedIndexChanged updates it the same way.
        ViewState("gridItemCount") = tblSFSDetail.Rows.Count
        Return True

    End Function

    ''' <summary>
    ''' Rebinds FSID from the cached schedule table, or queries and caches it when the session has
    ''' none. It selects the first schedule and fills its name and status, but does not rebind the
    ''' detail grid.
    ''' </summary>
    Sub Refresh_SFSDT()

        Dim tbl As DataTable
        Dim col(1) As DataColumn
        Dim key(0) As Object
        Dim drSNFS As DataRow
        Dim sSQL As String
        Dim sFSID As String
        Dim strSFSStatus As String
        sSQL = "SELECT FSID,FSName,Status FROM FeeSchedule ;"

        If Session("FSTable") IsNot Nothing Then
            tbl = Session("FSTable")
        Else
            tbl = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 10, 0, True)
            Session("FSTable") = tbl
        End If

        ' An empty list shows the no-records state and, when adding is permitted, opens the add
        ' dialog before leaving.
        If tbl.Rows.Count = 0 Then
            fp_NoRecordsFound()
            If Session("SFS_AddNew") = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.ServiceFeeSchedule), _
                        "Open Window", _
                        "<script language=Javascript>" & _
                        "var Nwnd= window.open('../FeeSchedule/AddNewSFS.aspx','AddNew','status=0,top=300," & _
                        "left=250,toolbar=0,height=200,scrollbars=0,resizable=0, width=500');Nwnd.focus();</script>")

            End If
            Exit Sub
        Else
            col(0) = tbl.Columns("FSID")
            tbl.PrimaryKey = col
            Me.FSID.DataValueField = "FSID"
            Me.FSID.DataSource = tbl
            Me.FSID.DataBind()
            Me.FSID.SelectedIndex = 0 'Display the first Fee Schedule
            key(0) = Me.FSID.SelectedItem

            drSNFS = tbl.Rows.Find(key)
            Me.TxtSFSName.Text = drSNFS.Item("FSName").ToString()

            sFSID = Me.FSID.SelectedValue

            strSFSStatus = drSNFS.Item("Status").ToString()

            If strSFSStatus = "Active" Then
                Me.SFSStatus.SelectedIndex = 0
            Else
                Me.SFSStatus.SelectedIndex = 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' On a schedule change, the name and status are read straight from the database rather than
    ''' from the cached table. The detail grid is then rebound and its row count stored before the
    ''' assignment and reset helpers run.
    ''' </summary>
    Private Sub FSID_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles FSID.SelectedIndexChanged

        Dim col(1) As DataColumn
        Dim key(0) As Object
        Dim drSNFS As DataRow = Nothing
        Dim tbl As DataTable = Nothing
        Dim sFSID As String
        Dim SFSgridsort As String
        Dim sSQLSFSDT As String
        Dim tblSFSDetail As DataTable

        Me.TxtSFSName.Text = gf_ExecuteQueryScalar("SELECT FSName FROM FeeSchedule where FSID='" & Me.FSID.SelectedValue.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))

        sFSID = Me.FSID.SelectedValue

        ' The stored Status text must match an item value in SFSStatus, or setting SelectedValue
        ' throws.
        Me.SFSStatus.SelectedValue = gf_ExecuteQueryScalar("SELECT Status from FeeSchedule where FSID='" & Me.FSID.SelectedValue.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))

        SFSgridsort = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GRIDSORTFIELD_SFS", "EmployeeID", True, Session("gs_UserID").ToUpper)

        sSQLSFSDT = "Select FSCounter,EmployeeID,EGID,ActivityID,AGID,FSBillRate,FSCostRate,FSOTMulti,FSDirectMulti,FSBRMarkup,FSMinHours,FSMemo,classification,Tax1_Rate,Tax2_Rate,Tax3_Rate,PriorityNumber FROM FeeScheduledetail WHERE FSID='" & sFSID.Replace("'", "''") & "'" & SFSgridsort
        tblSFSDetail = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQLSFSDT, 0, 10, 0, True)
        Me.SFSGrid.DataSource = tblSFSDetail
        Me.SFSGrid.DataBind()


        ViewState("gridItemCount") = tblSFSDetail.Rows.Count

        Me.Assignvals()
        Me.fp_CheckifSFSAssigned()

        ' Switching schedules clears the deleted flag left over from the previous schedule.
        Session("SFSDeleted") = False

        fp_Reset_Add_Edit_Record_Controls()
        fp_FillEmployeeActivityDropDDS()

    End Sub


    ''' <summary>
    ''' Does the same as the grid's AddSFSDetailRow command: shows the edit panel, starts a new
    ''' record and hides the grid.
    ''' </summary>
    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        PanelAdEditSFSdetail.Visible = True
        fp_NewRecord()
        HideControls("Hide Grid")

    End Sub

    Protected Sub SFSGrid_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles SFSGrid.DeleteCommand
        ' Cell 12 holds the detail row identifier; ItemDataBound tests the same cell to decide
        ' whether a row can be deleted.
        fp_DeleteRecord(e.Item.Cells(12).Text.Trim())
        HideControls("Hide Edit Panel")
    End Sub

    ''' <summary>
    ''' Columns 5 and 7 get the Rate number format. These indexes must follow the grid's column
    ''' order, so adding or moving a column shifts them.
    ''' </summary>
    Private Sub SFSGrid_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles SFSGrid.Init
        Dim DCArr() As Object
        Dim formatArr() As Object
        ReDim DCArr(1)
        ReDim formatArr(1)

        DCArr(0) = SFSGrid.Columns.Item(5) 'numeric field for the 'Rate' column
        DCArr(1) = SFSGrid.Columns.Item(7)
        formatArr(0) = "Rate" 'sets the format for the Rate column
        formatArr(1) = "Rate"
        gf_ApplyDecimalFormatterToGridColumn(DCArr, formatArr, False) 'Applies the format to the web grid column
    End Sub

    ''' <summary>
    ''' Returns the employee rate table for the session. For users other than SUPERVISOR when
    ''' security is on, cost columns come back as 0 unless setting 15 is granted and setting 26 is
    ''' not. The result is cached, so the query chosen on the first call is reused for the rest of
    ''' the session.
    ''' </summary>
    Private Function ff_GetEmployeeSessionTable() As DataTable
        Dim tbl As DataTable
        Dim sSQL As String = ""
        ' The user ID is compared in upper case, so "supervisor" in any case counts as the
        ' supervisor.
        If (Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR") And (Session("gb_SecurityOn") = True) Then
            If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.TimeEntry, 15) Then
                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.TimeEntry, 26) Then
                    '40540 - get only BillRate
                    sSQL = "SELECT EmployeeID,EmpBillRate,0 AS EmpCostRate,0 as CostRatewithOHF FROM Employee ORDER By EmployeeID;"
                Else
                    sSQL = "SELECT EmployeeID,EmpBillRate,EmpCostRate,EmpCostRate*OverheadFactor AS CostRatewithOHF FROM Employee ORDER By EmployeeID;"
                End If
            Else
                '40540 - change to return only BillRate column
                sSQL = "SELECT EmployeeID,EmpBillRate,0 AS EmpCostRate,0 as CostRatewithOHF FROM Employee ORDER By EmployeeID;"
            End If
        Else
            sSQL = "SELECT EmployeeID,EmpBillRate,EmpCostRate,EmpCostRate*OverheadFactor AS CostRatewithOHF FROM Employee ORDER By EmployeeID;"
        End If

        If Session("FSEmp_Table") IsNot Nothing Then
            tbl = Session("FSEmp_Table")
        Else
            tbl = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL, 0, 1000, CInt(HttpContext.Current.Session("MaximumRecords")), True)
            Session("FSEmp_Table") = tbl
        End If


        Return tbl

    End Function

#End Region

    ''' <summary>
    ''' Only the AddSFSDetailRow argument is handled; other commands fall through with no effect.
    ''' </summary>
    Private Sub SFSGrid_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles SFSGrid.ItemCommand
        If e.CommandArgument = "AddSFSDetailRow" Then
            PanelAdEditSFSdetail.Visible = True
            fp_NewRecord()
            HideControls("Hide Grid")
        End If

    End Sub

    ''' <summary>
    ''' Sets up each row's delete button and the footer add link while the grid binds.
    ''' </summary>
    Protected Sub SFSGrid_ItemDataBound(sender As System.Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles SFSGrid.ItemDataBound
        If (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.EditItem) Or (e.Item.ItemType = ListItemType.SelectedItem) Or (e.Item.ItemType = ListItemType.AlternatingItem) Then
            'If e.item is a data row add the JavaScript Confirm function against its delete control ' 
            If e.Item.Cells(12).Text.Replace("&nbsp;", "").Trim <> "" Then
                ' The DataGrid renders an empty cell as "&nbsp;", so that is stripped before
                ' testing. Rows with no identifier, such as the blank row added when a filter
                ' matches nothing, get their delete button disabled instead of a confirm prompt.
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the selected record?');")
            Else
                ' A row with no identifier in cell 12 cannot be deleted, so its button is disabled
                ' rather than given a confirm prompt.
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Enabled = False
            End If


            'added for security override option

            If Not Session("SFS_AllowSFSRowDelete") Then
                ' This check runs after the identifier check, so a missing row-delete permission
                ' disables the button even on rows that have an identifier.
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).ToolTip = "Delete is disabled due to security reason"
            End If
        End If

        ' The footer's add link follows the SFS_AddNew permission, and a tooltip explains why it
        ' is disabled.
        If e.Item.ItemType = ListItemType.Footer Then
            If Session("SFS_AddNew") = True Then
                CType(e.Item.FindControl("lnkNew"), LinkButton).Enabled = True

            Else
                CType(e.Item.FindControl("lnkNew"), LinkButton).Enabled = False
                CType(e.Item.FindControl("lnkNew"), LinkButton).ToolTip = "Add is disabled due to security reason"
            End If
        End If

    End Sub

#End Region

End Class
