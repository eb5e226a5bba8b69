Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Collections
Imports System.Web.Security
Imports System.Globalization

Partial Class Vendor_Vendor
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared working table for the current request. Whichever method last loaded grid rows or
    ''' vendor groups fills it, and fp_DeleteVendor reads it back when it rebuilds the ID hashtable
    ''' after a delete.
    ''' </summary>
    Dim f_dt As New DataTable
    ''' <summary>
    ''' Row cap read from MAX_RECORDS by fp_GetEmployeeSettings, with Session("MaximumRecords") as
    ''' the fallback. Only fp_PopulateVendorGrid passes this field; paging, sorting and delete
    ''' refreshes pass the session value directly.
    ''' </summary>
    Dim fs_MaxRecords As Integer

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' A session ID that differs from the value kept in Session("ID") means the session was
        ' replaced or expired; the message is written and Response.End stops the request, so
        ' nothing below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Module-level gate: a False flag ends the request before any grid or settings work. The
        ' per-action rights are evaluated later, in fp_GetVendorSecurity.
        If (Session("MainSecurity_Vendor") = False) Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Page)

        ' First-load setup only. On postbacks the controls keep their posted values and view
        ' state, and only the lines after this block run.
        If Not IsPostBack Then
            gp_FillNumofGridRowsDropdown(ddRows)
            ' EmpMode starts empty on each first load; row selection, New and cancel later set it
            ' to Edit or New.
            Session("EmpMode") = ""
            ' Must run before fp_ImplementVendorSecurity and fp_ControlAttributes, which read the
            ' Allow* session flags this call sets. It can also end the request when read access is
            ' denied.
            fp_GetVendorSecurity(Session("gs_UserID").ToString)
            fp_ImplementVendorSecurity()
            fp_ControlAttributes()
            fp_GetVendorGroups()

            ' Only the direction is reset here; Session("fs_EmpLastSortField") keeps whatever
            ' value it already had.
            Session("fs_EmpLastSortOrder") = "ASC"
            fp_GetVendorCustomLabel()

            ' Appending "" turns a missing session value into an empty string, so the grid header
            ' and batch link keep their markup text unless a custom vendor label exists.
            If Session("VNDRCustonLabel") & "" <> "" Then
                gridEmp.Columns(1).HeaderText = Session("VNDRCustonLabel") & " ID:"
                lnkChange.Text = Session("VNDRCustonLabel") & " " & "Change"
            End If

            ' Order matters. fp_GetEmployeeSettings sets the row count and the active-only box
            ' from their own settings, then fp_GetLastUserInfo overwrites both from the combined
            ' Vendor_DisplaySettings value when one was saved.
            fp_GetEmployeeSettings()
            fp_GetLastUserInfo()
            ' A CurrentPageNo parameter marks a return from the edit page. The query stored in
            ' Session("fs_EmpsSQL") is rerun for that page so the earlier sort and filter survive,
            ' and the grid reselects the row given by rowIndex.
            If Request.Params("CurrentPageNo") <> "" Then
                f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_EmpsSQL"), CType(Request.Params("CurrentPageNo"), Short), ddRows.SelectedValue, Session("MaximumRecords"), False)
                fp_RefreshGrid(f_dt, False, Request.Params("CurrentPageNo"), False)
            Else
                ' gridEmp.CurrentPageIndex is 0 on a first load, so this opens the first page with
                ' a freshly built query.
                fp_PopulateVendorGrid(gridEmp.CurrentPageIndex)
            End If
            gp_MessageAlert(5, Page, False)
        End If

        ' Enable the New link button based on permissions
        lnkNew.Enabled = Session("AllowAddNew_Vendor")
        ' Runs on every request. The If treats the Short as a Boolean, so any nonzero setting is
        ' kept and zero falls back to 2: a setting of 4 gives 4, and a setting of 0 gives 2.
        Dim lnd_Decimal_Places As Short = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_MISC_DECIMAL_PLACES", "2", False, "")
        If lnd_Decimal_Places Then
            Session("Decimal_Places") = lnd_Decimal_Places
        Else
            Session("Decimal_Places") = 2
        End If
        ' Both run on every request, postbacks included, so the manager list is reloaded and the
        ' current row count and active-only state are written back each time.
        fp_FillList()
        fp_SaveDisplaySettings()

    End Sub
    ''' <summary>
    ''' Saves the row-count index and the active-only flag as one per-user string under
    ''' Vendor_DisplaySettings, which fp_GetLastUserInfo splits on " .| ". CType of a Boolean to
    ''' Integer yields -1 for True, so index 2 with the box checked is stored as "2 .| -1". Any
    ''' failure is swallowed, so a settings write never breaks the page.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Try
            Dim ls_DispSettings As String = ""
            Dim ls_UserID As String
            ls_UserID = Session("gs_UserID").ToUpper
            ls_DispSettings = ""

            ls_DispSettings = Me.ddRows.SelectedIndex
            ls_DispSettings &= " .| " & CType(Me.chk_Status.Checked, Integer)

            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "Vendor_DisplaySettings", ls_DispSettings, True, ls_UserID)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reverses fp_SaveDisplaySettings. Under On Error Resume Next each failing statement is
    ''' skipped. With no saved value, the default "Search Item..." splits into one element, the
    ''' index assignment fails and element 1 is out of range, so both controls keep what
    ''' fp_GetEmployeeSettings set. A saved "2 .| -1" selects index 2 and, since CBool("-1") is
    ''' True, checks the box.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()

        ' this function gets saved user layout settings
        ' like active records, number of rows and position
        On Error Resume Next

        Dim ls_ItemsData As String
        Dim lsly_ItemGrid() As String
        Dim ls_UserID As String = UCase(Session("gs_UserID"))


        ls_ItemsData = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "Vendor_DisplaySettings", "Search Item...", True, ls_UserID)
        lsly_ItemGrid = Split(ls_ItemsData, " .| ")
        ' Split always returns at least one element, so this test passes even for the default
        ' string; only the On Error handling protects the two assignments.
        If UBound(lsly_ItemGrid) >= 0 Then
            ddRows.SelectedIndex = lsly_ItemGrid(0)
            chk_Status.Checked = CBool(lsly_ItemGrid(1))



        End If

    End Sub


    ''' <summary>
    ''' Builds the per-user Vendor rights as session flags. Every flag starts True, so with security
    ''' off all actions are allowed. With security on, a 0 in a mapped position turns a flag off.
    ''' Only positions 0 to 7, 10 to 12 and 15 of the 17-slot array are read.
    ''' </summary>
    Private Sub fp_GetVendorSecurity(ByVal UID As String)

        'Params:  -user ID

        Dim li_Count As Short, arr_Security(16) As Byte

        'For all other users not matching any specified groups
        Session("AllowRead_Vendor") = True
        Session("AllowUpdate_Vendor") = True
        Session("AllowDelete_Vendor") = True
        Session("AllowAddNew_Vendor") = True
        Session("AllowReadUpdateDel_For_Emp") = True
        Session("AllowGroupToUse_Vendor") = True
        Session("AllowGroupUpdate_Vendor") = True
        Session("AllowGroupDelete_Vendor") = True
        Session("AllowReminders_Vendor") = True
        Session("AllowReadRate_Vendor") = True
        Session("AllowReadUpdate_Vendor_whomIManage") = True
        Session("AllowAcsessVendorNotes") = True

        'Fill up the arr_Security() with 1's
        For li_Count = 0 To arr_Security.Length - 1
            ' The string "1" converts to Byte 1, so each slot defaults to allowed before the
            ' stored string is parsed.
            arr_Security(li_Count) = "1"
        Next

        If Session("gb_SecurityOn") = True Then
            'Get Security string from database
            Dim ls_Security As String

            ls_Security = gf_GetSecuritySettings(29, UID, CType(Session.Item("cnGlobal"), OleDbConnection), True, False)
            'For those users with 'ALL' checked,
            'provide them with a string of ALL's

            ls_Security = ls_Security.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")


            ' The Replace chain above fills empty slots between pipes with 1. It is repeated
            ' because String.Replace does not rescan its own output: "|||" becomes "|1||" after
            ' one pass and "|1|1|" after two. A leading pipe means the string is wrapped in pipes,
            ' and Mid from position 2 with length minus 2 drops the first and last characters, so
            ' "|1|1|0|" becomes "1|1|0".
            If Left(ls_Security, 1) = "|" Then
                ls_Security = Mid(ls_Security, 2, ls_Security.Length - 2)
            End If


            ' Reads every second character, which assumes one-character flags separated by single
            ' pipes. For "1|1|0", li_Count takes 0, 2 and 4, giving arr_Security(0)=1, (1)=1 and
            ' (2)=0.
            Try
                'Get the security settings in the sequence we are expecting it

                For li_Count = 0 To Len(Trim(ls_Security)) - 1 Step 2
                    ' Declared without an initializer inside the loop, li_Index keeps its value
                    ' across iterations in VB, so it counts 0, 1, 2... while li_Count steps by 2.
                    Dim li_Index As Short
                    Try
                        'For cases where the user may not have all the securities in the Database

                        arr_Security(li_Index) = CByte("1")
                    Catch
                    End Try
                    ' A character that is not a digit makes CByte throw, and the empty Catch
                    ' leaves the slot at 1. Once li_Index passes 16, both assignments throw and
                    ' are ignored, so any extra flags are dropped.
                    Try

                        arr_Security(li_Index) = CByte(ls_Security.Substring(li_Count, 1))

                    Catch
                    End Try
                    li_Index = li_Index + 1
                Next
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            End Try

            'Allow_Read' checking security
            If arr_Security(0) = 0 Then
                Session("AllowRead_Vendor") = False
            End If
            ' A user without read rights is stopped here, so the remaining flags are never
            ' evaluated for that user.
            If Session("AllowRead_Vendor") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            'Allow_Update' checking security
            If arr_Security(1) = 0 Then
                Session("AllowUpdate_Vendor") = False
            End If

            'Allow_Delete' checking security
            If arr_Security(2) = 0 Then
                Session("AllowDelete_Vendor") = False
            End If

            'Allow_AddNew' checking security
            If arr_Security(3) = 0 Then
                Session("AllowAddNew_Vendor") = False
            End If

            ' Clearing this flag makes fp_PopulateVendorGrid restrict the grid query to the row
            ' whose EmployeeID equals the signed-in user ID.
            If arr_Security(4) = 0 Then
                Session("AllowReadUpdateDel_For_Emp") = False
            End If

            'Allow_Client_Group_To_Use' checking security
            If arr_Security(5) = 0 Then
                Session("AllowGroupToUse_Vendor") = False
            End If

            'Allow_Client_Group_To_Update' checking security
            If arr_Security(6) = 0 Then
                Session("AllowGroupUpdate_Vendor") = False
            End If

            'Allow_Client_Group_To_Delete' checking security
            If arr_Security(7) = 0 Then
                Session("AllowGroupDelete_Vendor") = False
            End If

            'AllowReminders' checking security
            If arr_Security(10) = 0 Then
                Session("AllowReminders_Vendor") = False
            End If

            'Allow_Read_Rate' checking security
            If arr_Security(11) = 0 Then
                Session("AllowReadRate_Vendor") = False
            End If

            'Allow_ReadUpdate_Vendor_whomIManage' checking security
            If arr_Security(12) = 0 Then
                Session("AllowReadUpdate_Vendor_whomIManage") = False
            End If

            'Allow_ReadUpdate_Vendor notes' checking security
            If arr_Security(15) = 0 Then
                Session("AllowAcsessVendorNotes") = False
            End If

        End If

    End Sub
    ''' <summary>
    ''' Applies the add and group rights to the two links; Page_Load reapplies the add right on
    ''' every request.
    ''' </summary>
    Private Sub fp_ImplementVendorSecurity()
        lnkNew.Enabled = Session("AllowAddNew_Vendor")
        lnkGroup.Enabled = Session("AllowGroupToUse_Vendor")

    End Sub
    ''' <summary>
    ''' Reads the per-user sort, the global row cap, and the per-user active-only and row-count
    ''' settings. Stored sort text such as "EmpLName DESC", written by gridEmp_SortCommand, becomes
    ''' "ORDER BY EmpLName DESC"; the default gives "ORDER BY EmployeeID". The current dropdown
    ''' index is passed as the default for the row count.
    ''' </summary>
    Private Sub fp_GetEmployeeSettings()
        Session("fs_EmpOrderBy") = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_GRID_SORTFLD", "EmployeeID", True, Session("gs_UserID").ToUpper)
        fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")
        chk_Status.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_VENDOR", "0", True, Session("gs_UserID").ToUpper)
        ddRows.SelectedIndex = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_VENDOR", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)
    End Sub
    ''' <summary>
    ''' Sets default captions for twelve vendor custom fields and clears the five custom field
    ''' types, then overrides them from CustomLabel rows whose table is Vendor. Field names are
    ''' upper-cased, so matching ignores case; names that match no Case are skipped.
    ''' </summary>
    Private Sub fp_GetVendorCustomLabel()
        Dim ls_SQLstring As String
        Dim dr As IDataReader = Nothing
        Dim ls_CustomField As String
        Session("gs_Vendor_CusLabels_1") = "Custom 1"
        Session("gs_Vendor_CusLabels_2") = "Custom 2"
        Session("gs_Vendor_CusLabels_3") = "Custom 3"
        Session("gs_Vendor_CusLabels_4") = "Custom 4"
        Session("gs_Vendor_CusLabels_5") = "Custom 5"
        Session("gs_Vendor_CusLabels_6") = "Ded Amt 1"
        Session("gs_Vendor_CusLabels_7") = "Ded Amt 2"
        Session("gs_Vendor_CusLabels_8") = "Other Hours 1"
        Session("gs_Vendor_CusLabels_9") = "Other Hours 2"
        Session("gs_Vendor_CusLabels_10") = "State"
        Session("gs_Vendor_CusLabels_11") = "Zip"
        Session("gs_Vendor_CusLabels_12") = "Pension"
        Session("VenOther1Type") = ""
        Session("VenOther2Type") = ""
        Session("VenOther3Type") = ""
        Session("VenOther4Type") = ""
        Session("VenOther5Type") = ""

        ls_SQLstring = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Vendor'"

        Try
            dr = gf_ExecuteReader(ls_SQLstring, CType(Session("cnGlobal"), OleDbConnection))

            Do While dr.Read()
                ls_CustomField = CType(dr("cFieldName"), String).ToUpper
                Select Case ls_CustomField
                    Case "OTHER1"
                        ' A null caption keeps the default. The type is still taken, and appending
                        ' "" turns a null type into an empty string. Only OTHER1 to OTHER5 record
                        ' a type.
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_1") = dr("cFieldCaption")
                        End If
                        Session("VenOther1Type") = dr("cFieldType") & ""
                    Case "OTHER2"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_2") = dr("cFieldCaption")
                        End If
                        Session("VenOther2Type") = dr("cFieldType") & ""
                    Case "OTHER3"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_3") = dr("cFieldCaption")
                        End If
                        Session("VenOther3Type") = dr("cFieldType") & ""
                    Case "OTHER4"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_4") = dr("cFieldCaption")
                        End If
                        Session("VenOther4Type") = dr("cFieldType") & ""

                    Case "OTHER5"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_5") = dr("cFieldCaption")
                        End If
                        Session("VenOther5Type") = dr("cFieldType") & ""
                    Case "DEDUCT1AMT"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_6") = dr("cFieldCaption")
                        End If
                    Case "DEDUCT2AMT"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_7") = dr("cFieldCaption")
                        End If
                    Case "OTHERHRS1"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_8") = dr("cFieldCaption")
                        End If
                    Case "OTHERHRS2"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_9") = dr("cFieldCaption")
                        End If
                    Case "STATE LABEL"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_10") = dr("cFieldCaption")
                        End If
                    Case "ZIP LABEL"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_11") = dr("cFieldCaption")
                        End If
                    Case "PENSIONPERC"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_12") = dr("cFieldCaption")
                        End If
                End Select
            Loop

            ' The reader is closed here and again in Finally, so it is released on both the normal
            ' and the exception path.
            gp_CloseReader(dr)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(dr)
            ls_SQLstring = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Wires client-side handlers. The group and batch links open pop-up windows and return false,
    ''' so the click causes no postback. The batch change page receives the IDs gathered in the
    ''' hidSelectedRow hidden field by the SaveSelectedIds calls added in gridEmp_ItemDataBound.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/vendor_list.htm',false);return false;")
        lnkGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Vendor','Vendor','status=0,top=05,left=212,toolbar=0,height=690,scrollbars=0,resizable=0, width=960');Nwnd.focus();return false;")
        If Session("AllowUpdate_Vendor") = True Then
            lnkChange.Enabled = True
            lnkChange.Attributes.Add("onclick", "javascript:OpenBatchScreen('../Vendor/VendorBatchChange.aspx?VIDs=' + document.getElementById('hidSelectedRow').value,'VendorBatchChange',960,700,1); document.getElementById('pnlOptions').style='none';  return false;")
        Else
            lnkChange.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the vendor grid from scratch: it counts matching rows for custom paging, builds the
    ''' select and full query and stores them in session, then fetches the requested page and
    ''' rebinds it. Vendors are Employee rows with IsSub = -1, and with the active-only box checked
    ''' only rows with Status 'Active' count. PageNumber set to Nothing on an Integer means 0, so
    ''' omitting it and passing 0 both open the first page.
    ''' </summary>
    Private Sub fp_PopulateVendorGrid(Optional ByVal PageNumber As Integer = Nothing)
        Dim li_TotRec As Integer
        Dim ls_Filter As String

        If PageNumber = Nothing Then
            gridEmp.CurrentPageIndex = 0
        Else
            gridEmp.CurrentPageIndex = PageNumber
        End If

        gridEmp.PageSize = ddRows.SelectedValue

        'Record Count Maintenance

        Dim ls_SQLStringCount As String

        If Me.chk_Status.Checked Then
            ls_SQLStringCount = "SELECT COUNT(EmployeeID) FROM Employee WHERE IsSub =-1 AND Status='Active'"
        Else
            ls_SQLStringCount = "SELECT COUNT(EmployeeID) FROM Employee WHERE IsSub =-1"
        End If

        Try
            ' A SearchString query parameter is added as a WHERE condition by the search helper.
            ' It is applied to both the count and the row query, so the page count matches the
            ' rows shown.
            ls_Filter = IIf(Request.QueryString("SearchString") Is Nothing, String.Empty, Request.QueryString("SearchString"))

            If ls_Filter <> String.Empty Then
                Dim lo_Search As New clsSearch.WSSearch(clsSearch.enModule.Vendor)
                ls_SQLStringCount = lo_Search.AddWhereClause(ls_SQLStringCount, ls_Filter, True)
            End If

            ' The count is requested as a Double and stored in an Integer.
            li_TotRec = gf_ExecuteQueryScalar(ls_SQLStringCount, CType(Session("cnGlobal"), OleDbConnection), "Double")

            ' A zero count is raised to 1, so the grid always has a virtual item count to page
            ' over, even when no vendor matches.
            If li_TotRec = 0 Then
                li_TotRec = 1
            End If


            gridEmp.VirtualItemCount = li_TotRec
            ' Stored so fp_RefreshGrid can restore the page count when it binds a table fetched
            ' elsewhere without recounting.
            Session("VendorVirtualCount") = li_TotRec
            gridEmp.Visible = True
            'Row Count Maintenance Ends here


            Dim ls_EmpOrderBy As String
            Dim ls_SQLstring As String
            Dim ls_QueryString As String

            ' Without the read/update/delete-all right, the grid shows only the user's own row.
            ' Apostrophes in the user ID are doubled so the ID stays inside the SQL literal.
            If Session("AllowReadUpdateDel_For_Emp") = False Then
                ls_SQLstring = "SELECT Employee.EmployeeID,Employee.EmpCompany,Employee.EmpFName,Employee.EmpLName,Employee.EmpTitle,Employee.Status FROM Employee WHERE Employee.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND IsSub = -1 "
            Else
                ls_SQLstring = "SELECT Employee.EmployeeID,Employee.EmpCompany,Employee.EmpFName,Employee.EmpLName,Employee.EmpTitle,Employee.Status FROM Employee WHERE IsSub =-1 "
                If chk_Status.Checked Then
                    ls_SQLstring = "SELECT Employee.EmployeeID,Employee.EmpCompany,Employee.EmpFName,Employee.EmpLName,Employee.EmpTitle,Employee.Status FROM Employee WHERE IsSub=-1 AND Status = 'Active' "
                End If


            End If

            ' The select is saved before the search clause is added. gridEmp_SortCommand rebuilds
            ' the query from this value, Session("fs_EmpWhere") and the new order.
            Session("fs_EmpSelect") = ls_SQLstring

            ls_Filter = IIf(Request.QueryString("SearchString") Is Nothing, String.Empty, Request.QueryString("SearchString"))

            If ls_Filter <> String.Empty Then
                Dim lo_Search As New clsSearch.WSSearch(clsSearch.enModule.Vendor)
                ls_SQLstring = lo_Search.AddWhereClause(ls_SQLstring, ls_Filter, True)
            End If

            'If "order by" is "" then assign default order by clause
            If Session("fs_EmpOrderBy") <> "" Then
                ls_EmpOrderBy = Session("fs_EmpOrderBy")
            Else
                ls_EmpOrderBy = " ORDER BY LastUpdated DESC"
            End If

            ls_QueryString = ls_SQLstring & ls_EmpOrderBy & ";"
            ' Paging, sorting, delete refreshes and returns from the edit page all reuse this
            ' stored text, so it must be complete, order and semicolon included.
            Session("fs_EmpsSQL") = ls_QueryString


            f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_EmpsSQL"), PageNumber, ddRows.SelectedValue, fs_MaxRecords, True)


            ' Goes through fp_BindGrid rather than gp_BindGrid so the session ID hashtable matches
            ' the rows now shown.
            fp_BindGrid(CType(gridEmp, DataGrid), CType(f_dt, DataTable))
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ls_SQLStringCount = Nothing
            ls_Filter = Nothing
            li_TotRec = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Rebinds an already fetched table without rebuilding the query. pGetAll True hands off to
    ''' fp_PopulateVendorGrid, a page index of -1 does nothing, and 0 means use CurrentPageNo from
    ''' the request when present. With pSkipRowIndexing False, a rowIndex request parameter
    ''' reselects the returned row.
    ''' </summary>
    Private Sub fp_RefreshGrid(ByVal pDataTable As DataTable _
                            , Optional ByVal pGetAll As Boolean = False _
                            , Optional ByVal pCurrentPageIndex As Integer = 0 _
                            , Optional ByVal pSkipRowIndexing As Boolean = True)

        If pGetAll = True Then
            'To get everything, generally used "refresh link"
            fp_PopulateVendorGrid(gridEmp.CurrentPageIndex)
        Else
            If Not pCurrentPageIndex = -1 Then

                ' The table passed in holds only one page, so the total saved by
                ' fp_PopulateVendorGrid is restored for the pager.
                gridEmp.VirtualItemCount = Session("VendorVirtualCount")
                If pCurrentPageIndex = 0 Then
                    If Request.Params("CurrentPageNo") <> "" Then
                        gridEmp.CurrentPageIndex = Request.Params("CurrentPageNo")
                    Else
                        gridEmp.CurrentPageIndex = pCurrentPageIndex
                    End If
                Else
                    gridEmp.CurrentPageIndex = pCurrentPageIndex
                End If

                gridEmp.PageSize = ddRows.SelectedValue
                gp_BindGrid(gridEmp, pDataTable)

                If pSkipRowIndexing = False Then
                    If Request.Params("rowIndex") <> "" Then
                        ViewState("rowIndex") = Request.Params("rowIndex")
                        ' When the edited vendor came back with a status other than Active while
                        ' only active rows are shown, its row is no longer listed, so nothing is
                        ' selected.
                        If (Request.Params("Status") <> "Active") And chk_Status.Checked = True Then
                            gridEmp.SelectedIndex = -1
                        Else
                            ' A rowIndex at or beyond the page size is treated as absolute and
                            ' converted to a position on the page: page size 10, page index 2 and
                            ' rowIndex 23 give 23 - 20 = 3. Smaller values are used unchanged.
                            If CInt(ViewState("rowIndex")) >= gridEmp.PageSize Then
                                gridEmp.SelectedIndex = CInt(ViewState("rowIndex")) - (gridEmp.CurrentPageIndex * gridEmp.PageSize)
                            Else
                                gridEmp.SelectedIndex = ViewState("rowIndex")
                            End If
                        End If

                    End If
                End If
            End If

        End If

    End Sub
    Private Sub fp_BindGrid(ByVal gridEmp As DataGrid, ByVal pDT As DataTable)

        gp_BindGrid(gridEmp, pDT)
        fp_CopyVenIDToHashtable(pDT)

    End Sub
    ''' <summary>
    ''' Maps row positions on the bound page to vendor IDs under the keys VenID0, VenID1 and so on,
    ''' replacing the previous session table. Rows with an empty ID are skipped but still use up a
    ''' number, so keys can have gaps: for rows "A", "" and "C" the keys are VenID0 and VenID2.
    ''' </summary>
    Private Sub fp_CopyVenIDToHashtable(ByVal pdt As DataTable)
        Dim li_Count As Integer
        Dim shfNavigation As Hashtable

        shfNavigation = New Hashtable()
        For li_Count = 0 To pdt.Rows.Count - 1
            If pdt.Rows(li_Count).Item("EmployeeID") & "" <> "" Then
                shfNavigation.Add("" & "VenID" & li_Count & "", pdt.Rows(li_Count).Item("EmployeeID"))
            End If
        Next
        'Loading Hash table in Session
        Session("hashtableVenID") = shfNavigation
    End Sub

    Protected Sub gridEmp_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridEmp.DeleteCommand
        ' Cell 1 holds the vendor ID. It is kept in session because fp_DeleteVendor and the
        ' helpers it calls read the ID from there.
        Session("txtEmpID") = e.Item.Cells(1).Text
        fp_DeleteVendor()
    End Sub

    ''' <summary>
    ''' Decorates each bound row. The ID cell opens the edit page, inactive rows are greyed and
    ''' italic, the delete link gets a confirmation and is disabled without delete rights, and the
    ''' row itself feeds the client-side multi-select.
    ''' </summary>
    Protected Sub gridEmp_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridEmp.ItemDataBound
        Dim deleteButton As LinkButton

        If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem) Then
            ' An empty grid cell renders as &nbsp;, so that text is stripped before testing
            ' whether the row has an ID.
            If e.Item.Cells(1).Text.Replace("&nbsp;", "").Trim() <> "" Then
                ' RowIndexForSelection is the one-based absolute row number: page size 10, page
                ' index 2 and item 3 give 10 * 2 + 3 + 1 = 24. The ID is URL-encoded so characters
                ' such as & or spaces survive in the query string.
                e.Item.Cells(1).Attributes.Add("onclick", "javascript:window.location.href='VendorEdit.aspx?EmployeeID=" & IIf(IsDBNull(e.Item.Cells(1).Text), "", Server.UrlEncode(e.Item.Cells(1).Text)) &
                                               "&CurrentPageNo=" & gridEmp.CurrentPageIndex & "&pRowindex=" & e.Item.ItemIndex & "&RowIndexForSelection=" & gridEmp.PageSize * gridEmp.CurrentPageIndex + e.Item.ItemIndex + 1 & "' ")
                e.Item.Cells(1).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                e.Item.Cells(1).ToolTip = "Edit Item"
            Else
                e.Item.Cells(1).Attributes.Remove("onclick")
                e.Item.Cells(1).Attributes.Remove("onMouseOver")
                e.Item.Cells(1).ToolTip = ""
            End If
        End If

        ' Tested for every item type. Cell 5 is the Status column, and the comparison ignores
        ' case.
        If e.Item.Cells(5).Text.ToUpper = "INACTIVE" Then
            e.Item.ToolTip = "Inactive"
            e.Item.ForeColor = System.Drawing.Color.FromArgb(0, 128, 128, 128)
            e.Item.Font.Italic = True
        End If
        If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem) Then
            ' Each data row's template must hold a LinkButton named imgDeleteButton. The confirm
            ' returns false when the user cancels, which stops the delete postback.
            deleteButton = e.Item.FindControl("imgDeleteButton")
            deleteButton.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current record?');")
            'Security Check for Delete
            If Not Session("AllowDelete_Vendor") Then
                deleteButton.Enabled = False
                deleteButton.ToolTip = "Delete disabled due to security reason"
            End If
            If e.Item.Cells(1).Text.Replace("&nbsp;", "").Trim() <> "" Then
                ' The ID text is HTML-decoded back to its raw form and then escaped for a
                ' JavaScript string, so quotes or apostrophes in an ID cannot break the script.
                ' The last argument tells SaveSelectedIds whether the call came from a hover
                ' (true) or a click (false).
                e.Item.Attributes.Add("onclick", "javascript:SaveSelectedIds('" & CType(e.Item.FindControl("imgDeleteButton"), LinkButton).ClientID & "','" & HttpUtility.JavaScriptStringEncode(Server.HtmlDecode(e.Item.Cells(1).Text)) & "',event,false);")
                e.Item.Attributes.Add("onmouseover", "javascript:SaveSelectedIds('" & CType(e.Item.FindControl("imgDeleteButton"), LinkButton).ClientID & "','" & HttpUtility.JavaScriptStringEncode(Server.HtmlDecode(e.Item.Cells(1).Text)) & "',event,true);")
                e.Item.Style("cursor") = "hand"
                e.Item.ToolTip = "Click to select multiple rows or use CTRL+hover to select rows in a sequence"
            Else
                e.Item.Attributes.Remove("onclick")
                e.Item.Attributes.Remove("onMouseOver")
                e.Item.ToolTip = ""
            End If
        End If

    End Sub
    ''' <summary>
    ''' Selecting a row loads that vendor into the session edit state. The reset sets mode New, then
    ''' the flood reads the record and switches to Edit when it exists.
    ''' </summary>
    Private Sub gridEmp_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridEmp.SelectedIndexChanged
        lnkNew.Enabled = Session("AllowAddNew_Vendor")
        'Fill the boxes as line item is selected
        Session("txtEmpID") = gridEmp.SelectedItem.Cells(1).Text
        Dim ls_EmployeeID As String
        ls_EmployeeID = gridEmp.SelectedItem.Cells(1).Text

        fp_ProcessSessionVariables(pDoFlood:=True, pID:=ls_EmployeeID, pDoReset:=True)
        Session("EmpMode") = "Edit"
    End Sub
    ''' <summary>
    ''' Resets and/or loads the session edit state. pDoReset sets mode New and clears the security
    ''' choice. pDoFlood stores pID and, for a non-empty ID, reads the Employee row and sets mode
    ''' Edit along with its ID and first name. An ID with no matching row leaves the mode as it was.
    ''' </summary>
    Private Sub fp_ProcessSessionVariables(ByVal pDoReset As Boolean _
                                        , Optional ByVal pDoFlood As Boolean = False _
                                        , Optional ByVal pID As String = "")

        If pDoReset Then
            Session("EmpMode") = "New"
            Session("ddEmpSecurity") = ""
        End If

        If pDoFlood Then
            Dim dr As IDataReader = Nothing
            Session("txtEmpID") = pID
            ' An empty ID clears txtEmpID without querying.
            If pID <> "" Then
                Dim ls_SQLString As String = "SELECT * FROM Employee WHERE EmployeeID = '" & Replace(pID, "'", "''") & "';"
                Try
                    dr = gf_ExecuteReader(ls_SQLString, CType(Session("cnGlobal"), OleDbConnection))
                    If dr.Read Then
                        Session("EmpMode") = "Edit"
                        Session("txtVenID") = dr("EmployeeID") & ""
                        Session("txtVenFName") = dr("EmpFName") & ""

                    End If
                    gp_CloseReader(dr)

                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    gp_CloseReader(dr)
                    ls_SQLString = Nothing
                End Try
            End If
        End If

    End Sub
    ''' <summary>
    ''' Saves display settings, clears the edit-state session keys and registers a script that runs
    ''' LogoutNavigator in the browser. Errors after the save are ignored under On Error Resume
    ''' Next.
    ''' </summary>
    Private Sub fp_NavigateToHome()

        fp_SaveDisplaySettings()
        On Error Resume Next
        f_dt = Nothing
        fp_KillSessionVariables()
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub
    ''' <summary>
    ''' Drops the employee form's session keys, the employee custom labels and the edit mode, so the
    ''' next edit screen starts empty. Session.Remove ignores keys that are not present.
    ''' </summary>
    Private Sub fp_KillSessionVariables()

        Session.Remove("txtEmpID")
        Session.Remove("IsVendor")
        Session.Remove("txtEmpSS")
        Session.Remove("ddEmpName")
        Session.Remove("txtEmpFName")
        Session.Remove("txtEmpMI")
        Session.Remove("txtEmpLName")
        Session.Remove("ddEmpDep")
        Session.Remove("ddEmpTitle")
        Session.Remove("txtEmpStreet")
        Session.Remove("txtEmpstreet2")
        Session.Remove("txtEmpCity")
        Session.Remove("txtEmpState")
        Session.Remove("txtEmpZip")
        Session.Remove("txtEmpCountry")
        Session.Remove("txtEmpPhone")
        Session.Remove("txtMobNo")
        Session.Remove("txtEmpExt")
        Session.Remove("txtEmpFax")
        Session.Remove("txtEmpEmail")
        Session.Remove("txtEmpOther1")
        Session.Remove("txtEmpOther2")
        Session.Remove("ddEmpManager")
        Session.Remove("ddEmpStatus")
        Session.Remove("ddEmpSecurity")
        Session.Remove("chkEmpBQUser")
        Session.Remove("txtEmpMemo")
        Session.Remove("ddEmpRole")
        Session.Remove("ddSubmitTo")
        Session.Remove("txtEmpBR")
        Session.Remove("txtEmpBROT")
        Session.Remove("txtEmpCR")
        Session.Remove("txtEmpCROT")
        Session.Remove("txtOverHeadMult")
        Session.Remove("ddEmpPayPeriod")
        Session.Remove("txtEmpPayAmt")
        Session.Remove("chkEmpAutoDep")
        Session.Remove("txtEmpAccNo")
        Session.Remove("txtEmpBankRoute")
        Session.Remove("ddHireMonth")
        Session.Remove("ddHireDay")
        Session.Remove("ddHireYear")
        Session.Remove("ddRaiseMonth")
        Session.Remove("ddRaiseDay")
        Session.Remove("ddRaiseYear")
        Session.Remove("ddReleaseMonth")
        Session.Remove("ddReleaseDay")
        Session.Remove("ddReleaseYear")
        Session.Remove("txtEmpPensPerc")
        Session.Remove("txtEmpPensAmt")
        Session.Remove("txtEmpMedPens")
        Session.Remove("txtEmpMedAmt")
        Session.Remove("txtEmpDentalPens")
        Session.Remove("txtEmpDentalAmt")
        Session.Remove("txtEmpVisionPerc")
        Session.Remove("txtEmpVisionAmt")
        Session.Remove("txtEmpDeferPerc")
        Session.Remove("txtEmpDeferAmt")
        Session.Remove("txtEmpCafPerc")
        Session.Remove("txtEmpCafAmt")
        Session.Remove("txtEmpDedAmt1Perc")
        Session.Remove("txtEmpDedAmt1Amt")
        Session.Remove("txtEmpDedAmt2Perc")
        Session.Remove("txtEmpDedAmt2Amt")
        Session.Remove("txtEmpFedStatus")
        Session.Remove("txtEmpFedAllow")
        Session.Remove("txtEmpFedExtra")
        Session.Remove("chkEmpDeffered")
        Session.Remove("chkEmpFuta")
        Session.Remove("chkEmpIncTax")
        Session.Remove("chkEmpMEdicare")
        Session.Remove("chkEmpSocSec")
        Session.Remove("chkEmpPension")
        Session.Remove("txtEmpStateStatus")
        Session.Remove("txtEmpStateAllow")
        Session.Remove("txtEmpStateExtra")
        Session.Remove("txtEmpStateDI")
        Session.Remove("txtStateUnemp")
        Session.Remove("txtEmpStateW2")
        Session.Remove("txtStateWith")
        Session.Remove("txtEmpLocalStatus")
        Session.Remove("txtEmpLocalAllow")
        Session.Remove("txtEmpLocalW2")
        Session.Remove("txtEmpStateDis")
        Session.Remove("txtEmpStateUnemp")
        Session.Remove("txtEmpStateWith")
        Session.Remove("txtEmpStateMisc")
        Session.Remove("txtEmpDetFName")
        Session.Remove("txtempRelation")
        Session.Remove("txtEmpPh")
        Session.Remove("txtEmpVacc")
        Session.Remove("txtEmpHol")
        Session.Remove("txtEmpSick")
        Session.Remove("txtEmpOthHour1")
        Session.Remove("txtEmpOthHour2")
        Session.Remove("txtEmpPerDay")
        Session.Remove("txtEmpPerWeek")
        Session.Remove("chkEmpAutoOvertime")
        Session.Remove("chkEmpDate")
        Session.Remove("ddRemindMonth")
        Session.Remove("ddRemindDay")
        Session.Remove("ddRemindYear")
        Session.Remove("ddNxtRemindMonth")
        Session.Remove("ddNxtRemindDay")
        Session.Remove("ddNxtRemindYearh")
        Session.Remove("chkEmpRemind")
        Session.Remove("txtEmpRemindMess")
        Session.Remove("txtEmpOther3")
        Session.Remove("txtEmpOther4")
        Session.Remove("txtEmpOther5")
        Session.Remove("EmpMode")
        Session.Remove("txtCTHrs")
        Session.Remove("ddCTFreq")
        Session.Remove("gs_Employee_CusLabels_1")
        Session.Remove("gs_Employee_CusLabels_2")
        Session.Remove("gs_Employee_CusLabels_3")
        Session.Remove("gs_Employee_CusLabels_4")
        Session.Remove("gs_Employee_CusLabels_5")
        Session.Remove("gs_Employee_CusLabels_6")
        Session.Remove("gs_Employee_CusLabels_7")
        Session.Remove("gs_Employee_CusLabels_8")
        Session.Remove("gs_Employee_CusLabels_9")
        Session.Remove("gs_Employee_CusLabels_10")
        Session.Remove("gs_Employee_CusLabels_11")
        Session.Remove("gs_Employee_CusLabels_12")
        Session.Remove("AllowReadUpdateDeleteAll_Emp")

    End Sub
    ''' <summary>
    ''' Returns the page to a no-selection state: it reloads the first page, resets the edit state
    ''' and clears the current ID.
    ''' </summary>
    Public Sub fp_CancelCP()

        ' Cancel edit process of the page
        ' enable the new link button
        lnkNew.Enabled = Session("AllowAddNew_Vendor")
        fp_PopulateVendorGrid()
        fp_ProcessSessionVariables(pDoReset:=True)
        Session("EmpMode") = "New"
        Session("txtEmpID") = ""
    End Sub

    ''' <summary>
    ''' Settings are saved before Response.Redirect, which ends the request. The edit page then
    ''' opens with mode New and an empty ID.
    ''' </summary>
    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkNew.Click
        fp_SaveDisplaySettings()
        fp_ClickNew()
        lnkNew.Enabled = False
        Response.Redirect("VendorEdit.aspx")
    End Sub
    Private Sub fp_ClickNew()
        fp_CancelCP()
        fp_ProcessSessionVariables(pDoReset:=True)
        Session("EmpMode") = "New"
        Session("txtEmpID") = ""
    End Sub
    ''' <summary>
    ''' Deletes the vendor whose ID is in Session("txtEmpID"). It refuses when the ID appears in
    ''' VendorBill or PurchaseOrder, when the vendor manages a client or project, or, in HOST mode,
    ''' when it is the owner's own account or has an online account ID. The web user, security and
    ''' group rows are deleted only after the Employee row is removed, so a failed main delete
    ''' leaves everything in place.
    ''' </summary>
    Private Sub fp_DeleteVendor()
        Dim li_RetVal As Short = 0
        Dim ls_Sql As String = ""
        Dim ls_SQLstring As String = String.Empty
        ls_SQLstring = "SELECT VendorID FROM VendorBill WHERE VendorID = '" & Session("txtEmpID").ToString.Trim.Replace("'", "''") & "';"
        ' A non-empty scalar means at least one bill references this vendor. The alert suggests
        ' marking the vendor inactive, and the method stops before any delete.
        If gf_ExecuteQueryScalar(ls_SQLstring, CType(Session("cnGlobal"), OleDbConnection)) <> "" Then

            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','The Vendor is currently associated with Vendor Bills.It is recommended that you make this vendor as Inactive instead of deleting the record.'); </script>")
            Exit Sub
        End If

        ls_SQLstring = "SELECT VendorID FROM PurchaseOrder WHERE VendorID = '" & Session("txtEmpID").ToString.Trim.Replace("'", "''") & "';"
        If gf_ExecuteQueryScalar(ls_SQLstring, CType(Session("cnGlobal"), OleDbConnection)) <> "" Then

            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','The Vendor is currently associated with purchase Order.It is recommended that you make this vendor as Inactive instead of deleting the record.'); </script>")
            Exit Sub
        End If

        Try
            '  Check for Errors....


            If lf_IsEmpManager(Session("txtEmpID")) = False Then Exit Sub
            ' In HOST mode the signed-in owner cannot delete the vendor record that matches their
            ' own user ID, and any vendor with an OnlineActID is kept.
            If HttpContext.Current.Session("Mode") = "HOST" Then
                If HttpContext.Current.Session("IsOwner") = "-1" AndAlso Trim(Session("txtEmpID")) = Trim(Session("gs_UserID")) Then
                    Alert.Show("This " & Session("VNDRCustonLabel") & " is linked to VelroVio Online Owner account and cannot be deleted.", "", False, "", Page.Title)
                    Exit Sub
                End If
                Dim lsSql As String = "SELECT OnlineActID FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("txtEmpID")), "'", "''") & "';"
                Dim lsrs As String = gf_ExecuteQueryScalar(lsSql, CType(Session("cnGlobal"), OleDbConnection))
                If lsrs <> "" Then
                    Alert.Show("This " & Session("VNDRCustonLabel") & " is linked to VelroVio Online account and cannot be deleted.", "", False, "", Page.Title)
                    Exit Sub
                End If
            End If

            ' A return of 0 is treated as success: the stored query is rerun for the current page
            ' and the grid is rebound with no selection. Any other value stops here, before the
            ' dependent rows are touched.
            li_RetVal = gf_DeleteRecord(Session("txtEmpID").ToString, "EmployeeID", "Employee", CType(Session("gs_DataProvider"), String), CType(Session("cnGlobal"), OleDbConnection))

            If li_RetVal = 0 Then
                f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_EmpsSQL"), gridEmp.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
                fp_RefreshGrid(f_dt, False, gridEmp.CurrentPageIndex, True)
                gridEmp.SelectedIndex = -1
            Else
                Exit Sub
            End If

            'Delete user from web user table when employee is deleted from application end
            ls_Sql = "DELETE FROM WebUsers WHERE EmployeeID = '" & Session("txtEmpID").ToString.Trim.Replace("'", "''") & "' AND ProductID='" & Session("ProdCode").Trim & "'"
            ' The web login row is removed only for the current product code, so logins for other
            ' products with the same EmployeeID remain.
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), ls_Sql)

            'Delete Employee Security info
            li_RetVal = gf_DeleteRecord(Session("txtEmpID"), "EmployeeID", "SecurityTable", CType(Session("gs_DataProvider"), String), CType(Session("cnGlobal"), OleDbConnection))

            'Fix #255 - Delete From EmployeeGroupDetail
            li_RetVal = gf_DeleteRecord(Session("txtEmpID"), "EmployeeID", "EmployeeGroupDetail", CType(Session("gs_DataProvider"), String), CType(Session("cnGlobal"), OleDbConnection))

            ' li_RetVal now holds only the group-detail result. On 0, the ID change history
            ' records the delete and the session hashtable is rebuilt from the page just reloaded.
            If li_RetVal = 0 Then

                gp_ChangeIDHistoryAddRecord(1, "Employee", Session("txtEmpID"), Session("txtEmpID"), Session("gs_UserID").ToString)

                fp_CopyVenIDToHashtable(f_dt)


            End If
            ' An event-log write failure is swallowed so it cannot mask a delete that has already
            ' completed.
            Try


                WriteToEventLogFile(Session("gs_UserID").ToString, "Vendor", "Delete", Session("txtEmpID").ToString.Trim & " ")

            Catch ex As Exception

            End Try

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            li_RetVal = Nothing
            ' Clearing the ID on every path, refusals included, keeps a later action from reusing
            ' the deleted or rejected vendor.
            Session("txtEmpID") = ""
        End Try
    End Sub

    ''' <summary>
    ''' Returns False and shows an alert when the vendor is recorded as manager of any Client or
    ''' Project row; when both apply, one combined message names both roles. True means neither
    ''' table references the ID.
    ''' </summary>
    Private Function lf_IsEmpManager(ByVal strID As String) As Boolean
        Dim lsSql As String
        Dim lsRtnCode As String = Nothing

        lsSql = "SELECT EmployeeID FROM Client WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        If gf_ExecuteQueryScalar(lsSql, CType(Session("cnGlobal"), OleDbConnection)) <> "" Then
            lsRtnCode = "The " & Session("VNDRCustonLabel") & " is assigned as a " & Session("Client_CustomLabel") & " manager.Before deleting the " & Session("gs_Employee_CusLabels_0") & ",you should first assign a different " & Session("Client_CustomLabel") & " manager."

        End If
        lsSql = "SELECT EmployeeID FROM Project WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        If gf_ExecuteQueryScalar(lsSql, CType(Session("cnGlobal"), OleDbConnection)) <> "" Then
            If lsRtnCode IsNot Nothing Then
                lsRtnCode = "The " & Session("VNDRCustonLabel") & " is assigned as a " & Session("gs_Project_CusLabels_0") & " manager and " & Session("Client_CustomLabel") & " manager.Before deleting the " &
                    Session("VNDRCustonLabel") & ",you should first assign a different " & Session("gs_Project_CusLabels_0") & " manager " & " and " & Session("Client_CustomLabel") & " manager."

            Else
                lsRtnCode = "The " & Session("VNDRCustonLabel") & " is assigned as a " & Session("gs_Project_CusLabels_0") & " manager.Before deleting the " & Session("VNDRCustonLabel") & ",you should first assign a different " & Session("gs_Project_CusLabels_0") & " manager."
            End If
        End If

        If lsRtnCode IsNot Nothing Then
            Alert.Show(lsRtnCode, "", False, "", Page.Title)
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' The page index is reset first because the old page may not exist at the new page size: page
    ''' index 5 at 10 rows has no counterpart when 100 rows are shown. The new index is saved per
    ''' user before the grid is rebuilt.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddRows.SelectedIndexChanged
        gridEmp.CurrentPageIndex = 0
        gridEmp.PageSize = ddRows.SelectedValue
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_VENDOR", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))
        fp_PopulateVendorGrid(gridEmp.CurrentPageIndex)
        gridEmp.SelectedIndex = -1
        fp_ProcessSessionVariables(pDoReset:=True)
    End Sub

    ''' <summary>
    ''' Fetches the new page with the stored query, so the current sort and search stay in effect.
    ''' Any selection is cleared because row positions change.
    ''' </summary>
    Private Sub gridEmp_PageIndexChanged(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridEmp.PageIndexChanged
        gridEmp.CurrentPageIndex = e.NewPageIndex
        Session("emp_PageNumber") = e.NewPageIndex
        f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_EmpsSQL"), e.NewPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
        fp_BindGrid(CType(gridEmp, DataGrid), f_dt)
        gridEmp.SelectedIndex = -1
        fp_ProcessSessionVariables(pDoReset:=True)
    End Sub
    ''' <summary>
    ''' Flips the direction when the same column is clicked again and starts ascending on a new
    ''' column. Clicking EmpLName twice gives "EmpLName ASC" and then "EmpLName DESC"; clicking
    ''' EmpTitle next gives "EmpTitle ASC".
    ''' </summary>
    Private Sub gridEmp_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridEmp.SortCommand
        'EmpCompany, EmpLName, EmpFName, EmpDepartment, EmpTitle,
        Dim ls_NewSortOrder As String

        If Session("fs_EmpLastSortField") = e.SortExpression.ToString Then
            If Session("fs_EmpLastSortOrder") = "ASC" Then
                ls_NewSortOrder = e.SortExpression.ToString + " DESC"
                Session("fs_EmpLastSortOrder") = "DESC"
            Else
                ls_NewSortOrder = e.SortExpression.ToString + " ASC"
                Session("fs_EmpLastSortOrder") = "ASC"
            End If
        Else
            ls_NewSortOrder = e.SortExpression.ToString + " ASC"
            Session("fs_EmpLastSortOrder") = "ASC"
        End If

        Session("EmpSortField") = e.SortExpression.ToString

        Select Case CType(Session("EmpSortField"), String)
            Case "EmpCompany"
            Case "EmpLName"

            Case "EmpFName"
            Case "EmpDepartment"
            Case "EmpTitle"
        End Select

        Session("fs_EmpOrderBy") = " ORDER BY " & ls_NewSortOrder
        ' Rebuilds the full query from the saved select, the saved where text and the new order,
        ' so later paging uses the new sort.
        Session("fs_EmpsSQL") = Session("fs_EmpSelect") & Session("fs_EmpWhere") & Session("fs_EmpOrderBy") & ";"

        f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_EmpsSQL"), gridEmp.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
        fp_BindGrid(CType(gridEmp, DataGrid), f_dt)
        ' Recorded after the rebind; the next click compares against this value to decide whether
        ' to flip the direction.
        Session("fs_EmpLastSortField") = e.SortExpression.ToString()
        gridEmp.SelectedIndex = -1

        ' The bare sort text is saved per user, and fp_GetEmployeeSettings prefixes ORDER BY on
        ' the next first load.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_GRID_SORTFLD", ls_NewSortOrder, True, Session("gs_UserID").ToUpper)
        fp_ProcessSessionVariables(pDoReset:=True)
    End Sub
    ''' <summary>
    ''' Prints the vendor report from the reports folder. With the active-only box checked, the
    ''' record filter keeps the Active and Main statuses; otherwise no filter is passed.
    ''' </summary>
    Private Sub fp_PrintReport()
        Dim ls_strReportNameAndPath As String
        Dim lsCriteria As String
        ls_strReportNameAndPath = Session("ReportsPath") & "\Employee" & "\" & "Vendor.rpt"

        lsCriteria = ""

        If chk_Status.Checked Then
            lsCriteria = "({Employee.Status}='Active' OR {Employee.Status}='Main')"
        End If

        gp_PrintReportWithFilters(ls_strReportNameAndPath, lsCriteria, Nothing, Nothing)

    End Sub

    Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrint.Click
        fp_PrintReport()
    End Sub

    Private Sub lnkHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkHelp.Click
        Session("EmpMode") = ""
    End Sub

    ''' <summary>
    ''' Reloads from the first page because the filtered row count can shrink below the current
    ''' page. It then saves "1" or "0" per user, which fp_GetEmployeeSettings reads back as the box
    ''' state on a later first load.
    ''' </summary>
    Protected Sub chk_Status_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chk_Status.CheckedChanged

        fp_CancelCP()
        gridEmp.CurrentPageIndex = 0
        fp_PopulateVendorGrid(gridEmp.CurrentPageIndex)
        gridEmp.SelectedIndex = -1

        If chk_Status.Checked Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_VENDOR", "1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_VENDOR", "0", True, UCase(Session("gs_UserID")))
        End If

    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender


    End Sub
    ''' <summary>
    ''' Counts Employee rows whose ID matches Session("txtEmpID") either upper-cased or as entered.
    ''' For an entered "abc", rows with "ABC" or "abc" both count. Any match registers an alert and
    ''' returns True.
    ''' </summary>
    Private Function ff_IsDuplicateEmployeeID(ByVal NewEmpID As String) As Boolean

        Dim li_count As Integer
        Dim ls_Select As String

        ls_Select = "SELECT COUNT(EmployeeID) FROM Employee WHERE EmployeeID='" & Trim(Session("txtEmpID").ToUpper()).Replace("'", "''") & "' OR EmployeeID='" & Trim(Session("txtEmpID")).Replace("'", "''") & "'"

        li_count = CType(gf_ExecuteQueryScalar(ls_Select, CType(Session("cnGlobal"), OleDbConnection), "Double"), Integer)


        If li_count > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','You have entered a duplicate Vendor ID. Vendor ID must be a unique value.'); </script>")
            Return True
        End If

        Return False

    End Function
    ''' <summary>
    ''' Loads Employee rows with an Active or null status into Session("VenManagerData"), each as
    ''' one string of the form "ID |. last |. first |. middle |. title". With SQL Server, + and
    ''' COALESCE turn null parts into empty text; the other provider joins the parts with &amp;.
    ''' </summary>
    Private Sub fp_FillList()
        Dim ldt_MgrFilters As DataTable
        Dim ls_sql As String
        Dim ls_filters As String
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_sql = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                ls_sql = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If

            ls_sql = ls_sql & " FROM Employee WHERE ( (Status IS NULL OR Status='Active')) "

            ls_filters = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))

            If ls_filters.EndsWith(",") Then
                ls_filters = ls_filters.Substring(0, ls_filters.Length - 1)
            End If

            ls_sql = ls_sql & " ORDER BY EmployeeID;"

            ldt_MgrFilters = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sql, 1, 10, Session("MaximumRecords"), True)

            Session("VenManagerData") = ldt_MgrFilters

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Validates parallel arrays of text boxes and their custom field types. Empty boxes are
    ''' skipped, as are types other than NUMERIC, DATE and CURRENCY, which are matched regardless of
    ''' case. The first invalid box is cleared, an alert is registered and False is returned; True
    ''' means all passed. An unexpected exception is logged and the function returns False, the
    ''' default for a Boolean.
    ''' </summary>
    Private Function fp_ValidateProjectOther(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean

        Try

            Dim li_Count As Short
            For li_Count = 0 To txtOther.Length - 1
                If txtOther(li_Count).Text <> "" Then
                    Select Case othertype(li_Count).ToUpper
                        Case "NUMERIC"
                            If IsNumeric(txtOther(li_Count).Text.Trim()) = False Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','Please enter a valid Numeric Value.'); </script>")
                                txtOther(li_Count).Text = ""
                                Return False
                            End If
                        Case "DATE"
                            If IsDate(txtOther(li_Count).Text.Trim()) = False Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','Please enter a valid Date.'); </script>")
                                txtOther(li_Count).Text = ""
                                Return False
                            End If
                        Case "CURRENCY"
                            ' Bug#731-Validations Of Currency Custom Field In Integrated Applications Does Not Validate fixed
                            ' Bug#919-Currency field validation fails in US & Europe Locale fixed
                            Try
                                ' NumberStyles.Currency lets Double.Parse accept the current
                                ' culture's currency symbol, group separators and decimal mark.
                                ' The parsed value is then rewritten in currency format; text that
                                ' does not parse is cleared.
                                txtOther(li_Count).Text = Convert.ToString(Double.Parse(txtOther(li_Count).Text.Trim(), NumberStyles.Currency))
                                txtOther(li_Count).Text = Format(txtOther(li_Count).Text.Trim(), "Currency")
                            Catch ex As Exception
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','Please enter a valid Currency Value. '); </script>")
                                txtOther(li_Count).Text = ""
                                Return False
                            End Try
                    End Select
                End If
            Next

            Return True

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Function

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload

    End Sub
    ''' <summary>
    ''' Header cells get hover tooltips, and cell 1 uses the custom vendor label followed by "ID".
    ''' </summary>
    Private Sub gridEmp_ItemCreated(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridEmp.ItemCreated
        'to make header from tooltip
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(1).ToolTip = Session("VNDRCustonLabel") & " " & "ID"
            e.Item.Cells(2).ToolTip = "Company Name"
            e.Item.Cells(3).ToolTip = "Last Name"
            e.Item.Cells(4).ToolTip = "First Name"

        End If
    End Sub
    ''' <summary>
    ''' Loads vendor groups (IsVendorGroup = -1) into Session("VendorGroupDataTable"), each as one
    ''' string of the form "EGID |. name |. inactive flag". With SQL Server, IsInActive is mapped to
    ''' '-1' or '0' and a null name becomes empty text; the other provider joins the raw values.
    ''' </summary>
    Private Sub fp_GetVendorGroups()
        Dim ls_SQLstring As String = String.Empty

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_SQLstring = "SELECT  EGID + ' |. ' +coalesce(EGName,'') + ' |. ' + (CASE WHEN EmployeeGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, EGName AS NAME from EmployeeGroup where IsVendorGroup=-1;"
        Else
            ls_SQLstring = "SELECT  EGID & "" |. ""  & EGName& "" |. ""  & IsInActive AS ID, EGName AS NAME from EmployeeGroup where IsVendorGroup=-1;"
        End If

        Try
            f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQLstring, 0, 100, Session("MaximumRecords"), False)
            Session("VendorGroupDataTable") = f_dt
            ' The shared f_dt field is cleared so the group table is not taken for grid rows later
            ' in the request.
            f_dt = Nothing
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
        End Try
    End Sub

End Class
