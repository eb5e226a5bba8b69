' Loads and secures the vendor edit page. Page_Init wires five custom-field text boxes into a
' clsCustomFields helper. Page_Load checks the session and module permission, then on first load
' fills lists and security state and shows either an existing vendor or a blank new one.
' fp_GetVendorSecurity turns the permission string into Session flags, and
' fp_ImplementVendorSecurity applies those flags to controls, so it must run after it. The mode is
' kept in Session("EmpMode") and copied to ViewState("VenOPMode"), and whether txtEmpID is enabled
' tells later code whether the record is new or existing.
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class Vendor_VendorEdit
    Inherits BasePage

#Region "Page Events"
    'Issue 11949 Change Custom lbl from Code
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The five text boxes in the array below must match this count.
        gi_CustomCount = 5 'Here gi_CustomCount is no of cutom filed
        objCustomUIVendor = New clsCustomFields
        objCustomUIVendor.CustomTextBoxes = New TextBox() {txtEmpOther1, txtEmpOther2, txtEmpOther3, txtEmpOther4, txtEmpOther5}
        objCustomUIVendor.CustomModuleID = "Vendor"
        ' The helper is told about postback here because Page_Init runs before Page_Load has any
        ' other chance to pass it along.
        objCustomUIVendor.IsPagePostBack = Page.IsPostBack
    End Sub
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A Session("ID") that no longer matches the live session ID marks a renewed session, so
        ' the mode saved in ViewState on the previous request is restored and a security reload is
        ' flagged.
        If Session("ID") <> Session.SessionID Then
            Session("EmpMode") = ViewState("VenOPMode")
            ViewState("VenSessionRenew") = "True"
        End If
        gp_HandleSessionTimeout(ViewState)
        ' Checked again after gp_HandleSessionTimeout so that a session it could not repair stops
        ' the response with the expiry message.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Without the vendor module permission, only the permission message is written and
        ' processing ends.
        If Session("MainSecurity_Vendor") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        txtDecPlaces.Value = Session("No_Decimals")

        gp_AddGlobalClientVar(Me.Page)

        PanelToShow.Style.Add("visibility", "hidden")


        ' On a renewed session, the security flags and custom labels are rebuilt from the
        ' database, because the old Session values are gone.
        If ViewState("VenSessionRenew") = "True" Then
            fp_GetEmployeeSecurity(Session("gs_UserID").ToString) 'code added for ticket 7488 on 20100824
            fp_GetVendorSecurity(Session("gs_UserID").ToString)
            fp_ImplementVendorSecurity()
            fp_GetVendorCustomLabel()
            ViewState("VenSessionRenew") = False
        End If

        If Not Page.IsPostBack Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                chkWebUser.Style.Add("display", "none")
                chkEmpBQUser.Style.Add("display", "none")
            End If
            fp_FillEmpSecurity() ' code added for ticket 7295 on 20100721
            ' Builds a lower-case short date pattern with a two-digit year, so "M/d/yyyy" becomes
            ' "m/d/yy" for client script.
            currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            Session("EmpMode") = ""

            lblEmpDep.Text = Session("CompanyCustomLabel").ToString + ":"
            fp_GetEmployeeSecurity(Session("gs_UserID").ToString) 'code added for ticket 7488 on 20100824
            fp_FillEmpSecurity() ' code added for ticket 7295 on 20100721
            fp_GetVendorSecurity(Session("gs_UserID").ToString)
            fp_ImplementVendorSecurity()
            Session("fs_EmpLastSortOrder") = "ASC"

            ' Totals
            fp_RefreshVendorTotals()
            fp_GetVendorCustomLabel()
            fp_GetEmployeeSettings()
            fp_SetDefaultCulture()       ' code added for Ticket #7371 on 8/6/2010
            fp_FillDropdownLists()
            fp_FillReminderForDD()
            fp_FillCurrencyDD()

            'issue 3096: new vendor screen was not displaying terms for new vendors
            gp_FillTermsCombo(ddVendorTerm, True, True)


            ' code added for ticket 7449 on 20100823
            fp_BuildRemindersFor_DataTable()
            ' code added for ticket 7635 on 20091018
            gp_fillAccountsCombo(ddAccountsPayable, 0, "", False, False)

            If Request.Params("EmployeeID") <> Nothing AndAlso Request.Params("EmployeeID") <> "''" Then 'Added for Ticket 7258

                ' The row index and page number are stored so the caller's list position can be
                ' restored, and Integer.Parse throws if pRowindex or RowIndexForSelection is not
                ' numeric.
                If Request.Params("pRowindex") <> Nothing Then
                    ViewState("rowIndex") = (Integer.Parse(Request.Params("pRowindex")))
                    ViewState("RowIndexForSelection") = Integer.Parse(Request.Params("RowIndexForSelection"))
                    ViewState("CurrentPageNo") = Request.Params("CurrentPageNo")
                End If
                fp_ProcessSessionVariables(True, True, Request.Params("EmployeeID").ToString.Trim, False)
                txtEmpCR.Attributes.Add("onblur", "javascript:getFeeScheduleDetail();")
                hdnVenEditFocus.Value = 3
            Else
                fp_ClickNew()
                'Ticket #7733
                txtEmpCR.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCR')")
                lnkNew.Enabled = False
            End If
            fp_HideShowControls()
            fp_ControlAttributes()
            fp_EnableDisableControls()

            lnkAttachFiles.ToolTip = gf_GetLinkFilesCount(5, txtEmpID.Text.Trim, 0)
            lnkViewTasks.ToolTip = gf_GetTodoListsCount(1, txtEmpID.Text.Trim, 0)

            chkFilters.Checked = gf_GetSettings(Session("cnGlobal"), "FILTER_SWITCH_VEN", "0", True, Session("gs_UserID").ToString)
        Else
            ' On postback, a pending clone ID is cleared so that it is used only on the request
            ' that set it.
            If Session("NewECloneID") <> "" Then
                Session("NewECloneID") = ""
            End If
        End If

        txtEmpID.Enabled = False

        ' In edit mode, Save follows the update permission, overriding what
        ' fp_ImplementVendorSecurity set earlier.
        If Session("EmpMode") = "Edit" Then
            lnkSave.Enabled = Session("AllowUpdate_Vendor")
            lnkAttachFiles.ToolTip = gf_GetLinkFilesCount(5, txtEmpID.Text.Trim, 0)
            lnkViewTasks.ToolTip = gf_GetTodoListsCount(1, txtEmpID.Text.Trim, 0)
        End If

        If Session("EmpMode") = "Edit" Then
            txtEmpID.Enabled = False
        Else
            txtEmpID.Enabled = True
        End If

        ' For an Int16, Nothing is 0, so a stored setting of 0 also falls back to 2 decimal
        ' places.
        Dim lintDec As Int16 = gf_GetSettings(Session("cnGlobal"), "MODULE_MISC_DECIMAL_PLACES", "2", False, "")
        If lintDec <> Nothing Then
            Session("Decimal_Places") = lintDec
        Else
            Session("Decimal_Places") = 2
        End If

        fp_FillList()
        ' as security changes are included, this condition is added
        If Not Session("gs_UserID").ToString = "SUPERVISOR" Then
            ' For users other than SUPERVISOR, the security dropdown is enabled only when the main
            ' security permission is on and the vendor sub-setting also allows it.
            If Session("MainSecurity_SECURITY") Then
                ddEmpSecurity.Enabled = gf_GetSingleSecuritySetting(SecurityModuleID.Security, SecuritySubModules.Vendors)
            Else
                ddEmpSecurity.Enabled = Session("MainSecurity_SECURITY")
            End If
        End If

        ' The ID is wrapped in single quotes; an empty ID yields EmployeeID='' and reopens the
        ' page in new mode.
        Session("ReturnURL") = "Vendor\VendorEdit.aspx?EmployeeID='" & txtEmpID.Text.Trim() & "' "

        ViewState("VenOPMode") = Session("EmpMode")
        currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

    End Sub
#End Region

#Region "Page Methods"

    ''' <summary>
    ''' The role list gets four fixed entries whose values are their array positions 0 to 3, and the
    ''' vendor type list gets one entry per VendorType name, shown with underscores turned into
    ''' spaces.
    ''' </summary>
    Private Sub fp_FillDropdownLists()
        Dim arrString() As String = {"Default", "Principal/Management", _
                                  "Billing", "Time and Expense"}
        Dim lobjDataTable As DataTable = New DataTable
        lobjDataTable.TableName = "VenRoleTable"
        lobjDataTable.Columns.Add("VenRole")
        lobjDataTable.Columns("VenRole").AllowDBNull = True
        lobjDataTable.Columns.Add("VenRoleIndex")
        lobjDataTable.Columns("VenRoleIndex").AllowDBNull = False

        Dim liCnt As Int16
        Dim lobjDRowNew As DataRow
        For liCnt = 0 To 3
            lobjDRowNew = lobjDataTable.NewRow
            lobjDRowNew("VenRoleIndex") = liCnt
            lobjDRowNew("VenRole") = arrString(liCnt)
            lobjDataTable.Rows.Add(lobjDRowNew)
        Next

        ddEmpRole.DataSource = lobjDataTable
        ddEmpRole.DataTextField = "VenRole"
        ddEmpRole.DataValueField = "VenRoleIndex"
        ddEmpRole.DataBind()
        lobjDataTable = Nothing


        Dim dt As New DataTable
        dt.Columns.Add("Text")
        dt.Columns.Add("Value", Type.GetType("System.Int32"))
        For Each stringName As String In [Enum].GetNames(GetType(VendorType))
            ' The value is the enum's numeric value, stored in the Int32 column; a name such as
            ' A_B displays as "A B".
            dt.Rows.Add(stringName.ToString().Replace("_", " "), [Enum].Parse(GetType(VendorType), stringName))
        Next
        ddVendorType.DataSource = dt
        ddVendorType.DataTextField = "Text"
        ddVendorType.DataValueField = "Value"
        ddVendorType.DataBind()
        dt.Dispose()

    End Sub

    ''' <summary>
    ''' Task links work only for an existing vendor, which is signalled by a disabled ID box.
    ''' </summary>
    Private Sub fp_EnableDisableControls()

        If Not txtEmpID.Enabled Then
            lnkTasks.Enabled = True
            lnkViewTasks.Enabled = True
        Else
            lnkTasks.Enabled = False
            lnkViewTasks.Enabled = False
        End If

    End Sub
    ' code added for ticket 7379 on 20100826
    Private Sub fp_GetVendorSecurity(ByVal UID As String)

        Dim index As Short

        Dim arrsec(15) As Byte
        Dim liPos As Short

        Session("AllowRead_Vendor") = True
        Session("AllowUpdate_Vendor") = True
        Session("AllowDelete_Vendor") = True
        Session("AllowAddNew_Vendor") = True
        Session("AllowReadUpdateDel_For_Emp") = True
        Session("AllowUpdateVendorGroup") = True
        Session("AllowShowReminder") = True
        Session("AllowReadRate") = True
        Session("AllowToReadHistoryVendor") = True
        Session("AllowToReadDetailTab") = True
        Session("showCostOnAccountTabven") = True
        For liPos = 0 To arrsec.Length - 1
            ' The string "1" is converted to the byte 1, so all sixteen slots default to allowed.
            arrsec(liPos) = "1"
        Next

        If Session("gb_SecurityOn") = True Then


            Dim strSecurityString As String

            strSecurityString = gf_GetSecuritySettings(29, UID, Session("cnGlobal"), True, False)

            ' Each pass fills empty fields with 1, but adjacent empties need more than one pass:
            ' "|0||||1|" becomes "|0|1||1|1|" and then "|0|1|1|1|1|".
            strSecurityString = strSecurityString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            If Left(strSecurityString, 1) = "|" Then
                ' Drops the first and last characters, so "|0|1|1" (length 6) becomes "0|1|1".
                strSecurityString = Mid(strSecurityString, 2, strSecurityString.Length - 2)
            End If

            Try
                ' Stepping by 2 reads only the single-character flags between the separators, so
                ' each flag must be one character.
                For liPos = 0 To Len(Trim(strSecurityString)) - 1 Step 2
                    Try
                        ' The slot is reset to 1 first, so a character that fails conversion to
                        ' Byte leaves it allowed, and an index past 15 is ignored by the empty
                        ' catch.
                        arrsec(index) = "1"
                    Catch
                    End Try
                    Try
                        arrsec(index) = strSecurityString.Substring(liPos, 1)
                    Catch
                    End Try
                    index += 1
                Next
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            End Try


            ' Slot 0 is read permission; without it the page writes the permission message and
            ' stops.
            If arrsec(0) = 0 Then Session("AllowRead_Vendor") = False

            If Session("AllowRead_Vendor") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            If arrsec(1) = 0 Then Session("AllowUpdate_Vendor") = False
            If arrsec(2) = 0 Then Session("AllowDelete_Vendor") = False
            If arrsec(3) = 0 Then Session("AllowAddNew_Vendor") = False
            If arrsec(4) = 0 Then Session("AllowReadUpdateDel_For_Emp") = False
            If arrsec(6) = 0 Then Session("AllowUpdateVendorGroup") = False
            ' These four are set back to allowed so that only slots 10 to 13 decide them.
            Session("AllowShowReminder") = True
            Session("AllowReadRate") = True
            Session("AllowToReadHistorytab") = True
            Session("AllowToReadDetailTab") = True
            If arrsec(10) = 0 Then Session("AllowShowReminder") = False
            If arrsec(11) = 0 Then Session("AllowReadRate") = False
            If arrsec(12) = 0 Then Session("AllowToReadHistoryVendor") = False
            If arrsec(13) = 0 Then Session("AllowToReadDetailTab") = False
            If arrsec(14) = 0 Then Session("showCostOnAccountTabven") = False

        End If
    End Sub

    ''' <summary>
    ''' Applies the Session flags from fp_GetVendorSecurity to the controls, so it must run after
    ''' that method.
    ''' </summary>
    Private Sub fp_ImplementVendorSecurity()

        lnkNew.Enabled = Session("AllowAddNew_Vendor")
        lnkClone.Enabled = Session("AllowAddNew_Vendor")

        ' An enabled ID box means a new vendor, so Save needs add permission; otherwise it needs
        ' update permission.
        If txtEmpID.Enabled Then
            lnkSave.Enabled = Session("AllowAddNew_Vendor")
        Else
            lnkSave.Enabled = Session("AllowUpdate_Vendor")
        End If
        ' When the flag was never set, the group controls keep their current state.
        If Session("AllowUpdateVendorGroup") IsNot Nothing Then
            If Session("AllowUpdateVendorGroup") = True Then
                txtVendorDefaultGroup.Enabled = True
                imgLstDefaultGroup.Enabled = True
            Else
                txtVendorDefaultGroup.Enabled = False
                imgLstDefaultGroup.Enabled = False
                ' Removing onclick also stops the client-side picker from opening, not just the
                ' server-side control.
                imgLstDefaultGroup.Attributes.Remove("onclick")
            End If
        End If

        'UAT-558
        If Not Session("showCostOnAccountTabven") Then
            ' Hides both cost columns, collapses their header cells to zero width and narrows and
            ' shifts the two tables, so the remaining amount columns keep a border and their
            ' alignment.
            Label51.Visible = Session("showCostOnAccountTabven")
            lblUnBilledAmt_Cost.Visible = Session("showCostOnAccountTabven")
            Label2.Visible = Session("showCostOnAccountTabven")
            lblBilledCost.Visible = Session("showCostOnAccountTabven")
            thc_CostofBilled.Style.Add("width", "0")
            Table2.Style.Add("border-left", "1px solid #808080")
            Table3.Style.Add("border-left", "1px solid #808080")
            thc_Unbilledcost.Style.Add("width", "0")
            Table2.Style.Add("width", "70%")
            Table3.Style.Add("width", "70%")
            Table2.Style.Add("left", "50px")
            Table3.Style.Add("left", "50px")
        End If
        'End UAT-558
    End Sub


#End Region


End Class
