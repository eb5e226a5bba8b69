' Builds the vendor and project pick lists for the vendor bill page and handles its close, cancel
' and new actions. fp_FillList queries active employees flagged IsSub, then the projects the user
' or the entered vendor may charge, and stores both tables in session under VendorBillsVendor and
' VendorBillsProject. The new action clears the form, fills defaults (bill number, today's date, a
' due date 30 days out) and switches the toolbar links to edit state. Cancel reloads the first
' vendor bill the database returns and restores the links from the session permission flags. Both
' actions end with fp_FillList and fp_FillActExpItems, so the lists match the new form state.
Option Strict Off
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.HttpServerUtility

Partial Class frmVendorBills
    Inherits BasePage

#Region " Page Event Handlers "

#Region "fp_FillList"

    ''' <summary>
    ''' Rebuilds both dropdown sources on each call; any exception goes to gp_ExceptionHandler, and
    ''' the session entries set before the failure are kept.
    ''' </summary>
    Private Sub fp_FillList()

        Dim lOleDbCommand As OleDbCommand
        Dim ltblResult As DataTable = Nothing
        Dim lsSql As String = ""
        Dim lsEmpFilter As String
        Dim lsProjFilter As String
        Dim lRecAffect As Integer
        Dim lsEmpControlID As String = String.Empty
        Dim lbFromOnlyControlledProjects As Boolean = False

        Try
            ' The "SQL" provider joins with + and wraps each part in coalesce, so a null name part
            ' becomes empty instead of nulling the whole label. The other dialect joins with & and
            ' uses double-quoted literals. Either way a row reads like "E01 |. Last |. First |. M
            ' |. Title |. Company".
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSql = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') + ' |. ' + coalesce(EmpCompany,'')  as ID"
            Else
                lsSql = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle  & "" |. "" &  EmpCompany as ID"
            End If

            ' IsSub = -1 is the true value for these flags, and a null Status counts as active.
            lsSql = lsSql & " FROM Employee WHERE ( IsSub = -1 AND (Status IS NULL OR Status='Active')) "

            lsEmpControlID = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))

            ' Only one trailing comma is removed, so a setting of "'E01','E02'," becomes
            ' "'E01','E02'" and yields "AND EmployeeID IN ('E01','E02')". The setting is inserted
            ' as is, so it must already be a valid quoted SQL list.
            If lsEmpControlID.EndsWith(",") Then
                lsEmpControlID = lsEmpControlID.Substring(0, lsEmpControlID.Length - 1)
            End If

            ' The stored filter applies only while the filter checkbox is ticked; an empty setting
            ' adds no condition.
            If chkFilters.Checked = True Then
                If lsEmpControlID <> "" Then
                    lsSql = lsSql & " AND EmployeeID IN (" & lsEmpControlID & ") "
                End If
            End If

            lsSql = lsSql & " ORDER BY EmployeeID;"

            ltblResult = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSql, 1, 10, Session("MaximumRecords"), True)
            ' Whatever the query returns replaces the previous vendor list in session.
            Session("VendorBillsVendor") = ltblResult

            'project drp down
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSql = "SELECT ProjectID + ' |. ' + coalesce(ProjectName,'') AS ID FROM Project "
            Else
                lsSql = "SELECT ProjectID & "" |. ""  & ProjectName AS ID FROM Project "
            End If

            ' Employee control applies only when it is not skipped, security is on and the user is
            ' not SUPERVISOR; all three must hold. Otherwise the project list comes from one of
            ' the three branches below.
            If Session("giVB_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                ' Limits projects to those linked to the current user by EmployeeControl rows of
                ' ControlType 1; single quotes in the user ID are doubled to keep the literal
                ' intact.
                lsSql += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                lsSql = lsSql & " ON Project.ProjectID = EC.ControlID "
                lsSql = lsSql & " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "

                lsProjFilter = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                If lsProjFilter.EndsWith(",") Then
                    lsProjFilter = lsProjFilter.Substring(0, lsProjFilter.Length - 1)
                End If
                If chkFilters.Checked = True Then
                    If lsProjFilter <> "" Then
                        ' No space is added before AND here, so this relies on the WHERE clause
                        ' above ending in a space.
                        lsSql = lsSql & "AND ProjectID IN(" & lsProjFilter & ") "
                    End If
                End If
                lsSql = lsSql & "  ORDER BY ProjectID;"
            Else
                Dim lsProjWhereClause As String
                lsProjWhereClause = String.Empty
                ' Project control counts as off only when UseProjectCtrl is present and False. A
                ' missing value falls through to the vendor-based or plain branch.
                If Not IsNothing(Session("UseProjectCtrl")) AndAlso Session("UseProjectCtrl") = False Then

                    lsSql = lsSql & " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "
                    lsProjFilter = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                    If lsProjFilter.EndsWith(",") Then lsProjFilter = lsProjFilter.Substring(0, lsProjFilter.Length - 1)

                    If chkFilters.Checked = True Then
                        If lsProjFilter <> "" Then
                            lsSql = lsSql & "AND ProjectID IN(" & lsProjFilter & ") "
                        End If
                    End If
                    lsSql = lsSql & "  ORDER BY ProjectID;"

                ElseIf txtVendorID.Text.Trim <> "" Then

                    'Jet Sql
                    'Project control setup in payment method will over-ride the EmployeeControl (employee projects set up in security table)
                    'if project control is off. 
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSql = "SELECT ProjectID + ' |. ' + coalesce(ProjectName,'') AS ID  "
                    Else
                        lsSql = "SELECT ProjectID & "" |. ""  & ProjectName AS ID "
                    End If

                    lsSql = lsSql & "FROM (SELECT Project.ProjectID, Project.ProjectName "
                    lsSql = lsSql & "FROM Project "
                    lsSql = lsSql & "LEFT JOIN ProjectControl ON Project.ProjectID = ProjectControl.ProjectID "
                    ' The LEFT JOIN can repeat a project once per matching control row. The
                    ' conditions added further on keep only rows naming this vendor.
                    lsSql = lsSql & "WHERE (ProjectStatus = 'Active') AND ProjectControlOff = 0 "

                    lsProjWhereClause = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                    If lsProjWhereClause.EndsWith(",") Then
                        lsProjWhereClause = lsProjWhereClause.Substring(0, lsProjWhereClause.Length - 1)
                    End If
                    If chkFilters.Checked = True Then
                        If lsProjWhereClause <> "" Then
                            lsSql = lsSql & "AND Project.ProjectID IN(" & lsProjWhereClause & ") "
                            ' Records that the user filter was applied to the first set, so the
                            ' same IN list is added to the other two sets below.
                            lbFromOnlyControlledProjects = True
                        End If
                    End If

                    ' The vendor ID is trimmed and its quotes doubled before being compared with
                    ' ControlID.
                    lsSql = lsSql & " AND (ProjectControl.ProjectID IS NOT NULL) AND (ProjectControl.ControlType=1) "
                    lsSql = lsSql & " AND (ProjectControl.ControlID='" & txtVendorID.Text.Trim.Replace("'", "''") & "') "

                    lsSql = lsSql & " UNION ALL  SELECT Project.ProjectID, Project.ProjectName "
                    lsSql = lsSql & " FROM Project"
                    lsSql = lsSql & " Left Join"
                    lsSql = lsSql & " ("
                    lsSql = lsSql & " SELECT ProjectControl.ProjectID FROM ProjectControl  WHERE ControlType=1) "
                    ' The derived table lists every project having any ControlType 1 row. A null
                    ' match in the LEFT JOIN therefore marks an uncontrolled project.
                    lsSql = lsSql & " dProjectControl ON Project.ProjectID = dProjectControl.ProjectID  "
                    lsSql = lsSql & " WHERE (ProjectStatus = 'Active') AND (((dProjectControl.ProjectID) Is  Null)) AND ProjectControlOff = 0 "
                    If lbFromOnlyControlledProjects Then lsSql = lsSql & "AND Project.ProjectID IN(" & lsProjWhereClause & ") "
                    ' The first two sets are wrapped as derived table myProj, so the label
                    ' expression chosen above is applied once to both. No ORDER BY is added in
                    ' this branch.
                    lsSql = lsSql & ") as myProj "

                    lsSql = lsSql & "UNION ALL "


                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSql = lsSql & "SELECT ProjectID + ' |. ' + coalesce(ProjectName,'') AS ID  "
                    Else
                        lsSql = lsSql & "SELECT ProjectID & "" |. ""  & ProjectName AS ID "
                    End If

                    ' Projects with control switched off (-1) are open to every vendor regardless
                    ' of control rows.
                    lsSql = lsSql & "FROM Project WHERE ((ProjectStatus = 'Active') AND ProjectControlOff = -1) "
                    If lbFromOnlyControlledProjects Then lsSql = lsSql & "AND Project.ProjectID IN(" & lsProjWhereClause & ") "

                Else
                    ' With no vendor entered, all active or null-status projects are listed,
                    ' narrowed only by the optional user filter.
                    lsSql = lsSql & " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "
                    lsProjWhereClause = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                    If lsProjWhereClause.EndsWith(",") Then lsProjWhereClause = lsProjWhereClause.Substring(0, lsProjWhereClause.Length - 1)

                    If chkFilters.Checked = True Then
                        If lsProjWhereClause <> "" Then
                            lsSql = lsSql & "AND ProjectID IN(" & lsProjWhereClause & ") "
                        End If
                    End If
                    lsSql = lsSql & "  ORDER BY ProjectID;"
                End If
            End If
            ltblResult = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSql, 1, 10, Session("MaximumRecords"), True)
            ' Replaces the project list in session with the result of whichever branch was built.
            Session("VendorBillsProject") = ltblResult

        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False, "")
        Finally
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The link's caption acts as its mode: "Return" leaves the edit panel and restores the caption
    ''' to "Close". Any other caption closes the window through client script.
    ''' </summary>
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        MaintainScrollPositionOnPostBack = False
        If lnkClose.Text = "Return" Then
            Call HideControls("Hide Edit Panel")
            lnkClose.Text = "Close"
            chkChangeBillNo.Checked = False
            txtChangeBillNo.Visible = False
            chkChangeBillNo.Visible = False
            txtBillNo.Visible = True
            lnkUpdateVB.Visible = True
            lnkUpdateVB.Enabled = True
        Else
            ' A non-empty query string calls LogoutNavigator(true), otherwise
            ' LogoutNavigator(false). Both registrations share one key, so only one block is
            ' emitted per request.
            If Not Request.QueryString Is Nothing Then
                If Request.QueryString.Count > 0 Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Close Window", "<script language=Javascript> LogoutNavigator(true); </script>")
                    Exit Sub
                End If
            End If
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Close Window", "<script language=Javascript> LogoutNavigator(false); </script>")
        End If
    End Sub

#Region "fp_CancelVB()"

    ''' <summary>
    ''' Restores the toolbar to browse state: delete, submit and new follow the session permission
    ''' flags, save stays on and cancel is off.
    ''' </summary>
    Public Sub fp_CancelVB()
        lnkDelete.Enabled = Session("giVB_AllowDelete")
        lnkSubmit.Enabled = Session("giVB_AllowSubmit")
        lnkCancel.Enabled = False
        lnkNew.Enabled = Session("giVB_AllowAddNew")
        lnkSave.Enabled = True

    End Sub

#End Region

#Region "lnkCancel_Click()"
    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click

        Dim ls_VBID As String
        Dim ls_VBGuid As String
        fp_CancelVB()
        fp_ClearControls()
        ' "top 1" has no ORDER BY, so the bill shown is whichever row the database returns first.
        ' The number is also kept in ViewState for later postbacks.
        txtBillNo.Text = (gf_ExecuteQueryScalar("select top 1 BillNumber from VendorBill ", Session("cnGlobal"))).ToString()
        Me.ViewState("txtBillNo") = txtBillNo.Text
        ls_VBID = gf_ExecuteQueryScalar("select top 1 VendorBillID from VendorBill ", Session("cnGlobal"))
        ' The same ID drives the header details, the item grid from page 0 and
        ' fp_GetVendorBillIDJetSql.
        fp_VBDetails(ls_VBID)
        ls_VBGuid = ls_VBID
        fp_fillGridVendorBillItems(ls_VBGuid, 0)
        fp_GetVendorBillIDJetSql(ls_VBGuid)
        txtVendorID.Enabled = False

        Call HideControls("Hide Edit Panel")
        ' The lists are rebuilt after the vendor box is refilled, so the project query sees the
        ' reloaded bill's vendor.
        fp_FillList()
        fp_FillActExpItems()

    End Sub

#End Region

#Region "fp_clickNew"
    Private Sub fp_ClickNew()

        ' NewMode in session and the reset grid selections mark that no existing bill or item is
        ' selected.
        Session("NewMode") = True
        Me.ViewState("CheckPreviousTab_IsClickedFirstTime") = 0
        gridVendorBillsItems.CurrentPageIndex = 0
        gridPreviousVBs.SelectedIndex = -1

        txtVendorID.Enabled = True
        imgListVendorID.Visible = True
        lnkSave.Enabled = True
        lnkCancel.Enabled = True
        lnkDelete.Enabled = False
        lnkSubmit.Enabled = False
        imgSubmitVB.Visible = False
        lnkAttachFiles.Visible = False
        lnkPrint.Enabled = False
        txtVendorID.Focus()

        ' Import is enabled only when adding is allowed and the import permission is also set.
        If Session("giVB_AllowAddNew") = False Then
            lnkTD.Enabled = False
        Else
            lnkTD.Enabled = Session("giVB_AllowImport")
        End If


        txtBillNo.Text = ff_getVBNum(fs_VBInvNumFull, False)
        txtDate.Text = Today.ToShortDateString
        ' The due date is 30 days after today; for example, a bill dated on the 1st of a 31-day
        ' month gets a due date on the 31st.
        Dim ldtDate As DateTime = DateAdd(DateInterval.Day, 30, Today) ' I just assue it would be 30 days from now.
        txtDueDate.Text = ldtDate.ToShortDateString

        lnklistProjJournal.Enabled = False
        gridVendorBillsItems.SelectedIndex = -1
        ' Clearing these session GUIDs stops later item actions from targeting the bill that was
        ' on screen before.
        Session("ls_GridGuid") = Nothing
        Session("ls_GridVBGuid") = Nothing
        fp_AllowApprovedEdit(True)
        HideControls("Hide Grid")
        lnkClose.Text = "Close"
        pnlVBItemDetails.Style.Add("display", "none")
        LblDetails.Visible = False
        hrDetails.Style.Add("visibility", "hidden")
        txtChangeBillNo.Visible = False
        chkChangeBillNo.Visible = False
        chkChangeBillNo.Checked = False
        txtBillNo.Visible = True

        'Jet Sql
        fp_GetVendorBillIDJetSql("")
        lblRows.Style.Add("display", "none")
        ddRows.Style.Add("display", "none")
        lnkAttachFiles.Enabled = False
        lnkAttachFiles.Visible = False
        lblBalanceValue.Visible = False
        lblBalanceDisplay.Visible = False
        lnkUpdateVB.Visible = False
        lnkUpdateVB.Enabled = False



    End Sub

#End Region

#Region "lnkNew_click()"

    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_New()
    End Sub
    ''' <summary>
    ''' Order matters here: controls are cleared first, then fp_ClickNew fills the defaults, then
    ''' the bill number box loses its client-side handlers. The lists are rebuilt last, so the
    ''' project query sees the vendor box as it stands after the reset.
    ''' </summary>
    Private Sub fp_New()


        Session("NewMode") = True
        fp_ClearControls()
        fp_ClickNew()
        txtBillNo.Attributes.Remove("onkeyup")
        txtBillNo.Attributes.Remove("autocomplete")
        txtBillNo.Attributes.Remove("onblur")
        txtVendorID.Enabled = True
        imgListVendorID.Visible = True

        ' fp_isAddNewMode runs after the defaults are set, so the bill number from fp_ClickNew is
        ' not left blank when a list item was selected before clicking new.
        fp_isAddNewMode("E") 'fix for bill# blank when select list item and click new
        lnkNew.Enabled = Session("giVB_AllowAddNew")

        fp_FillList()
        fp_FillActExpItems()
    End Sub

#End Region

#End Region

End Class
