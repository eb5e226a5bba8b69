' Lists employees in a paged, sortable DataGrid, with deletion and report printing. Page_Load ends
' the response when the session check or the employee permission fails. On first load it turns
' per-user security strings into Session flags, loads custom labels, groups and saved display
' settings, then builds a filtered query and keeps it in Session("fs_EmpsSQL"). The paging,
' sorting, row-count and status-filter handlers either reuse that stored query or rebuild it
' through fp_PopulateEmpGrid. Deletion passes manager and online-account checks before related
' rows are removed, and the Session keys carry all of this state between requests.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Partial Public Class Employee_Employee
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the most recently loaded table. fp_DeleteEmployee reuses it to rebuild the ID
    ''' hashtable, and fp_GetEmployeeGroups also overwrites it with the group list.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Set only in fp_GetEmployeeSettings, which runs on first load. It is then passed as the
    ''' record limit to gf_GetDataTable in fp_PopulateEmpGrid.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    Dim todayDate As Date
    Dim TempDate() As String
    Dim ls_empHireDate As String
    Dim ls_empRaiseDate As String
    Dim ls_empReleaseDate As String
    Dim ls_empDate As String
    Dim ls_empImpDate As String
    Dim fsLastNSS As String
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As Panel
    Protected WithEvents lnkHelp As LinkButton


    Protected WithEvents lnkPrint As LinkButton
    Protected WithEvents lnkNew As LinkButton
    Protected WithEvents lnkPrintEmpDetailList As LinkButton
    Protected WithEvents lnkPrintEmpPerformance As LinkButton
    Protected WithEvents lnkPrintEmpTCardSumm As LinkButton
    Protected WithEvents lnkPrintEmpVacHolCmp As LinkButton
    Protected WithEvents lnkPrintEmpGrps As LinkButton
    Protected WithEvents lnkPrintEmpDailTCard As LinkButton
    Protected WithEvents lnkPrintEmpMonTCard As LinkButton
    Protected WithEvents lnkChange As LinkButton
    Protected WithEvents lnkGroup As LinkButton
    Protected WithEvents Label2 As Label
    Protected WithEvents ddRows As DropDownList
    Protected WithEvents chk_Status As CheckBox
    Protected WithEvents gridEmp As DataGrid
    ''' <summary>
    ''' Receives Session("No_Decimals") on every request so client script can read the decimal-place
    ''' setting.
    ''' </summary>
    Protected WithEvents txtDecPlaces As HiddenField
    ''' <summary>
    ''' Client script reads this field by its id, 'hidSelectedRow', when building the batch-change
    ''' URL in fp_ControlAttributes.
    ''' </summary>
    Protected WithEvents hidSelectedRow As HiddenField


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents Form2 As System.Web.UI.HtmlControls.HtmlForm

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object
#End Region

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'Put user code to initialize the page here
    End Sub

    ''' <summary>
    ''' Runs on every request. The session and permission checks come first; the first-load block
    ''' then fills security flags, labels and settings before building the grid.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sCon As String
        Dim NumberFormat As Short

        ' Check the Session ID
        If Session("ID") <> Session.SessionID Then
            ' A stored ID that differs from the current SessionID means the session was not set up
            ' for this user. Response.End stops processing, so no later code runs.
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Session("MainSecurity_EMPLOYEE") gates the whole page. When it is False, only the
        ' permission message is written.
        If Session("MainSecurity_EMPLOYEE") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        'Get Decimal Places settings
        txtDecPlaces.Value = Session("No_Decimals")

        ' Registers page-wide client variables before any grid output is produced.
        gp_AddGlobalClientVar(Page)

        ' Everything in this block runs only on the initial GET. Postbacks rely on Session values
        ' and view state set here.
        If Not Page.IsPostBack Then

            ' Clears the edit mode. gridEmp_SelectedIndexChanged sets it to "Edit" later.
            Session("EmpMode") = ""
            gp_FillNumofGridRowsDropdown(ddRows)
            ' Both security readers must run before fp_ImplementEmployeeSecurity and
            ' fp_ControlAttributes, which read the Session flags they set.
            fp_GetEmployeeSecurity(Session("gs_UserID").ToString)
            fp_GetVendorSecurity(Session("gs_UserID").ToString)
            fp_ImplementEmployeeSecurity()
            fp_ControlAttributes()
            fp_GetEmployeeGroups()
            Session("fs_EmpLastSortOrder") = "ASC"

            ' Label 0 is not set by fp_GetEmployeeCustomLabel, so the header and link text change
            ' only when it already holds a value from elsewhere in the session.
            fp_GetEmployeeCustomLabel()

            ' Concatenating "" turns a missing or Nothing session value into an empty string, so
            ' the test does not fail on null.
            If Session("gs_Employee_CusLabels_0") & "" <> "" Then
                gridEmp.Columns(1).HeaderText = Session("gs_Employee_CusLabels_0") & " ID:"
                lnkChange.Text = Session("gs_Employee_CusLabels_0") & " " & "Change"
            End If
            ' The order matters: fp_GetLastUserInfo runs second and overwrites ddRows and
            ' chk_Status from the combined Employee_DisplaySettings value. That value therefore
            ' wins over NUMBER_OF_ROWS_EMPLOYEE and SHOW_ACTIVE_EMPLOYEE whenever it parses.
            fp_GetEmployeeSettings()
            fp_GetLastUserInfo()

            ' CurrentPageNo arrives when returning from EmployeeView, whose links carry it. The
            ' stored query is then re-run at that page instead of being rebuilt.
            If Page.Request.Params("CurrentPageNo") <> "" Then

                ' Re-executes the SQL saved by a previous fp_PopulateEmpGrid call. This relies on
                ' Session("fs_EmpsSQL") still being present.
                dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), CType(Page.Request.Params("CurrentPageNo"), Int16), CType(ddRows.SelectedValue, Int16), Session("MaximumRecords"), False)
                fp_RefreshGrid(dt, False, CType(Page.Request.Params("CurrentPageNo"), Integer), False)
            Else
                ' Fresh visit: builds the count and list queries from the current filters and
                ' permissions.
                fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)
            End If

            'Display alert message
            gp_MessageAlert(5, Page, False)

        End If
        'Enable/Disable Add New
        lnkNew.Enabled = Session("AllowAddNew_Emp")
        'Get Decimal Places settings
        NumberFormat = gf_GetSettings(Session("cnGlobal"), "MODULE_MISC_DECIMAL_PLACES", "2", False, "")
        ' A setting of 0 falls back to two decimal places. Any non-zero value is stored as read.
        If NumberFormat <> 0 Then
            Session("Decimal_Places") = NumberFormat
        Else
            Session("Decimal_Places") = 2
        End If
        ' Runs on every request, so the current row-count index and status checkbox are written
        ' back after each load.
        fp_SaveDisplaySettings()

    End Sub

    ''' <summary>
    ''' Persists the display state as one string of "&lt;row index&gt; .| &lt;checkbox&gt;".
    ''' fp_GetLastUserInfo splits on the same separator, so both must change together.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()

        Try
            Dim sCurrentSetting As String
            Dim UserID As String = Session("gs_UserID").ToUpper

            sCurrentSetting = ""
            ' The integer SelectedIndex is implicitly converted to a string here.
            sCurrentSetting = ddRows.SelectedIndex
            ' CInt of a Boolean gives -1 for True and 0 for False. For example, row index 2 with
            ' the box checked is stored as "2 .| -1".
            sCurrentSetting = sCurrentSetting & " .| " & CInt(chk_Status.Checked)


            ' Any failure while writing is swallowed by the empty Catch, so saving never
            ' interrupts the page.
            Call gf_WriteSettings(Session("cnGlobal"), "Employee_DisplaySettings", sCurrentSetting, True, UserID)


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Restores the display state written by fp_SaveDisplaySettings. On Error Resume Next skips any
    ''' statement that fails, leaving controls as fp_GetEmployeeSettings set them.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()

        On Error Resume Next

        Dim UserID As String
        Dim UserIDStr As String
        Dim arrCurrentSetting() As String

        Dim sCurrentSetting As String

        UserIDStr = UCase(Session("gs_UserID"))

        ' When no setting exists, the default "Search Item..." has no separator. Split then yields
        ' one element, the index conversion fails, and element 1 does not exist, so both
        ' assignments are skipped.
        sCurrentSetting = gf_GetSettings(Session("cnGlobal"), "Employee_DisplaySettings", "Search Item...", True, UserIDStr)

        arrCurrentSetting = Split(sCurrentSetting, " .| ")
        ' Assigning the string element relies on VB's implicit conversion to Integer. An index
        ' outside the dropdown's range raises an error and is skipped.
        ddRows.SelectedIndex = arrCurrentSetting(0)

        ' "-1" and "0" convert to True and False, matching the values CInt produced when saving.
        chk_Status.Checked = arrCurrentSetting(1)

    End Sub

    ''' <summary>
    ''' Sets only Session("AllowAddNew_Vend"). The flag is true unless security is on and slot 3 of
    ''' the security string is 0.
    ''' </summary>
    Private Sub fp_GetVendorSecurity(ByVal UID As String)
        Dim SecureString As String
        Dim StartPos As Integer
        Dim intCount As Int16
        Dim intMaxVal As Int16
        Dim intValIndex As Int16
        Dim StringVals(13) As Byte

        ' Defaults to allowed, so with security off or an unreadable string the permission stays
        ' granted.
        Session("AllowAddNew_Vend") = True

        ' Pre-fills every slot with 1 (the string converts to Byte). Slots missing from the
        ' security string then count as allowed.
        For intCount = 0 To 13
            StringVals(intCount) = "1"
        Next

        If Session("gb_SecurityOn") = True Then

            ' The security string has single-character flags separated by "|".
            SecureString = gf_GetSecuritySettings(29, UID, Session("cnGlobal"), True, False)
            ' Empty slots become "1". Three passes are needed because Replace does not overlap
            ' matches: "|||" becomes "|1||" after one pass and "|1|1|" after two.
            SecureString = SecureString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            If Left(SecureString, 1) = "|" Then
                ' Drops the leading and trailing character. For example, "|1|0|1|" becomes
                ' "1|0|1". This assumes a trailing "|" exists whenever a leading one does.
                SecureString = Mid(SecureString, 2, SecureString.Length - 2)
            End If

            StartPos = 0
            ' intMaxVal is the last index of the trimmed string, so the loop covers positions 0,
            ' 2, 4 and so on. These are the flag characters between separators.
            intMaxVal = Len(Trim(SecureString)) - 1
            For intCount = StartPos To intMaxVal Step 2
                Try
                    ' The empty Catch blocks absorb an out-of-range index once intValIndex passes
                    ' the array bound, so extra flags are ignored.
                    StringVals(intValIndex) = "1"
                Catch
                End Try

                Try
                    ' Takes the single character at this position. A character that cannot convert
                    ' to Byte leaves the 1 written just above.
                    StringVals(intValIndex) = SecureString.Substring(intCount, 1)
                Catch
                End Try
                ' intValIndex starts at its default of 0 and moves one slot per flag character.
                intValIndex += 1
            Next intCount

            'Set up Add New - StringVals(3)
            If StringVals(3) = 0 Then
                Session("AllowAddNew_Vend") = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the employee security string the same way as fp_GetVendorSecurity, but into 15 slots.
    ''' Slots 0–7, 10–12 and 14 map to Session permission flags.
    ''' </summary>
    Private Sub fp_GetEmployeeSecurity(ByVal UID As String)
        Dim SecureString As String
        Dim StartPos As Integer
        Dim intCount As Int16
        Dim intMaxVal As Int16
        Dim intValIndex As Int16
        ' Indexes 0 to 14 give 15 slots. Slots 8, 9 and 13 are filled but not read by this method.
        Dim StringVals(14) As Byte

        Session("AllowToUse_Emp") = True
        Session("AllowUpdate_Emp") = True
        Session("AllowDelete_Emp") = True
        Session("AllowAddNew_Emp") = True
        Session("AllowReadUpdateDeleteAll_Emp") = True
        Session("AllowGroupToUse_Emp") = True
        Session("AllowGroupUpdate_Emp") = True
        Session("AllowGroupDelete_Emp") = True
        Session("AllowReminders_Emp") = True
        Session("AllowReadRate_Emp") = True
        Session("AllowReadUpdate_Emp_whomIManage") = True
        Session("AllowAcsessEmployeeNotes") = True


        ' Every flag defaults to allowed. With Session("gb_SecurityOn") False, all twelve Session
        ' flags stay True.
        For intCount = 0 To 14
            StringVals(intCount) = "1"
        Next

        If Session("gb_SecurityOn") = True Then

            ' Parsing is identical to fp_GetVendorSecurity. See the comments there for the "||"
            ' handling and the step-2 walk.
            SecureString = gf_GetSecuritySettings(9, UID, Session("cnGlobal"), True, False)
            SecureString = SecureString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            If Left(SecureString, 1) = "|" Then
                SecureString = Mid(SecureString, 2, SecureString.Length - 2)
            End If

            StartPos = 0
            intMaxVal = Len(Trim(SecureString)) - 1
            For intCount = StartPos To intMaxVal Step 2
                Try
                    StringVals(intValIndex) = "1"
                Catch
                End Try

                Try
                    StringVals(intValIndex) = SecureString.Substring(intCount, 1)
                Catch
                End Try
                intValIndex += 1
            Next intCount
            'Set up Use - StringVals(0)
            If StringVals(0) = 0 Then
                ' StringVals is Byte, so the comparison with 0 is numeric. Only an explicit "0"
                ' flag denies a permission.
                Session("AllowToUse_Emp") = False
            End If

            'If Allow to Use = fasle, restrict acess to this page.
            If Session("AllowToUse_Emp") = False Then
                ' A user without the Use permission gets only the permission message. Response.End
                ' stops the remaining flag setup and the rest of the page.
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            Else
                If Session("AllowToUse_Emp") = False And Session("AllowReadUpdate_Emp_whomIManage") = True Then
                End If
            End If


            'Set up Change - StringVals(1)
            If StringVals(1) = 0 Then
                ' Each check below can only turn a flag off. A slot holding any non-zero digit
                ' keeps the default True.
                Session("AllowUpdate_Emp") = False
            End If

            'Set up Delete - StringVals(2)
            If StringVals(2) = 0 Then
                Session("AllowDelete_Emp") = False
            End If

            'Set up Add New - StringVals(3)
            If StringVals(3) = 0 Then
                Session("AllowAddNew_Emp") = False
            End If

            'Set up Read Update and Delete all - StringVals(4)
            If StringVals(4) = 0 Then
                Session("AllowReadUpdateDeleteAll_Emp") = False

            End If

            'Set up Group To Use - StringVals(5)
            If StringVals(5) = 0 Then
                Session("AllowGroupToUse_Emp") = False
            End If

            'Set up Group Update - StringVals(6)
            If StringVals(6) = 0 Then
                Session("AllowGroupUpdate_Emp") = False
            End If

            'Set up Group Delete - StringVals(7)
            If StringVals(7) = 0 Then
                Session("AllowGroupDelete_Emp") = False
            End If

            'Set up Reminders - StringVals(10)
            If StringVals(10) = 0 Then
                Session("AllowReminders_Emp") = False
            End If

            'Set up Read Rate - StringVals(11)
            If StringVals(11) = 0 Then
                Session("AllowReadRate_Emp") = False
            End If

            'Set up Read Update - StringVals(12)
            If StringVals(12) = 0 Then
                Session("AllowReadUpdate_Emp_whomIManage") = False
            End If

            'Set up Acsess to Employee Personal Notes - StringVals(14)
            If StringVals(14) = 0 Then
                Session("AllowAcsessEmployeeNotes") = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies the flags from fp_GetEmployeeSecurity to the toolbar links. It must run after that
    ''' method.
    ''' </summary>
    Private Sub fp_ImplementEmployeeSecurity()

        lnkNew.Enabled = Session("AllowAddNew_Emp")
        lnkGroup.Enabled = Session("AllowGroupToUse_Emp")


    End Sub

    ''' <summary>
    ''' Loads per-user grid settings. ORDER BY, active-only and row count are per user; the record
    ''' limit is global.
    ''' </summary>
    Private Sub fp_GetEmployeeSettings()

        ' EMP_GRID_SORTFLD holds a field with direction, such as "EmpLName DESC", as saved by
        ' gridEmp_SortCommand. "ORDER BY " is prefixed here.
        Session("fs_EmpOrderBy") = "ORDER BY " & gf_GetSettings(Session("cnGlobal"), "EMP_GRID_SORTFLD", "EmployeeID", True, Session("gs_UserID").ToUpper)
        ' Falls back to Session("MaximumRecords") when no global MAX_RECORDS setting exists.
        fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")
        ' The default "0" converts to False, so active-only is off unless the user saved "1".
        chk_Status.Checked = gf_GetSettings(Session("cnGlobal"), "SHOW_ACTIVE_EMPLOYEE", "0", True, Session("gs_UserID").ToUpper())
        ' The default is the dropdown's current index, so a missing setting leaves the selection
        ' unchanged.
        ddRows.SelectedIndex = gf_GetSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_EMPLOYEE", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper())

    End Sub
    ''' <summary>
    ''' Fills Session("gs_Employee_CusLabels_1") to _13 and the ProOther type values from the
    ''' CustomLabel table. Defaults are set first, so fields missing from the table keep a caption.
    ''' </summary>
    Private Sub fp_GetEmployeeCustomLabel()

        Dim sSQL As String
        Dim rdoEmpCusField As IDataReader = Nothing

        Dim sCusField As String

        'Initialize all the field with default caption in case Customer Label table does not have some fields
        Session("gs_Employee_CusLabels_1") = "Custom 1"
        Session("gs_Employee_CusLabels_2") = "Custom 2"
        Session("gs_Employee_CusLabels_3") = "Custom 3"
        Session("gs_Employee_CusLabels_4") = "Custom 4"
        Session("gs_Employee_CusLabels_5") = "Custom 5"
        Session("gs_Employee_CusLabels_6") = "Ded Amt 1"
        Session("gs_Employee_CusLabels_7") = "Ded Amt 2"
        Session("gs_Employee_CusLabels_8") = "Custom Hours 1"
        Session("gs_Employee_CusLabels_9") = "Custom Hours 2"
        Session("gs_Employee_CusLabels_10") = "State"
        Session("gs_Employee_CusLabels_11") = "Zip"
        Session("gs_Employee_CusLabels_12") = "Pension"
        Session("gs_Employee_CusLabels_13") = "SSN"
        ' Type values exist only for OTHER1–OTHER5 and are reset to empty before the table is
        ' read.
        Session("ProOther1Type") = ""
        Session("ProOther2Type") = ""
        Session("ProOther3Type") = ""
        Session("ProOther4Type") = ""
        Session("ProOther5Type") = ""


        'Get Custom Labels
        sSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Employee'"

        Try
            ' One row per customised field. Each row overrides only the Session entry its field
            ' name maps to.
            rdoEmpCusField = gf_ExecuteReader(sSQL, Session("cnGlobal"))

            While rdoEmpCusField.Read
                ' Names are upper-cased, so matching ignores case in the table. Names not listed
                ' in the Select Case are ignored.
                sCusField = CStr(rdoEmpCusField.Item("cFieldName")).ToUpper
                Select Case sCusField
                    Case "OTHER1"
                        If Not IsDBNull(rdoEmpCusField.Item("cFieldCaption")) Then
                            ' A null caption keeps the default set above instead of writing DBNull
                            ' into the session.
                            Session("gs_Employee_CusLabels_1") = rdoEmpCusField.Item("cFieldCaption")
                        End If
                        ' Concatenating "" turns a null type into an empty string. Because of
                        ' this, the type is always overwritten for a matched row.
                        Session("ProOther1Type") = rdoEmpCusField.Item("cFieldType") & ""
                    Case "OTHER2"
                        If Not IsDBNull(rdoEmpCusField.Item("cFieldCaption")) Then
                            Session("gs_Employee_CusLabels_2") = rdoEmpCusField.Item("cFieldCaption")
                        End If
                        Session("ProOther2Type") = rdoEmpCusField.Item("cFieldType") & ""
                    Case "OTHER3"
                        If Not IsDBNull(rdoEmpCusField.Item("cFieldCaption")) Then
                            Session("gs_Employee_CusLabels_3") = rdoEmpCusField.Item("cFieldCaption")
                        End If
                        Session("ProOther3Type") = rdoEmpCusField.Item("cFieldType") & ""
                    Case "OTHER4"
                        If Not IsDBNull(rdoEmpCusField.Item("cFieldCaption")) Then
                            Session("gs_Employee_CusLabels_4") = rdoEmpCusField.Item("cFieldCaption")
                        End If
                        Session("ProOther4Type") = rdoEmpCusField.Item("cFieldType") & ""
                    Case "OTHER5"
                        If Not IsDBNull(rdoEmpCusField.Item("cFieldCaption")) Then
                            Session("gs_Employee_CusLabels_5") = rdoEmpCusField.Item("cFieldCaption")
                        End If
                        Session("ProOther5Type") = rdoEmpCusField.Item("cFieldType") & ""
                    Case "DEDUCT1AMT"
                        If Not IsDBNull(rdoEmpCusField.Item("cFieldCaption")) Then
                            Session("gs_Employee_CusLabels_6") = rdoEmpCusField.Item("cFieldCaption")
                        End If

                    Case "DEDUCT2AMT"
                        If Not IsDBNull(rdoEmpCusField.Item("cFieldCaption")) Then
                            Session("gs_Employee_CusLabels_7") = rdoEmpCusField.Item("cFieldCaption")
                        End If

                    Case "OTHERHRS1"
                        If Not IsDBNull(rdoEmpCusField.Item("cFieldCaption")) Then
                            Session("gs_Employee_CusLabels_8") = rdoEmpCusField.Item("cFieldCaption")
                        End If


                    Case "OTHERHRS2"
                        If Not IsDBNull(rdoEmpCusField.Item("cFieldCaption")) Then
                            Session("gs_Employee_CusLabels_9") = rdoEmpCusField.Item("cFieldCaption")
                        End If
                    Case "STATE LABEL"
                        If Not IsDBNull(rdoEmpCusField.Item("cFieldCaption")) Then
                            Session("gs_Employee_CusLabels_10") = rdoEmpCusField.Item("cFieldCaption")
                        End If

                    Case "ZIP LABEL"
                        If Not IsDBNull(rdoEmpCusField.Item("cFieldCaption")) Then
                            Session("gs_Employee_CusLabels_11") = rdoEmpCusField.Item("cFieldCaption")
                        End If

                    Case "PENSIONPERC"
                        If Not IsDBNull(rdoEmpCusField.Item("cFieldCaption")) Then
                            Session("gs_Employee_CusLabels_12") = rdoEmpCusField.Item("cFieldCaption")
                        End If
                    Case "SSN LABEL"
                        If Not IsDBNull(rdoEmpCusField.Item("cFieldCaption")) Then
                            Session("gs_Employee_CusLabels_13") = rdoEmpCusField.Item("cFieldCaption")
                        End If

                End Select
            End While

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' The reader is closed in Finally, so it is released even when reading fails partway.
            gp_CloseReader(rdoEmpCusField)
            sSQL = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Wires client-side behaviour for the help, group and batch-change links. The "return false"
    ''' in each script keeps the link from posting back.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        ' Opens the employee list help topic through the page's DisplayHelp script.
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/employee_list.htm',false);return false;")
        lnkGroup.ToolTip = "Edit " & Session("gs_Employee_CusLabels_0") & " Group"
        ' The group editor opens in its own named window, EmployeeGroup, so repeated clicks reuse
        ' and focus that window.
        lnkGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Employee','EmployeeGroup','status=0,top=05,left=212,toolbar=0,height=690,scrollbars=0,resizable=0, width=940');Nwnd.focus();return false;")

        ' Batch change needs the update permission. When it is denied, the link is disabled and
        ' gets no script.
        If Session("AllowUpdate_Emp") = True Then
            lnkChange.Enabled = True
            ' Passes the IDs collected in hidSelectedRow by SaveSelectedIds as the EIDs query
            ' value.
            lnkChange.Attributes.Add("onclick", "javascript:OpenBatchScreen('../Employee/EmployeeBatchChange.aspx?EIDs=' + document.getElementById('hidSelectedRow').value,'EmployeeBatchChange',960,700,1); return false;")
        Else
            lnkChange.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Builds both the count query and the list query from the active-only flag, the user's
    ''' permissions and any search string. It then stores the list SQL in Session, fetches one page
    ''' and binds it.
    ''' </summary>
    Private Sub fp_PopulateEmpGrid(Optional ByVal PageNumber As Integer = 0)

        ' Any page number other than 0 is applied as given, so callers must pass a valid page
        ' index.
        If PageNumber = 0 Then
            gridEmp.CurrentPageIndex = 0
        Else
            gridEmp.CurrentPageIndex = PageNumber
        End If

        ' The page size comes from the dropdown value, not from its index.
        gridEmp.PageSize = CType(ddRows.SelectedValue, Integer)

        Dim sSQL As String
        Dim RecordCnt As Integer
        Dim sOrderBy As String

        ' The count uses the active-only and search filters and the same per-user restrictions
        ' applied to the list query below.
        If chk_Status.Checked = True Then
            sSQL = "SELECT COUNT(EmployeeID) FROM Employee WHERE IsSub <> -1 AND Status='Active'"
        Else
            sSQL = "SELECT COUNT(EmployeeID) FROM Employee WHERE IsSub <> -1"
        End If
        ' Supervisors and users with read-all skip the restriction. Others see either the
        ' employees they manage plus themselves, or only themselves. Single quotes in the user ID
        ' are doubled to stay inside the literal.
        If UCase(Session("gs_UserID")) <> "SUPERVISOR" And Session("AllowReadUpdateDeleteAll_Emp") = False Then
            If Session("AllowReadUpdate_Emp_whomIManage") = True Then
                ' For a user ID of ABC this appends AND ( EmpManager='ABC' OR Employee.EmployeeID
                ' ='ABC' ).
                sSQL = sSQL & " AND ( EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' OR Employee.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' ) "
            Else
                sSQL = sSQL & " AND Employee.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' "
            End If
        End If

        Try
            Dim SearchValue As String = IIf(Request.QueryString("SearchString") Is Nothing, String.Empty, Request.QueryString("SearchString"))
            If SearchValue <> String.Empty Then
                Dim objSearch As New clsSearch.WSSearch(clsSearch.enModule.Employee)
                sSQL = objSearch.AddWhereClause(sSQL, SearchValue, True)
            End If


            ' The count is fetched as a Double and assigned to an Integer.
            RecordCnt = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"), "Double")

            ' A zero count is stored as 1, so VirtualItemCount is never zero.
            If RecordCnt = 0 Then
                RecordCnt = 1
            End If

            ' With a virtual item count, the DataGrid pages from this total while gf_GetDataTable
            ' returns only the rows of the requested page.
            gridEmp.VirtualItemCount = RecordCnt
            Session("EmployeeVirtualCount") = RecordCnt

            gridEmp.Visible = True

            ' The list query mirrors the count query's restrictions. For non-supervisors, the last
            ' block that matches decides the final SQL.
            If UCase(Session("gs_UserID")) = "SUPERVISOR" Then
                If chk_Status.Checked = True Then
                    sSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee WHERE IsSub <> -1 AND Status = 'Active' "
                Else
                    sSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee WHERE IsSub <> -1  "
                End If
            Else
                ' One of the three permission blocks below always applies and replaces this SQL.
                If Session("AllowToUse_Emp") = True And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
                    sSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee WHERE IsSub <>  -1   "
                    If chk_Status.Checked = True Then
                        sSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee WHERE IsSub <>  -1 AND Status = 'Active'   "
                    End If
                Else
                    If chk_Status.Checked = True Then
                        sSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee WHERE IsSub <> -1 AND Status = 'Active' "
                    Else
                        sSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee WHERE IsSub <> -1  "
                    End If
                End If


                ' Manage-only users: the rows where they are the manager, plus their own row.
                If Session("AllowReadUpdate_Emp_whomIManage") = True And Session("AllowReadUpdateDeleteAll_Emp") = False Then
                    If chk_Status.Checked = True Then
                        sSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee WHERE IsSub <> -1 AND Status = 'Active' AND  ( EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' OR Employee.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' ) "
                    Else
                        sSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee WHERE IsSub <> -1 AND ( EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' OR Employee.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' ) "
                    End If
                End If

                ' Read-all users get the unrestricted list, like the supervisor.
                If Session("AllowReadUpdateDeleteAll_Emp") = True Then
                    If chk_Status.Checked = True Then
                        sSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee WHERE  IsSub <> -1 AND Status = 'Active' "
                    Else
                        sSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee WHERE  IsSub <> -1  "
                    End If
                End If
                ' Users with neither permission see only their own employee record.
                If Session("AllowReadUpdateDeleteAll_Emp") = False And Session("AllowReadUpdate_Emp_whomIManage") = False Then
                    If chk_Status.Checked = True Then
                        sSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee WHERE Employee.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND IsSub <> -1  AND Status = 'Active' "
                    Else
                        sSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee WHERE Employee.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND IsSub <> -1  "
                    End If
                End If

            End If
            ' The search filter is added to the list query as well, so it stays consistent with
            ' the count.
            SearchValue = IIf(Request.QueryString("SearchString") Is Nothing, String.Empty, Request.QueryString("SearchString"))
            If SearchValue <> String.Empty Then
                Dim objSearch As New clsSearch.WSSearch(clsSearch.enModule.Employee)
                sSQL = objSearch.AddWhereClause(sSQL, SearchValue, True)

            End If

            ' The filter-only SELECT is kept so gridEmp_SortCommand can attach a new ORDER BY
            ' without rebuilding the filters.
            Session("fs_EmpSelect") = sSQL

            '' Get order by fields
            If Session("fs_EmpOrderBy") <> "" Then
                sOrderBy = Session("fs_EmpOrderBy")
            Else
                sOrderBy = "  ORDER BY LastUpdated DESC "
            End If

            ' This full statement is what paging, sorting, deletion and return visits re-run.
            Session("fs_EmpsSQL") = sSQL & sOrderBy & ";"
            ' Fetches only the current page, using the dropdown size and the record limit held in
            ' fs_MaxRecords.
            dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), PageNumber, CType(ddRows.SelectedValue, Int16), fs_MaxRecords, True)


            'Bind datagrid
            fp_BindGrid(gridEmp, dt)

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            sSQL = Nothing
            sOrderBy = Nothing
            RecordCnt = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Binds the grid and then refreshes Session("hashtableEmpID"), so the session always matches
    ''' the rows just bound.
    ''' </summary>
    Private Sub fp_BindGrid(ByVal gridEmp As DataGrid, ByVal pDT As DataTable)

        gp_BindGrid(gridEmp, pDT)
        fp_CopyEmpIDToHashtable(pDT)

    End Sub
    ''' <summary>
    ''' Publishes the IDs of the bound rows in Session("hashtableEmpID"), keyed by row position.
    ''' </summary>
    Private Sub fp_CopyEmpIDToHashtable(ByVal pdt As DataTable)

        Dim htEmpID As New Hashtable
        Dim intRowCount As Integer

        For intRowCount = 0 To pdt.Rows.Count - 1
            ' Rows with a null or empty ID are skipped, which leaves gaps in the keys. For
            ' example, IDs A, "", C give EmpID0=A and EmpID2=C.
            If pdt.Rows(intRowCount).Item("EmployeeID") & "" <> "" Then

                ' Keys depend on the row position inside the current page, so they restart at
                ' EmpID0 on each page.
                htEmpID.Add("EmpID" & intRowCount, pdt.Rows(intRowCount).Item("EmployeeID"))

            End If
        Next

        ' Replaces the previous hashtable rather than adding to it.
        Session("hashtableEmpID") = htEmpID
    End Sub

    ''' <summary>
    ''' Server-side delete for a grid row. It does nothing when the delete flag is off, which
    ''' matches the button being disabled in gridEmp_ItemDataBound.
    ''' </summary>
    Protected Sub gridEmp_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridEmp.DeleteCommand

        If Not Session("AllowDelete_Emp") Then
            Exit Sub
        End If

        ' Cell 1 is the ID column. fp_DeleteEmployee reads the ID from Session("txtEmpID"), not
        ' from a parameter.
        Session("txtEmpID") = e.Item.Cells(1).Text
        fp_DeleteEmployee()


    End Sub
    ''' <summary>
    ''' Adds per-row client behaviour: open the record, select rows, style by status and confirm
    ''' deletes.
    ''' </summary>
    Protected Sub gridEmp_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridEmp.ItemDataBound
        'Add onclick to Row
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' DataGrid renders an empty cell as &nbsp;, which is stripped before testing for an
            ' ID.
            If e.Item.Cells(1).Text.Replace("&nbsp;", "").Trim <> "" Then
                ' The URL carries the ID, the page and both the in-page and absolute row indexes.
                ' For example, page size 20, page index 2 and item 4 give RowIndexForSelection =
                ' 20*2+4+1 = 45.
                e.Item.Cells(1).Attributes.Add("onclick", "javascript:window.location.href='EmployeeView.aspx?EmployeeID=" & IIf(IsDBNull(e.Item.Cells(1).Text), "", Server.UrlEncode(e.Item.Cells(1).Text)) & "&CurrentPageNo=" & gridEmp.CurrentPageIndex & "&pRowindex=" & e.Item.ItemIndex & "&RowIndexForSelection=" & (gridEmp.PageSize * gridEmp.CurrentPageIndex + e.Item.ItemIndex + 1) & "' ")
                e.Item.Cells(1).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                e.Item.Cells(1).ToolTip = "Edit Item"
            Else
                e.Item.Cells(1).Attributes.Remove("onclick")
                e.Item.Cells(1).Attributes.Remove("onMouseOver")
                e.Item.Cells(1).ToolTip = ""
            End If
        End If

        'Add onclick to Line number Column
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            If e.Item.Cells(1).Text.Replace("&nbsp;", "").Trim <> "" Then
                ' Clicking calls SaveSelectedIds with the row's delete button and encoded ID. The
                ' final argument is false for a click and true for hover, which the tooltip ties
                ' to CTRL+hover.
                e.Item.Attributes("onclick") = "javascript:SaveSelectedIds('" & CType(e.Item.FindControl("imgDeleteButton"), LinkButton).ClientID & "','" & System.Web.HttpUtility.JavaScriptStringEncode(e.Item.Cells(1).Text) & "',event,false);"
                e.Item.Attributes("onmouseover") = "javascript:SaveSelectedIds('" & CType(e.Item.FindControl("imgDeleteButton"), LinkButton).ClientID & "','" & System.Web.HttpUtility.JavaScriptStringEncode(e.Item.Cells(1).Text) & "',event,true);"
                e.Item.Style("cursor") = "hand"
                e.Item.ToolTip = "Click to select multiple rows or use CTRL+hover to select rows in a sequence"
            Else
                e.Item.Attributes.Remove("onclick")
                e.Item.Attributes.Remove("onMouseOver")
                e.Item.ToolTip = ""
            End If
        End If

        'Implement Security Permission
        '-- delete option
        If e.Item.Cells(6).Text.ToUpper = "INACTIVE" Then
            ' Cell 6 holds the status text. This styling runs for every item type, and rows whose
            ' status reads Inactive or Terminated are greyed.
            e.Item.ToolTip = "Inactive"
            e.Item.ForeColor = System.Drawing.Color.FromArgb(0, 128, 128, 128)
            e.Item.Font.Italic = True
        End If

        If e.Item.Cells(6).Text.ToUpper = "TERMINATED" Then
            e.Item.ToolTip = "Terminated"
            e.Item.ForeColor = System.Drawing.Color.FromArgb(0, 128, 128, 128)
            e.Item.Font.Strikeout = True
        End If

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' Every data row gets a confirm prompt. When deletion is not allowed, the button is
            ' also disabled.
            CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current record?');")
            If Not Session("AllowDelete_Emp") Then
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).ToolTip = "Delete disabled due to security reason"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Records the selected row's ID and puts the page into edit mode for later use.
    ''' </summary>
    Private Sub gridEmp_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEmp.SelectedIndexChanged
        lnkNew.Enabled = Session("AllowAddNew_Emp")
        Dim sEmpID As String

        ' Cell 1 holds the employee ID, as in the other handlers.
        sEmpID = gridEmp.SelectedItem.Cells(1).Text
        Session("txtEmpID") = sEmpID
        Session("EmpMode") = "Edit"

    End Sub
    ''' <summary>
    ''' Saves display settings before registering the client script that calls LogoutNavigator.
    ''' </summary>
    Private Sub fp_NavigateToHome()

        fp_SaveDisplaySettings()
        On Error Resume Next

        dt = Nothing
        Me.MaintainScrollPositionOnPostBack = False
        ' RegisterClientScriptBlock with a fixed key adds this script only once per page.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_Employee), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")


    End Sub
    ''' <summary>
    ''' Deletes the employee in Session("txtEmpID") after the manager and online-account checks.
    ''' Related rows are removed only if the main delete returns 0.
    ''' </summary>
    Private Sub fp_DeleteEmployee()
        Dim iReturn As Short
        iReturn = 0
        Try

            ' lf_IsEmpManager shows its own alert, so returning here needs no extra message.
            If lf_IsEmpManager(Session("txtEmpID")) = False Then
                Exit Sub
            End If

            'Check if Employee is linked to the VelroVio Online Owner account
            If HttpContext.Current.Session("Mode") = "HOST" Then
                ' In HOST mode, an owner cannot delete their own record. The IDs are compared
                ' after trimming.
                If HttpContext.Current.Session("IsOwner") = "-1" Then
                    If Trim(Session("txtEmpID")) = Trim(Session("gs_UserID")) Then
                        Alert.Show("This " & Session("gs_Employee_CusLabels_0") & " is linked to VelroVio Online Owner account and cannot be deleted.", "", False, "", Me.Page.Title)
                        Exit Sub
                    End If
                End If
                ' A non-empty OnlineActID means the employee is tied to an online account, and the
                ' delete stops with an alert.
                Dim sSQL As String = "SELECT OnlineActID FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("txtEmpID")), "'", "''") & "';"
                Dim sResult As String
                sResult = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
                If sResult <> "" Then
                    Alert.Show("This " & Session("gs_Employee_CusLabels_0") & " is linked to VelroVio Online account and cannot be deleted.", "", False, "", Me.Page.Title)
                    Exit Sub
                End If
            End If

            ' The grid is reloaded only when the Employee delete returns 0. The related deletes
            ' that follow run only in that case.
            iReturn = gf_DeleteRecord(Session("txtEmpID"), "EmployeeID", "Employee", Session("gs_DataProvider"), Session("cnGlobal"))

            ' The grid is reloaded at the current page before the related deletes run, so dt
            ' reflects the list without the employee.
            If iReturn = 0 Then

                ' Re-runs the stored list SQL at the current page.
                dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), gridEmp.CurrentPageIndex, CType(ddRows.SelectedValue, Int16), Session("MaximumRecords"), False)
                fp_RefreshGrid(dt, False, gridEmp.CurrentPageIndex)
                gridEmp.SelectedIndex = -1
            Else
                ' A non-zero result leaves all related tables untouched.
                Exit Sub
            End If
            '-- remove from webusers table
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), "DELETE FROM WebUsers WHERE EmployeeID = '" & Replace(Session("txtEmpID").Trim, "'", "''") & "' AND ProductID='" & Replace(Session("ProdCode").Trim, "'", "''") & "'")

            '-- removeitem from project control tables
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), "DELETE FROM ProjectControl WHERE ControlType=1 AND ControlID = '" & Replace(Session("txtEmpID").Trim, "'", "''") & "'")


            ' iReturn is overwritten by each call. Only the EmployeeGroupDetail result decides
            ' whether history and the hashtable are updated.
            iReturn = gf_DeleteRecord(Session("txtEmpID"), "EmployeeID", "SecurityTable", Session("gs_DataProvider"), Session("cnGlobal"))

            iReturn = gf_DeleteRecord(Session("txtEmpID"), "EmployeeID", "EmployeeGroupDetail", Session("gs_DataProvider"), Session("cnGlobal"))

            ' The ID is recorded as both the old and new value in the change history.
            If iReturn = 0 Then

                gp_ChangeIDHistoryAddRecord(1, "Employee", Session("txtEmpID"), Session("txtEmpID"), Session("gs_UserID").ToString())

                ' Rebuilds Session("hashtableEmpID") from the table reloaded above.
                fp_CopyEmpIDToHashtable(dt)
            End If

            Try
                ' A failure writing the event log is swallowed, so it cannot undo or report on a
                ' completed delete.
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Employee", "Delete", Session("txtEmpID").ToString.Trim & " ")
            Catch ex As Exception

            End Try
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            iReturn = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns False, after showing one alert, when the ID is the manager on any Client or Project
    ''' row. Otherwise it returns True.
    ''' </summary>
    Private Function lf_IsEmpManager(ByVal strID As String) As Boolean

        Dim strError As String = Nothing
        Dim sSQL As String
        Dim strCheck As String

        ' Doubling single quotes keeps the ID inside the SQL literal.
        sSQL = "SELECT EmployeeID FROM Client WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        strCheck = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
        If strCheck <> "" Then
            strError = "The " & Session("gs_Employee_CusLabels_0") & " is assigned as a " & Session("Client_CustomLabel") & " manager." & "Before deleting the " & Session("gs_Employee_CusLabels_0") & "," & "you should first assign a different " & Session("Client_CustomLabel") & " manager."
        End If

        ' The project check always runs, so a single alert can name both kinds of manager
        ' assignment.
        sSQL = "SELECT EmployeeID FROM Project WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        strCheck = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
        If strCheck <> "" Then
            ' strError is non-Nothing only if the client check matched. In that case, the combined
            ' client-and-project message replaces the client-only one.
            If Not strError Is Nothing Then
                strError = "The " & Session("gs_Employee_CusLabels_0") & " is assigned as a " & Session("gs_Project_CusLabels_0") & " manager and " & Session("Client_CustomLabel") & " manager." & "Before deleting the " & Session("gs_Employee_CusLabels_0") & "," & "you should first assign a different " & Session("gs_Project_CusLabels_0") & " manager " & " and " & Session("Client_CustomLabel") & " manager."
            Else
                strError = "The " & Session("gs_Employee_CusLabels_0") & " is assigned as a " & Session("gs_Project_CusLabels_0") & " manager." & "Before deleting the " & Session("gs_Employee_CusLabels_0") & "," & "you should first assign a different " & Session("gs_Project_CusLabels_0") & " manager."
            End If
        End If

        ' Only one alert is shown, whatever the number of matches.
        If Not strError Is Nothing Then
            Alert.Show(strError, "", False, "", Me.Page.Title)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Changing the row count goes back to page 0 before rebinding, so the old page index cannot go
    ''' past the new page count.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        gridEmp.CurrentPageIndex = 0
        gridEmp.PageSize = CType(ddRows.SelectedValue, Integer)
        ' Saves the index, which fp_GetEmployeeSettings reads back as NUMBER_OF_ROWS_EMPLOYEE.
        gf_WriteSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_EMPLOYEE", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))
        fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)
        gridEmp.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Paging re-runs the stored SQL for the new page without rebuilding filters or the count.
    ''' </summary>
    Private Sub gridEmp_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridEmp.PageIndexChanged

        gridEmp.CurrentPageIndex = e.NewPageIndex
        Session("emp_PageNumber") = e.NewPageIndex
        'Bind datagrid
        dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), e.NewPageIndex, CType(ddRows.SelectedValue, Int16), Session("MaximumRecords"), False)
        ' fp_BindGrid also refreshes the ID hashtable for the new page.
        fp_BindGrid(gridEmp, dt)
        gridEmp.SelectedIndex = -1

    End Sub

    ''' <summary>
    ''' Toggles direction on repeated clicks of the same column and starts any new column ascending.
    ''' For example, clicking EmpLName twice gives "EmpLName ASC" and then "EmpLName DESC".
    ''' </summary>
    Private Sub gridEmp_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridEmp.SortCommand

        Dim sSortOrder As String

        ' The comparison uses the field from the previous sort, which is saved only after binding
        ' below.
        If Session("fs_EmpLastSortField") = e.SortExpression.ToString Then
            If Session("fs_EmpLastSortOrder") = "ASC" Then
                sSortOrder = e.SortExpression.ToString & " DESC"
                Session("fs_EmpLastSortOrder") = "DESC"
            Else
                sSortOrder = e.SortExpression.ToString & " ASC"
                Session("fs_EmpLastSortOrder") = "ASC"
            End If
        Else
            sSortOrder = e.SortExpression.ToString & " ASC"
            Session("fs_EmpLastSortOrder") = "ASC"
        End If

        Session("EmpSortField") = e.SortExpression.ToString

        ' The leading space keeps the clause separate when it is concatenated to the stored
        ' SELECT.
        Session("fs_EmpOrderBy") = " ORDER BY " & sSortOrder
        ' Rebuilds the statement from the filter-only SELECT saved by fp_PopulateEmpGrid. Filters
        ' and search therefore persist across sorts.
        Session("fs_EmpsSQL") = Session("fs_EmpSelect") & Session("fs_EmpWhere") & Session("fs_EmpOrderBy") & ";"

        dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), gridEmp.CurrentPageIndex, CType(ddRows.SelectedValue, Int16), Session("MaximumRecords"), False)

        fp_BindGrid(gridEmp, dt)
        ' Saved after binding, for the next click's toggle test.
        Session("fs_EmpLastSortField") = e.SortExpression.ToString
        gridEmp.SelectedIndex = -1

        ' Stores the field and direction without "ORDER BY". fp_GetEmployeeSettings adds the
        ' prefix on the next visit.
        gf_WriteSettings(Session("cnGlobal"), "EMP_GRID_SORTFLD", sSortOrder, True, Session("gs_UserID").ToUpper)

    End Sub

    ''' <summary>
    ''' Rebinds a table the caller has already loaded. With pGetAll it rebuilds from scratch
    ''' instead; a page index of -1 skips binding.
    ''' </summary>
    Private Sub fp_RefreshGrid(ByVal pDataTable As DataTable, Optional ByVal pGetAll As Boolean = False, Optional ByVal pCurrentPageIndex As Integer = 0, Optional ByVal pSkipRowIndexing As Boolean = True)

        ' A full rebuild re-runs both queries at the grid's current page.
        If pGetAll = True Then

            fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)

        Else

            If pCurrentPageIndex <> -1 Then
                ' The count saved by fp_PopulateEmpGrid is reused, so paging stays correct without
                ' a new count query.
                gridEmp.VirtualItemCount = Session("EmployeeVirtualCount")

                ' Page 0 combined with a CurrentPageNo parameter means the page number came from
                ' the return URL.
                If pCurrentPageIndex = 0 And Page.Request.Params("CurrentPageNo") <> "" Then
                    gridEmp.CurrentPageIndex = CType(Page.Request.Params("CurrentPageNo"), Integer)
                Else
                    gridEmp.CurrentPageIndex = pCurrentPageIndex
                End If

                gridEmp.PageSize = CType(ddRows.SelectedValue, Integer)
                Call gp_BindGrid(gridEmp, pDataTable)

                ' Restores the selection only when the caller asks for it and the URL carries
                ' rowIndex.
                If pSkipRowIndexing = False Then
                    If Page.Request.Params("rowIndex") <> "" Then
                        Me.ViewState("rowIndex") = Page.Request.Params("rowIndex")

                        ' A record whose Status parameter is not Active does not appear in the
                        ' active-only list, so no row is selected.
                        If Page.Request.Params("Status") <> "Active" And chk_Status.Checked = True Then
                            gridEmp.SelectedIndex = -1

                        Else

                            'alw to work with computed index, incase of paging index > PageSize
                            If CInt(Me.ViewState("rowIndex")) >= gridEmp.PageSize Then
                                ' Turns an absolute index into one within the page. For example,
                                ' rowIndex 25 on page index 1 with size 20 selects row 5.
                                gridEmp.SelectedIndex = CInt(Me.ViewState("rowIndex")) - (gridEmp.CurrentPageIndex * gridEmp.PageSize)
                            Else
                                gridEmp.SelectedIndex = Me.ViewState("rowIndex")
                            End If

                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Filter changes restart at page 0 and rebuild both queries, since the count changes with the
    ''' filter.
    ''' </summary>
    Protected Sub chk_Status_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_Status.CheckedChanged
        gridEmp.CurrentPageIndex = 0
        fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)
        gridEmp.SelectedIndex = -1
        ' Saves "1" or "0", which fp_GetEmployeeSettings converts back to the checkbox state.
        If chk_Status.Checked Then
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_EMPLOYEE", "1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_EMPLOYEE", "0", True, UCase(Session("gs_UserID")))
        End If
    End Sub

    ''' <summary>
    ''' Runs just before rendering, so the print link reflects the Use flag even if earlier code
    ''' changed it.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles MyBase.PreRender
        lnkPrint.Enabled = Session("AllowToUse_Emp")
    End Sub

    ''' <summary>
    ''' Unload runs after the response is rendered, so this does not affect the current output.
    ''' Page_Load sets the value again from the session on every request.
    ''' </summary>
    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles MyBase.Unload
        lnkNew.Enabled = True
    End Sub

    ''' <summary>
    ''' Saves display settings first, so the list comes back the same after the new-record page.
    ''' EmployeeView is opened without an EmployeeID.
    ''' </summary>
    Protected Sub lnkNew_Click(sender As Object, e As EventArgs) Handles lnkNew.Click
        fp_SaveDisplaySettings()
        Response.Redirect("EmployeeView.aspx")
    End Sub

    ''' <summary>
    ''' Header tooltips are set when items are created, so they apply before data binding.
    ''' </summary>
    Private Sub gridEmp_ItemCreated(sender As Object, e As DataGridItemEventArgs) Handles gridEmp.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            ' The label and "ID" are joined with no space between them.
            e.Item.Cells(1).ToolTip = Session("gs_Employee_CusLabels_0") & "" & "ID"
            e.Item.Cells(2).ToolTip = "Department"
            e.Item.Cells(3).ToolTip = "Last Name"
            e.Item.Cells(4).ToolTip = "First Name"
            e.Item.Cells(5).ToolTip = "Title"
        End If
    End Sub

    ''' <summary>
    ''' Loads non-vendor employee groups into Session("EmployeeGroupDataTable") as ID and NAME
    ''' pairs. It also replaces the dt field.
    ''' </summary>
    Private Sub fp_GetEmployeeGroups()
        Dim sSQL As String = String.Empty

        ' Each provider gets its own concatenation syntax, but both produce "EGID |. EGName |.
        ' flag". For example, group G1 named Field and inactive gives "G1 |. Field |. -1".
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            sSQL = "SELECT  EGID + ' |. ' +coalesce(EGName,'') + ' |. ' + (CASE WHEN EmployeeGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, EGName AS NAME from EmployeeGroup where IsVendorGroup=0;"
        Else
            ' The doubled quotes produce literal double quotes, the string delimiter in this
            ' provider's syntax.
            sSQL = "SELECT  EGID & "" |. ""  & EGName& "" |. ""  & IsInActive AS ID, EGName AS NAME from EmployeeGroup where IsVendorGroup=0;"
        End If

        Try
            ' Reads the first page of up to 100 groups.
            dt = gf_GetDataTable(Session("cnGlobal"), sSQL, 0, 100, Session("MaximumRecords"), False)
            Session("EmployeeGroupDataTable") = dt
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally

        End Try

    End Sub

    'Print Employee 
    Private Sub fp_PrintReport(ByVal reportName As String)

        ' Report paths are relative to Session("ReportsPath"). Each print handler passes a path
        ' that starts with a backslash.
        Dim rptName As String
        Dim rptSelect As String

        rptName = Session("ReportsPath") & reportName
        rptSelect = ""

        If chk_Status.Checked = True Then  ' check for active employee status
            ' The active-only filter also keeps rows with status 'Main', written in the report's
            ' own selection-formula syntax.
            rptSelect = "({Employee.Status}='Active' OR {Employee.Status}='Main')"
        End If

        ' The selection formula is empty when the checkbox is off, so the report is not filtered
        ' by status.
        gp_PrintReportWithFilters(rptName, rptSelect, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' All print handlers use the checkbox state at click time, not the state when the grid was
    ''' last loaded.
    ''' </summary>
    Private Sub lnkPrintEmpDetailList_Click(sender As Object, e As EventArgs) Handles lnkPrintEmpDetailList.Click
        'Following sub call would the call the function which create the report and then open it to the designated folder by gs_WebSuiteClientFolder
        fp_PrintReport("\Employee\Employee Master File(detail).rpt")
    End Sub

    Private Sub lnkPrintEmpPerformance_Click(sender As Object, e As EventArgs) Handles lnkPrintEmpPerformance.Click
        'Following sub call would the call the function which create the report and then open it to the designated folder by gs_WebSuiteClientFolder
        fp_PrintReport("\Employee\Employee Performance Tab.rpt")
    End Sub

    Private Sub lnkPrintEmpTCardSumm_Click(sender As Object, e As EventArgs) Handles lnkPrintEmpTCardSumm.Click
        'Following sub call would the call the function which create the report and then open it to the designated folder by gs_WebSuiteClientFolder
        fp_PrintReport("\Employee\Employee Time Card Summary.rpt")
    End Sub

    Private Sub lnkPrintEmpVacHolCmp_Click(sender As Object, e As EventArgs) Handles lnkPrintEmpVacHolCmp.Click
        'Following sub call would the call the function which create the report and then open it to the designated folder by gs_WebSuiteClientFolder
        fp_PrintReport("\Employee\Employee Vac Sick Holiday(Comparison).rpt")
    End Sub

    Private Sub lnkPrintEmpGrps_Click(sender As Object, e As EventArgs) Handles lnkPrintEmpGrps.Click
        'Following sub call would the call the function which create the report and then open it to the designated folder by gs_WebSuiteClientFolder
        fp_PrintReport("\Employee\Employee Master File By Groups.rpt")
    End Sub

    Private Sub lnkPrintEmpDailTCard_Click(sender As Object, e As EventArgs) Handles lnkPrintEmpDailTCard.Click
        'Following sub call would the call the function which create the report and then open it to the designated folder by gs_WebSuiteClientFolder
        fp_PrintReport("\Employee\Employee Time Card(daily).rpt")
    End Sub

    ''' <summary>
    ''' As with the other report links, the user's row filtering and search do not reach the report.
    ''' Only the status formula is passed.
    ''' </summary>
    Private Sub lnkPrintEmpMonTCard_Click(sender As Object, e As EventArgs) Handles lnkPrintEmpMonTCard.Click
        'Following sub call would the call the function which create the report and then open it to the designated folder by gs_WebSuiteClientFolder
        fp_PrintReport("\Employee\Employee Time Card(Monthly).rpt")
    End Sub

End Class
