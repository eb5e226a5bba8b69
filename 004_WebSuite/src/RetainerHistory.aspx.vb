' Lets a signed-in user browse clients, expand a client to list its projects, and open one client
' or project to see its retainer activity: invoices that drew on a retainer ("Used"), retainer
' payments and retainer invoices ("Received"), and client and project retainer totals. Page_Load
' checks the session and the page permission, then on the first request restores the saved row
' count, computes permission flags into ViewState and binds the client grid. Selecting a client or
' project row stores its IDs in ViewState("ClientIDfromGrid") and ViewState("ProjectIDfromGrid").
' The Used grid, the totals and the Received grid are then rebuilt from those IDs, and the delete,
' memo, print and e-mail handlers read the same values. Query text and sort state are kept in
' Session and ViewState keys so that later paging and sorting postbacks can rebuild the same
' query.
Imports System.Data.OleDb
Public Class RetainerHistory
    Inherits BasePage

    ''' <summary>
    ''' Holds the last DataTable fetched by the sort and paging helpers just before it is bound. As
    ''' an instance field it lives only for the current request, and fp_NavigateToHome sets it to
    ''' Nothing.
    ''' </summary>
    Dim fdt As DataTable = New DataTable 'used  for sorting
    ' Vars for pagging and sorting
    Dim fs_MaxRecords As Integer
    Dim fdaDest As OleDbDataAdapter
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request. The two guards come first because Response.End stops the page, so
    ''' nothing below them runs for a timed-out or unauthorised user. On the first request the steps
    ''' are ordered: ddRows must be filled before fp_GetLastUserInfo selects a value in it, and
    ''' fp_ImplementRetainerHistSecurity must run before fp_PopulateClientGrid because the client
    ''' query reads ViewState("lbDisableEmployeeControlRH").
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The session is treated as valid only when the "ID" stored at sign-in still equals the
        ' current SessionID; otherwise the timeout message is written and the response ends.
        If Session("ID") <> Session.SessionID Then 'User is possibly Unauthenticated
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Session("MainSecurity_RetainerHistory") = False Then ' user does not have permission to view page.
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Page())

        If Not Page.IsPostBack Then
            gp_FillNumofGridRowsDropdown(ddRows)   'fill the number of rows drop down list
            ' Must follow the dropdown fill, because it sets ddRows.SelectedValue and that value
            ' has to match an item that already exists.
            fp_GetLastUserInfo() ' retrieve and implement the settings.

            fp_ImplementRetainerHistSecurity()

            ' Seeds the client-grid sort state that gridClientRH_SortCommand reads. With field
            ' ClientID and order ASC, the first click on the ClientID header matches the stored
            ' field and flips the order to DESC.
            Session("fs_ClieLastSortOrderRH") = "ASC"
            Session("fs_ClieLastSortFieldRH") = "ClientID"
            fp_PopulateClientGrid(gridClientRH.CurrentPageIndex)
            ' The page opens in list mode: client grid and filters shown, detail panel hidden, and
            ' lnkClose labelled "Close".
            HideControls("Hide Edit Panel")

            gp_MessageAlert(5, Page(), False)

            fp_ImplementCustomLabels()
            fp_SetControlAttributes()

        End If
        ' The memo panel is hidden again on every request, including postbacks.
        ' LinkBtnRetInvMemo_Click runs after Page_Load and overwrites these styles with display
        ' block, so the panel stays open only for the response to the request that opened it.
        pnlMemo.Style.Add("display", "none")
        pnlMemo.Style.Add("visibility", "hidden")
        pnlMemo.Style.Add("top", "20px")
    End Sub
    ''' <summary>
    ''' Prefixes fixed label text with the user-configurable client and project names held in
    ''' Session. If a label key is missing, the &amp; operator treats Nothing as an empty string, so
    ''' only the suffix such as " ID:" is shown. Column 6 of the Received grid takes the project
    ''' name, matching the ProjectID column that fp_gridRHReceived shows or hides.
    ''' </summary>
    Private Sub fp_ImplementCustomLabels()
        lblCliRetPaid0.Text = Session("Client_CustomLabel") & " Retainer Paid:"
        LblCRetApp0.Text = Session("Client_CustomLabel") & " Retainer Applied:"
        LblCliID0.Text = Session("Client_CustomLabel") & " ID:"
        lblClientRetAvail0.Text = Session("Client_CustomLabel") & " Retainer Available:"

        lblProjectRetAvlbl.Text = Session("gs_Project_CusLabels_0") & " Retainer Paid:"
        lblProjectRetAppld.Text = Session("gs_Project_CusLabels_0") & " Retainer Applied:"
        LblProjectID0.Text = Session("gs_Project_CusLabels_0") & " ID:"
        lblProjRetAvail0.Text = Session("gs_Project_CusLabels_0") & " Retainer Available:"

        LabelClientDetail.Text = Session("Client_CustomLabel") & " Details"
        LblProjectDetail.Text = Session("gs_Project_CusLabels_0") & " Details"
        GridRetHistReceived.Columns(6).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
    End Sub
    ''' <summary>
    ''' Adds client-side click handlers to the two lookup images. Each handler passes GetFullList
    ''' the id of the textbox it targets (txtProject or txtClient); fp_PopulateClientGrid reads
    ''' those textboxes when the matching filter checkbox is ticked.
    ''' </summary>
    Sub fp_SetControlAttributes()
        Me.imgLstProject.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=25&ReqObj=1&reqtextbxName=txtProject&flts=True','divFullList','txtProject','false');swapDivFullList('#txtProject');")
        Me.imgLstClient.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=5&ReqObj=0&reqtextbxName=txtClient&flts=True','divFullList','txtClient','false');swapDivFullList('#txtClient');")
    End Sub
    ''' <summary>
    ''' Restores the rows-per-page choice saved by fp_SaveDisplaySettings. On Error Resume Next
    ''' means any failure is ignored, including a stored value that is not in ddRows, and the
    ''' dropdown then keeps the selection it already had.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        On Error Resume Next
        Dim ls_string, ls_setting, ls_separator As String
        Dim la_strArray() As String

        ' The setting is one string split on this separator, and only its first field is used.
        ' fp_SaveDisplaySettings writes only the row count, so a stored "25" splits to {"25"} and
        ' ddRows selects 25.
        ls_separator = " .| "
        ' The setting is read under the upper-cased user ID, the same form fp_SaveDisplaySettings
        ' uses when writing it, so the two calls address the same record.
        ls_setting = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "RetainerHistory_DisplaySettings", "15", True, UCase(Session("gs_UserID")))
        ls_string = ls_setting
        la_strArray = Split(ls_string, ls_separator)

        If Not UBound(la_strArray) < 0 Then
            ddRows.SelectedValue = la_strArray(0)
        End If
    End Sub
    ''' <summary>
    ''' Persists the current rows-per-page value under the same setting name and upper-cased user ID
    ''' that fp_GetLastUserInfo reads. Every exception is swallowed, so a failed save never
    ''' interrupts closing the page or changing the row count.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim ls_settingname, ls_string As String

        Try
            ' If Session("gs_UserID") is Nothing, ToUpper throws, the Catch swallows it, and
            ' nothing is saved.
            ls_settingname = Session("gs_UserID").ToUpper
            ls_string = ""
            ls_string += ddRows.SelectedValue
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "RetainerHistory_DisplaySettings", ls_string, True, ls_settingname)
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Builds a four-slot permission array that starts with every slot set to 1 (allowed), so a
    ''' SUPERVISOR user, or any user while security is off, gets every permission. Slot 0 controls
    ''' deleting retainer invoices, and slot 1 sets ViewState("lbDisableEmployeeControlRH"), which
    ''' decides whether the list and detail queries are limited to projects the user controls
    ''' through EmployeeControl.
    ''' </summary>
    Private Sub fp_ImplementRetainerHistSecurity()
        Dim li_pos As Int16
        Dim la_arr(3) As Byte 'Byte
        Dim li_i As Int16
        Dim ls_string As String

        Try
            For li_i = 0 To la_arr.Length - 1
                la_arr(li_i) = CByte("1")
            Next

            ' And is not short-circuiting, so Session("gs_UserID").ToString runs even when
            ' security is off. Any exception here goes to the outer Catch, which leaves both
            ' ViewState flags unset.
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                'Get the security settings for the user if in security is on 
                ls_string = gf_GetSecuritySettings(39, Session("gs_UserID"), CType(Session("cnGlobal"), OleDbConnection), True, False)

                'Convert a database version 1 security settings into database version 2 security setting array
                'The database version 1 allowed access to view records that were assigned to a specific employee , 
                ls_string = ls_string.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                ' Mid from position 2 with length Len - 2 drops both the first and the last
                ' character, so the string is expected to be wrapped in "|" on both sides. Worked
                ' example: "|0||1|" becomes "|0|1|1|" after the Replace calls above, then "0|1|1"
                ' here. The loop below reads '0', '1' and '1' into slots 0 to 2, and slot 3 keeps
                ' its default of 1.
                If Left(ls_string, 1) = "|" Then ls_string = Mid(ls_string, 2, ls_string.Length - 2) 'Remove leading "|"

                ' Step 2 reads only positions 0, 2, 4 and so on, which assumes each flag is a
                ' single digit followed by a single "|" separator.
                For li_i = 0 To Len(Trim(ls_string)) - 1 Step 2

                    ' When the string holds more flags than the array has slots, li_pos passes
                    ' index 3 and the assignment throws. The empty Catch ignores this, so the
                    ' extra flags are dropped.
                    Try ' incase we are loading data with less items in them than our security array 
                        la_arr(li_pos) = CByte("1")
                    Catch ex As Exception
                    End Try

                    Try
                        ' A character that is not a digit makes CByte throw. The slot then keeps
                        ' the 1 assigned just above, so an unreadable flag counts as allowed.
                        la_arr(li_pos) = CByte(ls_string.Substring(li_i, 1))
                    Catch ex As Exception 'Database version 2 securities
                    End Try

                    li_pos = li_pos + 1 ' Increament the array position to place next persmission 

                Next
            End If
            ' CBool gives True for any non-zero byte, so flag "0" disables deleting. The same
            ' value also enables or disables the delete link directly.
            ViewState("AllowDeleteRetainerInvoice") = CBool(la_arr(0))
            LinkBtnDeleteRetInv.Enabled = la_arr(0)

            ' For the BAS and LITE product flavours the employee-control restriction is turned off
            ' whatever the stored flag says. Elsewhere, slot 1 = 1 also turns it off, and that is
            ' the default when no setting exists.
            If gs_ProdFlavor = "BAS" OrElse gs_ProdFlavor = "LITE" Then
                ViewState("lbDisableEmployeeControlRH") = True
            Else
                ViewState("lbDisableEmployeeControlRH") = CBool(la_arr(1))
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        ' Rebinds from page 0 using whatever filter checkboxes and textboxes are set at the time
        ' of the click.
        fp_PopulateClientGrid()
    End Sub
    ''' <summary>
    ''' Assembles the client list query from optional parts, stores it and binds one page of
    ''' gridClientRH. Session("fs_ClieSelectRH") keeps the SELECT with its filters but no ORDER BY,
    ''' which gridClientRH_SortCommand reuses. Session("fs_CliesSQLRH") keeps the full statement,
    ''' which gridClientRH_PageIndexChanged reuses. Every exception is swallowed, so a failed query
    ''' leaves the grid as it was.
    ''' </summary>
    Public Sub fp_PopulateClientGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False)

        Dim ls_sort As String
        Dim ldsClient As New DataSet
        Dim li_RowCount As Integer
        Dim ls_sqlCli As String
        Try
            ' Populate Client Grid
            ls_sqlCli = "SELECT Client.ClientID,Client.ClientCompany,Client.ClientFName,Client.ClientLName, Client.Status FROM Client "
            ' With employee control active, clients are limited to those owning at least one
            ' project the user controls (EmployeeControl rows with ControlType 1). DISTINCT keeps
            ' a client with several such projects from appearing more than once.
            If ViewState("lbDisableEmployeeControlRH") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ls_sqlCli += "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                ls_sqlCli += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                ls_sqlCli += "EmployeeControl.EmployeeID = '" & fp_SqlStr(Session("gs_UserID")) & "') EC2 "
                ls_sqlCli += "ON Project.ProjectID = EC2.ControlID) EC "
                ls_sqlCli += "ON Client.ClientID = EC.ClientID "
            End If
            ' ls_where starts as " WHERE " and switches to " AND " after the first condition is
            ' added. For example, a project filter plus "show active" gives "... WHERE
            ' Project.ProjectID = 'P1' AND Status='Active' ".
            Dim ls_where As String = " WHERE "
            If chkProject.Checked AndAlso txtProject.Text.Trim <> "" Then
                ' This join must come before any WHERE text, which is why the project filter is
                ' the first condition handled. Its ON clause is appended after the optional
                ' employee-control join.
                ls_sqlCli &= " INNER JOIN Project ON Client.ClientID = Project.ClientID "
                ls_sqlCli &= ls_where & "Project.ProjectID = '" & fp_SqlStr(txtProject.Text.Trim) & "'"
                ls_where = " AND "
            End If
            If chkShowActive.Checked Then
                ls_sqlCli += ls_where & "Status='Active' "
                ls_where = " AND "
            End If
            If chkClient.Checked AndAlso txtClient.Text.Trim <> "" Then
                ls_sqlCli &= ls_where & "Client.ClientID = '" & fp_SqlStr(txtClient.Text.Trim) & "'"
            End If

            Session("fs_ClieSelectRH") = ls_sqlCli

            ' Reuses the ORDER BY saved by the last client-grid header click, so refreshing,
            ' filtering or changing the row count keeps the user's sort. With no saved sort the
            ' list is ordered by ClientID ascending.
            If Session("fs_ClieOrderByRH") <> "" Then
                ls_sort = Session("fs_ClieOrderByRH")
            Else
                ls_sort = " ORDER BY Client.ClientID ASC"
            End If

            Session("fs_CliesSQLRH") = ls_sqlCli & ls_sort & ";"
            ' Appending "" turns a missing Session value into an empty string, so the header text
            ' is replaced only when a custom client label exists.
            If Session("Client_CustomLabel") & "" <> "" Then 'Already  Custom Label
                gridClientRH.Columns(2).HeaderText = Session("Client_CustomLabel") & " ID"
            End If
            ' Binds the requested page using the row count chosen in ddRows. The fourth argument
            ' is True here on each full rebuild, while gridClientRH_PageIndexChanged passes False
            ' when it reuses the stored query.
            gp_BindGridAndHandlePaging(gridClientRH, PageNumber, Session("fs_CliesSQLRH"), True, ddRows.SelectedValue, False, Nothing)

        Catch ex As Exception
        Finally
            ls_sqlCli = Nothing
            ls_sort = Nothing
            li_RowCount = Nothing
            ldsClient.Dispose()
            ldsClient = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Thin wrapper that lets this page's sort and paging code bind through the shared gp_BindGrid.
    ''' </summary>
    Private Sub fp_BindGrid(ByVal pgridClient As DataGrid, ByVal pDT As DataTable)

        gp_BindGrid(pgridClient, pDT)

    End Sub
    ''' <summary>
    ''' For every data row it runs one COUNT query for that client's projects and shows the plus
    ''' image when the count is above zero. gridClientRH_ItemCommand treats this image URL as the
    ''' row's expand/collapse state, so only rows given the plus image can be expanded.
    ''' </summary>
    Protected Sub gridClientRH_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridClientRH.ItemDataBound

        Try

            If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.EditItem Or
                     e.Item.ItemType = ListItemType.AlternatingItem Then

                'Check to see if project exists for this client, if so, then add +/- 
                Dim lcntRow As Integer = CType(gf_ExecuteQueryScalar("SELECT Count(ProjectID) FROM Project WHERE ClientID = '" & fp_SqlStr(Trim(e.Item.Cells(2).Text)) & "';", CType(Session("cnGlobal"), OleDbConnection)), Integer)

                If lcntRow > 0 Then
                    CType(e.Item.FindControl("ImageP"), System.Web.UI.WebControls.ImageButton).ImageUrl = "~/Theme/CustomImages/rplus.gif"
                End If

                ' An empty client ID cell renders as "&nbsp;". Such a row gets no expand click.
                If e.Item.Cells(2).Text = "&nbsp;" Then
                    CType(e.Item.FindControl("ImageP"), System.Web.UI.WebControls.ImageButton).Attributes.Remove("onclick")
                End If
            End If

        Catch ex As Exception
            ' Don't do anything with the errors here.
        End Try
    End Sub
    ''' <summary>
    ''' lnkClose has two roles that depend on the text HideControls gave it. "Return" goes back from
    ''' the detail panel to the client list. Any other text treats the click as closing the page:
    ''' the logout/navigation script is registered and the row-count setting is saved.
    ''' </summary>
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click

        If lnkClose.Text = "Return" Then
            HideControls("Hide Edit Panel")
        Else
            ' Take user to Home Screen
            fp_NavigateToHome()
            fp_SaveDisplaySettings()

        End If
    End Sub
    ''' <summary>
    ''' Registers a startup script that calls LogoutNavigator when the response reaches the browser.
    ''' ClientScriptManager registers a block only once per type and key within a request. On Error
    ''' Resume Next ignores any failure here.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next

        fdt = Nothing
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(RetainerHistory), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    ''' <summary>
    ''' Prints or e-mails one report filtered to the selected project, or to the selected client
    ''' when no project is selected, and does nothing when neither is set. The filter is a report
    ''' selection formula with single quotes doubled, and it is also stored in
    ''' Session("ls_SelFormula"). Example: project O'Neil gives ({TransactionTable.ProjectID} =
    ''' 'O''Neil'). The report file path is Session("ReportsPath") &amp; "\" &amp; the report's
    ''' relative name.
    ''' </summary>
    Sub fp_PrintReport(Optional ByVal ls_report As String = "", Optional ByVal pIsEmail As Boolean = False)

        If ViewState("ProjectIDfromGrid") & "" = "" And ViewState("ClientIDfromGrid") & "" = "" Then
            Exit Sub
        End If

        Dim ls_xpara(0) As String
        Dim ls_xval(0) As String
        Dim li_null As Int16 = 0
        Dim ls_window As String = ""
        Dim ls_window_size As String
        Dim ls_lit_path As String
        Dim ls_SelFormula As String
        Dim ls_ParamName As String = "{?PARAM"
        Dim ls_ParamValue As String = ""

        ' A missing ViewState value compares equal to "" in Visual Basic string comparison, so an
        ' unset project ID falls through to the client formula.
        If ViewState("ProjectIDfromGrid") <> "" Then
            ls_SelFormula = "({TransactionTable.ProjectID} = '" & CStr(ViewState("ProjectIDfromGrid") & "").Replace("'", "''") & "')"
        Else
            ls_SelFormula = "({TransactionTable.ClientID} = '" & CStr(ViewState("ClientIDfromGrid") & "").Replace("'", "''") & "')"
        End If
        Session("ls_SelFormula") = ls_SelFormula
        Dim ls_PrintViewRc As String = "PV"
        ' pIsEmail changes the output mode passed to gp_PrintReportNET from "PV" to "EMAIL". The
        ' report and the filter stay the same.
        If pIsEmail Then ls_PrintViewRc = "EMAIL"

        Try
            If ls_report = "" Then
                ls_report = " Billing\Account Transaction.rpt"
            End If
            ls_lit_path = Session("ReportsPath") & "\" & ls_report
            gp_PrintReportNET(ls_PrintViewRc, ls_lit_path, ls_SelFormula, li_null, ls_xpara, ls_xval, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")
        Catch exn As Exception
            gp_ExceptionHandler(exn, False, "")
        End Try

    End Sub
    ''' <summary>
    ''' Help is shown by the client-side onclick that HideControls attaches, which returns false, so
    ''' this handler is normally not reached.
    ''' </summary>
    Private Sub lnkHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
    End Sub
    Protected Sub chkShowActive_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowActive.CheckedChanged
        ' Goes back to page 0 because the filtered list may have fewer pages than the current page
        ' index.
        gridClientRH.CurrentPageIndex = 0
        fp_PopulateClientGrid(gridClientRH.CurrentPageIndex)

    End Sub

    ''' <summary>
    ''' Switches the detail panel to the Received tab. It records the tab in hdnCurrentTab, swaps
    ''' which grid is visible, loads the company name and IDs, binds the Received grid, shows the ID
    ''' labels, hides the totals labels and swaps the toolbars. btnRetainerHistUsed_Click makes the
    ''' opposite visibility changes.
    ''' </summary>
    Protected Sub btnRetHistPayment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRetHistPayment.Click
        hdnCurrentTab.Value = "btnRetHistPayment"

        ' The company name is looked up by the stored client ID. That ID is set by both grid
        ' selections, including a project selection, which resolves it from the Project table.
        lblCliCompany.Text = gf_ExecuteQueryScalar("select clientCompany from client where clientid='" & fp_SqlStr(ViewState("ClientIDfromGrid")) & "' ", Session("cnGlobal"))
        LblCliID.Text = ViewState("ClientIDfromGrid")
        LblProjectID.Text = ViewState("ProjectIDfromGrid")

        GridRetHistReceived.Style.Add("Visibility", "visible")
        grdRetainerHistoryUsed.Style.Add("Visibility", "hidden")
        grdRetainerHistoryUsed.Visible = False
        GridRetHistReceived.Visible = True

        fp_gridRHReceived()

        ' lblstatus is fixed at True, so the ID labels below become visible and every totals label
        ' and txtCRetApp become hidden.
        Dim lblstatus As Boolean
        lblstatus = True

        lblCliCompany.Visible = lblstatus
        lblCliCompany0.Visible = lblstatus
        LblCliID.Visible = lblstatus
        LblCliID0.Visible = lblstatus
        LblProjectID.Visible = lblstatus
        LblProjectID0.Visible = lblstatus

        lblProjRetAvail.Visible = Not lblstatus
        lblProjectRetAppld.Visible = Not lblstatus
        lblProjectRetAvlbl.Visible = Not lblstatus
        lblTotAvlbl.Visible = Not lblstatus
        lblClientRetAvail0.Visible = Not lblstatus
        lblProjRetAvail0.Visible = Not lblstatus
        LblCRetApp0.Visible = Not lblstatus
        lblCliRetPaid0.Visible = Not lblstatus
        lblCliRetPaid.Visible = Not lblstatus
        txtCRetApp.Visible = Not lblstatus
        lblClientRetAvail.Visible = Not lblstatus
        lblProjRetPaid.Visible = Not lblstatus
        lblPRetApp.Visible = Not lblstatus
        lblTotalRetainer.Visible = Not lblstatus
        lblProjRetAvail.Visible = Not lblstatus

        ' toolbar2 is shown for the Received tab, and GridRetHistReceived_SelectedIndexChanged
        ' shows it again; the Used tab and HideControls show toolbar instead.
        toolbar2.Style.Add("display", "block")
        toolbar.Style.Add("display", "none")
    End Sub

    ''' <summary>
    ''' Deletes the checked retainer invoices from RetainerHistory. Only rows whose paid-amount
    ''' label is empty count, which marks the rows fp_gridRHReceived copied from RetainerHistory
    ''' rather than payment rows. Worked example on the SQL provider with checked IDs A and B: the
    ''' list builds as " '{A}', '{B}',", the trailing comma is removed, and the statement becomes
    ''' DELETE ... IN ( '{A}', '{B}').
    ''' </summary>
    Protected Sub LinkBtnDeleteRetInv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkBtnDeleteRetInv.Click

        Dim ls_TransID As String = Nothing
        ' Ensure one or more check boxes are selected
        Dim lb_chkd As Boolean = False
        Dim li_row As Integer

        For li_row = 0 To GridRetHistReceived.Items.Count - 1

            ' Payment rows carry a paid amount and are skipped even if their checkbox is ticked.
            If CType(GridRetHistReceived.Items.Item(li_row).FindControl("LblPaidAmtgrdRetRecvd"), Label).Text.Trim.Replace("&nbsp;", "") = "" Then
                If CType(GridRetHistReceived.Items.Item(li_row).FindControl("chkselect"), CheckBox).Checked Then

                    ' The GUID literal form depends on the data provider: '{...}' for "SQL", and
                    ' the {guid {...}} escape form (with the ID upper-cased) for any other
                    ' provider. The memo load and save handlers use the same two forms.
                    Select Case UCase(Session("gs_DataProvider"))

                        Case "SQL"
                            ls_TransID = ls_TransID & " '{" & fp_SqlStr(GridRetHistReceived.Items.Item(li_row).Cells(5).Text.Trim) & "}',"
                            lb_chkd = True

                        Case Else
                            ls_TransID = ls_TransID & " {guid {" & fp_SqlStr(GridRetHistReceived.Items.Item(li_row).Cells(5).Text.Trim.ToUpper) & "}},"
                            lb_chkd = True

                    End Select

                End If
            End If

        Next

        ' Stops when nothing qualifying is checked. This also keeps the comma removal below from
        ' running on a Nothing string.
        If lb_chkd = False Then Exit Sub ' if no items are checked then exit sub

        'Remove final comma
        ls_TransID = ls_TransID.Remove(ls_TransID.LastIndexOf(","), 1)

        Dim ls_Sql As String = "DELETE from RetainerHistory where TransactionID in (" & ls_TransID & ")"
        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_Sql)

        ' Rebinding reloads both sources and recalculates the Received footer sums. Clearing the
        ' selection stops a deleted row from staying selected.
        fp_gridRHReceived()
        GridRetHistReceived.SelectedIndex = -1

    End Sub
    ''' <summary>
    ''' Returns SQL text, not data. The subquery lists the projects the current user controls
    ''' through EmployeeControl rows with ControlType 1, and fp_gridRHUsed and fp_gridRHReceived
    ''' embed it inside an IN (...) clause.
    ''' </summary>
    Private Function GetEmployeeControlProjects() As String
        Dim ls_ECsql As String = "SELECT ProjectID "
        ls_ECsql &= " FROM Project "
        ls_ECsql += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & fp_SqlStr(Session("gs_UserID")) & "') EC "
        ls_ECsql &= "ON Project.ProjectID = EC.ControlID "

        Return ls_ECsql
    End Function
    ''' <summary>
    ''' The match is exact and case-sensitive (ordinal), and columns without a SortExpression are
    ''' skipped. Both sort handlers call this before the expression is concatenated into an ORDER BY
    ''' clause, and they stop when it returns False.
    ''' </summary>
    Private Function fp_IsGridSortExpression(ByVal pGrid As DataGrid, ByVal pSortExpression As String) As Boolean
        ' Accepts only sort expressions declared on the grid's own columns
        For Each l_col As DataGridColumn In pGrid.Columns
            If l_col.SortExpression & "" <> "" AndAlso String.Equals(l_col.SortExpression, pSortExpression, StringComparison.Ordinal) Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Appending "" first turns Nothing or DBNull-free missing values into an empty string, so a
    ''' missing ID produces an empty literal ''.
    ''' </summary>
    Private Function fp_SqlStr(ByVal pValue As Object) As String
        ' Doubles single quotes so the value can be placed inside a quoted SQL literal
        Return CStr(pValue & "").Replace("'", "''")
    End Function
    ''' <summary>
    ''' Binds the Used grid with invoices (TransactionInvNum other than '0') for the selected client
    ''' that either have no payment or are paid with PayMethod 'A'. With only a client selected, all
    ''' of that client's invoices are listed, limited by employee control when it is active. With a
    ''' project selected, the list is narrowed to that project. Exceptions are swallowed.
    ''' </summary>
    Private Sub fp_gridRHUsed()
        Dim dsRHU As DataSet
        Dim sSQL As String

        Dim ld_datatable As DataTable
        Try
            dsRHU = New DataSet

            Dim sProjectID As String = ViewState("ProjectIDfromGrid")

            Dim sClientID As String = ViewState("ClientIDfromGrid")
            ' An empty project ID means a client row was selected, because
            ' gridClientRH_SelectedIndexChanged stores "" for the project.
            If sProjectID = "" Then 'Then get the 'main' Client Retainer records.
                sSQL = "SELECT TransactionTable.ProjectID, TransactionTable.TransactionInvNum, "
                sSQL &= "TransactionTable.InvoiceDate, TransactionTable.TransactionInvBillAmt, "
                sSQL &= "TransactionTable.InvRetainerAmtApplied "
                sSQL &= "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
                ' Rows with invoice number '0' are the payment rows that fp_Retainers and
                ' fp_gridRHReceived read. They are excluded here so only invoices appear in the
                ' Used grid.
                sSQL &= "WHERE (TransactionTable.TransactionInvNum<>'0') "
                sSQL &= "AND (TransactionTable.ClientID='" & fp_SqlStr(sClientID) & "') "
                ' The LEFT JOIN keeps invoices that have no Payment row. Those have a Null PayID
                ' and pass the first half of this test.
                sSQL &= "AND ((TransactionTable.PayID Is Null) OR (PayMethod='A')) "

                If ViewState("lbDisableEmployeeControlRH") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    sSQL &= " AND (TransactionTable.ProjectID in ( " & GetEmployeeControlProjects() & "))"
                End If
            Else 'Get records for the selected Project
                sSQL = "SELECT TransactionTable.ProjectID, TransactionTable.TransactionInvNum, "
                sSQL &= "TransactionTable.InvoiceDate, TransactionTable.TransactionInvBillAmt, "
                sSQL &= "TransactionTable.InvRetainerAmtApplied, TransactionTable.PayID "
                sSQL &= "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
                sSQL &= "WHERE (TransactionTable.TransactionInvNum<>'0') "
                sSQL &= "AND (TransactionTable.ClientID='" & fp_SqlStr(sClientID) & "') " _
                        & "AND (TransactionTable.ProjectID='" & fp_SqlStr(sProjectID) & "') "
                sSQL &= "AND ((TransactionTable.PayID Is Null) OR (PayMethod='A'));"
            End If

            ' Stored in ViewState so grdRetainerHistoryUsed_PageIndexChanged can rebind the same
            ' query on a later postback without rebuilding it.
            ViewState("sSQlRetUsed") = sSQL

            gp_BindGridAndHandlePaging(grdRetainerHistoryUsed, 0, ViewState("sSQlRetUsed"), True, ddRows.SelectedValue, False, ld_datatable)

            ' Must run after binding, because the sums are read back from the labels the bind
            ' produced.
            fp_CalculateSummaryforRetainerUsed()

        Catch ex As Exception
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Adds up the bill and paid amounts shown in the Received grid and writes "Sum: " plus the
    ''' currency-formatted totals into the footer labels. The label text has already been
    ''' currency-formatted by GridRetHistReceived_ItemDataBound, so the addition converts that
    ''' formatted text back to a number. Example: bill labels 100, 250 and "&amp;nbsp;" total 350.
    ''' </summary>
    Private Sub fp_CalculateSummaryforRetainerRecvd()

        Dim ls_CalculatedAmount As String
        Dim ld_TransAmt As Double = 0
        Dim ld_PaidAmt As Double = 0
        Dim li_i As Integer
        Dim l_lbl As Label

        ' Sums only the rows bound on this request. An empty or "&nbsp;" cell counts as 0.
        For li_i = 0 To GridRetHistReceived.Items.Count - 1
            l_lbl = CType(GridRetHistReceived.Items(li_i).FindControl("LblTrnsctnInvBillAmtgrdRetRecvd"), Label)
            If Not IsNothing(l_lbl) Then
                ls_CalculatedAmount = l_lbl.Text

                ld_TransAmt = ld_TransAmt + IIf(ls_CalculatedAmount.Replace("&nbsp;", "") = "", 0, ls_CalculatedAmount)
            End If

            l_lbl = CType(GridRetHistReceived.Items(li_i).FindControl("LblPaidAmtgrdRetRecvd"), Label)
            If Not IsNothing(l_lbl) Then
                ls_CalculatedAmount = l_lbl.Text

                ld_PaidAmt = ld_PaidAmt + IIf(ls_CalculatedAmount.Replace("&nbsp;", "") = "", 0, ls_CalculatedAmount)
            End If

        Next

        ' Controls(0) is the table the DataGrid renders. Its last child row is taken as the footer
        ' here, while the Used grid's footer is looked up one position earlier, at Count - 2.
        l_lbl = CType(GridRetHistReceived.Controls(0).Controls(GridRetHistReceived.Controls(0).Controls.Count - 1).FindControl("LblTrnsctnInvBillAmtTotlgrdRetRecvd"), Label)
        If Not IsNothing(l_lbl) Then l_lbl.Text = "Sum: " & FormatCurrency(ld_TransAmt, gs_DecimalPlacesForAmounts)

        l_lbl = CType(GridRetHistReceived.Controls(0).Controls(GridRetHistReceived.Controls(0).Controls.Count - 1).FindControl("LblPaidAmtTotalgrdRetRecvd"), Label)
        If Not IsNothing(l_lbl) Then l_lbl.Text = "Sum: " & FormatCurrency(ld_PaidAmt, gs_DecimalPlacesForAmounts)

    End Sub
    ''' <summary>
    ''' Works like the Received summary. The variable names are the reverse of their sources:
    ''' ld_AppliedAmnt sums the invoice-amount labels and ld_Inv0Amnt sums the applied-amount
    ''' labels. Each sum is still written to the footer label of the same column.
    ''' </summary>
    Private Sub fp_CalculateSummaryforRetainerUsed()

        Dim ls_CalculatedAmount As String
        Dim ld_AppliedAmnt As Double = 0
        Dim ld_Inv0Amnt As Double = 0
        Dim li_i As Integer
        Dim l_lbl As Label

        For li_i = 0 To grdRetainerHistoryUsed.Items.Count - 1
            l_lbl = CType(grdRetainerHistoryUsed.Items(li_i).FindControl("LblInvoiceAmntgrdRetUsed"), Label)
            If Not IsNothing(l_lbl) Then
                ls_CalculatedAmount = l_lbl.Text

                ld_AppliedAmnt = ld_AppliedAmnt + IIf(ls_CalculatedAmount.Replace("&nbsp;", "") = "", 0, ls_CalculatedAmount)
            End If

            l_lbl = CType(grdRetainerHistoryUsed.Items(li_i).FindControl("LblAppliedAmntgrdRetUsed"), Label)
            If Not IsNothing(l_lbl) Then
                ls_CalculatedAmount = l_lbl.Text

                ld_Inv0Amnt = ld_Inv0Amnt + IIf(ls_CalculatedAmount.Replace("&nbsp;", "") = "", 0, ls_CalculatedAmount)
            End If

        Next

        l_lbl = CType(grdRetainerHistoryUsed.Controls(0).Controls(grdRetainerHistoryUsed.Controls(0).Controls.Count - 2).FindControl("LblInvoiceAmntTotalgrdRetUsed"), Label)
        If Not IsNothing(l_lbl) Then l_lbl.Text = "Sum: " & FormatCurrency(ld_AppliedAmnt, gs_DecimalPlacesForAmounts)

        l_lbl = CType(grdRetainerHistoryUsed.Controls(0).Controls(grdRetainerHistoryUsed.Controls(0).Controls.Count - 2).FindControl("LblAppliedAmntTotalgrdRetUsed"), Label)
        If Not IsNothing(l_lbl) Then l_lbl.Text = "Sum: " & FormatCurrency(ld_Inv0Amnt, gs_DecimalPlacesForAmounts)

    End Sub
    ''' <summary>
    ''' Computes six retainer figures with scalar SUM queries and shows them in the totals labels.
    ''' Client paid is the sum of payments (invoice number '0') posted to the '{CLIENT RETAINER}'
    ''' project, client applied is the sum of CRA, and client available is their difference, which
    ''' may be negative. Project available is paid minus applied, floored at 0. Example: client 500
    ''' paid, 200 applied gives 300; project 100 paid, 150 applied gives 0; total 300. Errors go to
    ''' gp_ExceptionHandler.
    ''' </summary>
    Public Function fp_Retainers() As Boolean
        Dim ls_sql As String
        Dim ls_ProjectID As String = ViewState("ProjectIDfromGrid")
        Dim ls_ClientID As String = ViewState("ClientIDfromGrid")

        Try
            Dim ld_ClientRetAvailable As Double
            Dim ld_ClientRetPaid As Double
            Dim ld_ClientRetApplied As Double
            Dim ld_ProjectRetPaid As Double
            Dim ld_ProjectRetApplied As Double
            Dim ld_ProjectRetAvailable As Double

            'Populate Client Retainer Paid
            'Retainer forward is not added to Client Retainer paid

            ls_sql = "SELECT SUM(TransactionTable.TransactionPayAmtApplied) "
            ls_sql &= "FROM TransactionTable WHERE "
            ls_sql &= "((TransactionTable.ProjectID='{CLIENT RETAINER}') "
            ls_sql &= "AND ((TransactionTable.ClientID='" & fp_SqlStr(ls_ClientID) & "')) "
            ls_sql &= "AND (TransactionTable.TransactionInvNum = '0'));"
            ld_ClientRetPaid = gf_ExecuteQueryScalar(ls_sql, CType(Session("cnGlobal"), OleDbConnection), "Double")
            lblCliRetPaid.Text = FormatCurrency(ld_ClientRetPaid, gs_DecimalPlacesForAmounts)

            'Populate Client Retainer Applied
            ls_sql = "SELECT SUM(TransactionTable.CRA) "
            ls_sql &= "FROM TransactionTable WHERE "
            ls_sql &= " ((TransactionTable.ClientID='" & fp_SqlStr(ls_ClientID) & "'));"
            ld_ClientRetApplied = gf_ExecuteQueryScalar(ls_sql, CType(Session("cnGlobal"), OleDbConnection), "Double")
            txtCRetApp.Text = FormatCurrency(ld_ClientRetApplied, gs_DecimalPlacesForAmounts)
            'Populate Client Retainer Available

            ld_ClientRetAvailable = ld_ClientRetPaid - ld_ClientRetApplied
            lblClientRetAvail.Text = FormatCurrency(ld_ClientRetAvailable, gs_DecimalPlacesForAmounts)

            'Populate Project Retainer Paid 
            ls_sql = "SELECT SUM(TransactionTable.TransactionPayAmtApplied) "
            ls_sql &= "FROM TransactionTable WHERE "

            ' With a project selected, the project figures cover that project only. With only a
            ' client selected, they cover all of the client's projects except the '{CLIENT
            ' RETAINER}' rows, which are already counted in the client figure.
            If ls_ProjectID <> "" Then
                ls_sql &= "(TransactionTable.ProjectID='" & fp_SqlStr(ls_ProjectID) & "') AND "
            Else
                ls_sql &= "(TransactionTable.ClientID='" & fp_SqlStr(ls_ClientID) & "') AND "
                ls_sql &= "(TransactionTable.ProjectID <> '{CLIENT RETAINER}') AND "
            End If

            ls_sql &= " (TransactionTable.TransactionInvNum='0');"
            ld_ProjectRetPaid = gf_ExecuteQueryScalar(ls_sql, CType(Session("cnGlobal"), OleDbConnection), "Double")

            'Populate Project Retainer Applied
            Dim ls_sql3 As String = ""
            ls_sql3 = "SELECT Sum(TransactionTable.PRA) "
            ls_sql3 &= "AS RetAmtApplied From TransactionTable "
            ' Only transactions with a non-zero InvRetainerAmtApplied contribute their PRA to the
            ' project applied total.
            ls_sql3 &= "WHERE (TransactionTable.InvRetainerAmtApplied <> 0) "

            If ls_ProjectID <> "" Then 'Project Grid
                ls_sql3 &= " AND (TransactionTable.ProjectID= '" & fp_SqlStr(ls_ProjectID) & "')"
            Else 'Client Grid
                ls_sql3 &= " AND (TransactionTable.ClientID= '" & fp_SqlStr(ls_ClientID) & "')"
            End If
            ls_sql3 &= ";"
            ld_ProjectRetApplied = gf_ExecuteQueryScalar(ls_sql3, CType(Session("cnGlobal"), OleDbConnection), "Double")

            'Populate Project Retainer Available
            ld_ProjectRetAvailable = ld_ProjectRetPaid - ld_ProjectRetApplied
            ' The project figure never goes below zero, while the client figure above is not
            ' floored.
            If (ld_ProjectRetPaid < ld_ProjectRetApplied) Then ld_ProjectRetAvailable = 0
            lblProjRetPaid.Text = FormatCurrency(ld_ProjectRetPaid, gs_DecimalPlacesForAmounts)
            lblPRetApp.Text = FormatCurrency(ld_ProjectRetApplied, gs_DecimalPlacesForAmounts)
            lblProjRetAvail.Text = FormatCurrency(ld_ProjectRetAvailable, gs_DecimalPlacesForAmounts)

            'Populate Total retainer
            lblTotalRetainer.Text = FormatCurrency(ld_ClientRetAvailable + ld_ProjectRetAvailable, gs_DecimalPlacesForAmounts)

        Catch ex As Exception
            gp_ExceptionHandler(ex, True, "")
        End Try


    End Function

    ''' <summary>
    ''' Works only when the selected Received row is a retainer invoice (empty paid amount). It
    ''' redirects to the memorized-invoice screen, passing the transaction ID from cell 5, the
    ''' invoice number from cell 11, the already currency-formatted bill amount and CalledFrom=RH.
    ''' Response.Redirect ends the current response.
    ''' </summary>
    Protected Sub LinkBtnRetInvMemorize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkBtnRetInvMemorize.Click
        If GridRetHistReceived.SelectedIndex <> -1 Then
            If CType(GridRetHistReceived.SelectedItem.FindControl("LblPaidAmtgrdRetRecvd"), Label).Text.Replace("&nbsp;", "") = "" Then
                'Transfer control to Memorize Inovices Main Screen 
                Dim ld_transaction_inv_amt As String = CType(GridRetHistReceived.SelectedItem.FindControl("LblTrnsctnInvBillAmtgrdRetRecvd"), Label).Text
                Dim la_params As String = "TransactionID=" & GridRetHistReceived.SelectedItem.Cells(5).Text.Trim & "&TransactionInvNum=" & GridRetHistReceived.SelectedItem.Cells(11).Text.Trim & "&TransactionInvBillAmt=" & ld_transaction_inv_amt & "&CalledFrom=RH"
                Response.Redirect("..\Billing\MemorizedInvoicesMain.aspx?" & la_params)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens the memo panel for the selected retainer-invoice row and loads its TransactionMemo,
    ''' converted through CRTF2Text, into txtMemo. The display styles set here override the ones
    ''' Page_Load applied earlier in the same request. If no row is read, txtMemo keeps its previous
    ''' text.
    ''' </summary>
    Protected Sub LinkBtnRetInvMemo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkBtnRetInvMemo.Click
        If GridRetHistReceived.SelectedIndex = -1 Then Exit Sub
        If CType(GridRetHistReceived.SelectedItem.FindControl("LblPaidAmtgrdRetRecvd"), Label).Text.Trim.Replace("&nbsp;", "") = "" Then

            pnlMemo.Style.Add("display", "block")
            pnlMemo.Style.Add("visibility", "visible")
            pnlMemo.Style.Add("top", "20px")

            Dim ls_TransID As String = GridRetHistReceived.SelectedItem.Cells(5).Text.Trim
            Dim ls_SQL As String = ""

            ' A cell value containing a comma is not treated as a single ID, so no query is run
            ' for it.
            If ls_TransID.IndexOf(",") < 0 Then 'only single item printing is allowed
                ls_SQL = "SELECT TransactionMemo From RetainerHistory WHERE TransactionID = "
                Select Case UCase(Session("gs_DataProvider"))

                    Case "SQL"
                        ls_SQL &= "'{" & fp_SqlStr(ls_TransID) & "}' "
                    Case Else
                        ls_SQL &= "{guid {" & fp_SqlStr(ls_TransID) & "}} "
                End Select

                Dim lr_Details As IDataReader = Nothing
                Try
                    lr_Details = gf_ExecuteReader(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
                    If lr_Details.Read Then
                        txtMemo.Text = CRTF2Text(CType(lr_Details.Item("TransactionMemo"), String)) & ""
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    ' Runs in Finally so the reader is closed both after a successful read and
                    ' after an error.
                    gp_CloseReader(lr_Details)
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Saves txtMemo to the selected retainer invoice's RetainerHistory row. The adapter selects
    ''' the row by TransactionID, and OleDbCommandBuilder generates the UPDATE from that SELECT,
    ''' which needs the key column TransactionID to be part of it. Rows are changed in memory and
    ''' written back by Update. When no row matches, the table is empty and Update writes nothing.
    ''' </summary>
    Protected Sub lnkSaveMemo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSaveMemo.Click
        If GridRetHistReceived.SelectedIndex = -1 Then Exit Sub
        If CType(GridRetHistReceived.SelectedItem.FindControl("LblPaidAmtgrdRetRecvd"), Label).Text.Trim.Replace("&nbsp;", "") = "" Then

            Dim ls_TransID As String = GridRetHistReceived.SelectedItem.Cells(5).Text.Trim

            Select Case UCase(Session("gs_DataProvider"))

                Case "SQL"
                    ls_TransID = "'{" & fp_SqlStr(ls_TransID) & "}' "

                Case Else
                    ls_TransID = "{guid {" & fp_SqlStr(ls_TransID) & "}} "

            End Select

            ' Text passes through the same CRTF2Text conversion used when the memo is loaded.
            Dim ls_Memo As String = CRTF2Text(txtMemo.Text.Trim) & ""
            Dim edit_da As New OleDbDataAdapter("SELECT TransactionID, InvoiceDate, TransactionMemo FROM RetainerHistory WHERE TransactionID IN(" & ls_TransID & ");", CType(Session("cnGlobal"), OleDbConnection))
            Dim edit_cb As OleDbCommandBuilder = New OleDbCommandBuilder(edit_da)
            Dim edit_dt As DataTable = New DataTable
            edit_da.Fill(edit_dt)
            If edit_dt.Rows.Count > 0 Then
                Dim li_i As Integer
                Dim edit_dr As DataRow
                For li_i = 0 To edit_dt.Rows.Count - 1
                    edit_dr = edit_dt.Rows.Item(li_i)
                    edit_dr.BeginEdit()
                    ' An empty memo is stored as DBNull rather than as an empty string.
                    If ls_Memo = "" Then
                        edit_dr("TransactionMemo") = DBNull.Value
                    Else
                        edit_dr("TransactionMemo") = ls_Memo
                    End If
                    edit_dr.EndEdit()
                Next
            End If
            edit_da.Update(edit_dt)
            edit_da.Dispose()
            edit_dt.Dispose()
            edit_cb.Dispose()
        End If
    End Sub

    Protected Sub LnkBtnReturnToMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkBtnReturnToMain.Click
        ' Delegates to lnkClose_Click, so this link either returns to the list or closes the page,
        ' depending on lnkClose.Text.
        lnkClose_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Binds the expanded project sub-grid for client pID with a fixed page size of 5. When
    ''' employee control is active, only projects the user controls are listed. The SELECT without
    ''' ORDER BY is stored in Session("pfs_SelectRH") for GridProjAsChild_SortCommand, and
    ''' Session("pfs_OrderByRH") carries the last child sort. Because these are single Session keys,
    ''' every expanded child grid shares them.
    ''' </summary>
    Private Sub fp_fillChildGrid(ByVal pID As String, ByVal grdObj As DataGrid, Optional ByVal pageNumber As Integer = 0, Optional ByVal pInitVirtualCount As Boolean = True)

        Dim ls_sort As String
        Dim sSql As String
        sSql = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID FROM Project "
        If ViewState("lbDisableEmployeeControlRH") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            sSql += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & fp_SqlStr(Session("gs_UserID")) & "') EC "
            sSql += "ON Project.ProjectID = EC.ControlID "
        End If
        sSql = sSql & " WHERE Project.ClientID = '" & fp_SqlStr(pID) & "'"

        Session("pfs_SelectRH") = sSql

        If Session("pfs_OrderByRH") <> "" Then
            ls_sort = Session("pfs_OrderByRH")
        Else
            ls_sort = " ORDER BY Project.ProjectID ASC"
        End If

        sSql = sSql & ls_sort & ";"
        ' Columns 2 and 5 hold the project and client IDs; GridProjAsChild_SelectedIndexChanged
        ' reads the project ID from cell 2.
        grdObj.Columns(2).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
        grdObj.Columns(5).HeaderText = Session("Client_CustomLabel") & " ID"
        gp_BindGridAndHandlePaging(grdObj, pageNumber, sSql, pInitVirtualCount, 5, False, Nothing)

    End Sub
    ''' <summary>
    ''' Builds the Received grid from two sources merged into one table. First come payment rows
    ''' from TransactionTable joined to Payment (non-zero pay amount, invoice number '0'). Then
    ''' retainer invoice rows from RetainerHistory are copied into that table with no pay amount. It
    ''' then binds, recalculates footer sums and turns cell 10 of each row into an "Invoice" or
    ''' "Payment" link. pCurpPagIndx is used only in the branch where no table exists.
    ''' </summary>
    Private Sub fp_gridRHReceived(Optional ByVal pPageNumber As Integer = 0, Optional ByVal pCurpPagIndx As Integer = 0)
        Dim li_VirtCount As Integer
        Dim ls_Sql As String
        Dim ls_ProjID As String = ViewState("ProjectIDfromGrid")

        Dim ls_ClientID As String = ViewState("ClientIDfromGrid")

        Try
            ' Nothing is loaded until a client or project has been selected. This is the state
            ' after ddRows changes while in list mode.
            If ls_ProjID = "" And ls_ClientID = "" Then Exit Sub

            Dim ds As DataSet = New DataSet
            ls_Sql = "SELECT Payment.PayDate, TransactionTable.TransactionPayAmtApplied, TransactionTable.TransactionInvBillAmt, TransactionTable.TransactionID, TransactionTable.ProjectID, TransactionTable.ClientID, TransactionTable.TransactionMemo,TransactionTable.PayID, "
            ls_Sql = ls_Sql & "TransactionTable.TransactionInvNum FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_Sql = ls_Sql & "WHERE (((TransactionTable.TransactionPayAmtApplied)<>0) "
            ls_Sql = ls_Sql & "AND ((TransactionTable.ClientID)='" & fp_SqlStr(ls_ClientID) & "') AND "

            ls_Sql = ls_Sql & "((TransactionTable.TransactionInvNum)='0'))"

            If ls_ProjID <> "" Then 'Project Grid
                ls_Sql = ls_Sql & " AND (TransactionTable.ProjectID = '" & fp_SqlStr(ls_ProjID) & "')"
            ElseIf Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ls_Sql &= " AND ( TransactionTable.ProjectID IN ( " & GetEmployeeControlProjects() & ") OR TransactionTable.ProjectID = '{CLIENT RETAINER}' )"
            End If
            ls_Sql = ls_Sql & ";"

            Dim da As OleDbDataAdapter = New OleDbDataAdapter(ls_Sql, CType(Session("cnGlobal"), OleDbConnection))

            ' Fill creates the "RetRec" table with the payment query's columns, so the
            ' RetainerHistory rows added below must use those same column names.
            da.Fill(ds, "RetRec")

            'ReceiveItem Sql String
            Dim dr As IDataReader = Nothing
            ls_Sql = "SELECT TransactionID, ProjectID, ClientID, InvoiceDate, TransactionInvBillAmt, TransactionMemo, TransactionInvNum FROM RetainerHistory "
            ls_Sql &= "WHERE (ClientID = '" & fp_SqlStr(ls_ClientID) & "') "
            If ls_ProjID <> "" Then
                ls_Sql = ls_Sql & "AND (ProjectID = '" & fp_SqlStr(ls_ProjID) & "')"
            ElseIf ViewState("lbDisableEmployeeControlRH") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' Client-wide, RetainerHistory rows with a Null or empty ProjectID are kept
                ' alongside those on controlled projects.
                ls_Sql &= " AND (RetainerHistory.ProjectID IN ( " & GetEmployeeControlProjects() & ") OR (RetainerHistory.ProjectID IS NULL OR RetainerHistory.ProjectID = '') )"
            End If
            ls_Sql = ls_Sql & ";"
            Try
                dr = gf_ExecuteReader(ls_Sql, CType(Session("cnGlobal"), OleDbConnection))
                Dim dr_row As DataRow
                ' Each RetainerHistory row becomes a RetRec row. Its InvoiceDate goes into PayDate
                ' so both kinds share one date column, and TransactionPayAmtApplied stays DBNull,
                ' which is how invoice rows are recognised later.
                While dr.Read
                    dr_row = ds.Tables("RetRec").NewRow
                    dr_row("TransactionID") = dr.Item("TransactionID")
                    dr_row("ProjectID") = dr.Item("ProjectID")
                    dr_row("ClientID") = dr.Item("ClientID")
                    dr_row("PayDate") = dr.Item("InvoiceDate")
                    dr_row("TransactionInvBillAmt") = dr.Item("TransactionInvBillAmt")
                    dr_row("TransactionMemo") = dr.Item("TransactionMemo")
                    dr_row("TransactionInvNum") = dr.Item("TransactionInvNum")
                    ds.Tables("RetRec").Rows.Add(dr_row)
                End While

            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(dr)
            End Try


            'Bind Received Part grid
            Dim m_dt As DataTable = ds.Tables("RetRec")
            If IsNothing(m_dt) Then
                GridRetHistReceived.DataSource = m_dt
                GridRetHistReceived.VirtualItemCount = li_VirtCount
                GridRetHistReceived.PageSize = CInt(ddRows.SelectedValue)
                GridRetHistReceived.CurrentPageIndex = pCurpPagIndx
                GridRetHistReceived.DataBind()
            Else
                'Hide PayID Column
                If ls_ProjID = "" Then
                    ' Column 6 shows the project ID. It is shown for a client-wide view and hidden
                    ' when a single project is selected.
                    GridRetHistReceived.Columns(6).Visible = True
                Else
                    GridRetHistReceived.Columns(6).Visible = False
                End If

                GridRetHistReceived.DataSource = m_dt
                GridRetHistReceived.DataBind()

                ' The labels have already been formatted during DataBind, so the sums are taken
                ' from the formatted text before the rows are decorated.
                fp_CalculateSummaryforRetainerRecvd()
                Dim li_countrow As Integer
                ' Row i of m_dt is decorated through Items(i), which pairs table rows and grid
                ' items by position.
                For li_countrow = 0 To m_dt.Rows.Count - 1

                    ' Item(1) is TransactionPayAmtApplied in the SELECT's column order. An empty
                    ' value marks a RetainerHistory invoice row, whose checkbox is enabled so it
                    ' can be deleted.
                    If m_dt.Rows(li_countrow).Item(1) & "" = "" Then
                        GridRetHistReceived.Items(li_countrow).Cells(10).Text = "Invoice"
                        GridRetHistReceived.Items(li_countrow).Cells(10).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")

                        CType(GridRetHistReceived.Items(li_countrow).FindControl("chkSelect"), CheckBox).Enabled = True
                        ' The invoice link opens RetainerInvoice.aspx in a popup with the invoice
                        ' number (cell 11) and the URL-encoded project (cell 6) and client (cell
                        ' 7).
                        GridRetHistReceived.Items(li_countrow).Cells(10).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Billing/RetainerInvoice.aspx?pInvNumber=" + GridRetHistReceived.Items(li_countrow).Cells(11).Text.Trim + "&pProjectID=" + Server.UrlEncode(GridRetHistReceived.Items(li_countrow).Cells(6).Text.Trim) + "&pClientID=" + Server.UrlEncode(GridRetHistReceived.Items(li_countrow).Cells(7).Text.Trim) + "','ReceiveItem','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
                        GridRetHistReceived.Items(li_countrow).Cells(10).ToolTip = "Click to View Retainer Invoice"
                    Else
                        Try
                            GridRetHistReceived.Items(li_countrow).Cells(0).Enabled = False
                            'Hide checkbox from paid items in receive part 
                            If GridRetHistReceived.Items(li_countrow).Cells(6).Text = "{CLIENT RETAINER}" Or GridRetHistReceived.Items(li_countrow).Cells(6).Text = "" Then
                                GridRetHistReceived.Items(li_countrow).Cells(10).Text = "Payment"
                                GridRetHistReceived.Items(li_countrow).Cells(10).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")

                                GridRetHistReceived.Items(li_countrow).Cells(10).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=RetainerHistory&pClientID=" + GridRetHistReceived.Items(li_countrow).Cells(7).Text.Trim + "','ReceiveItem','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
                                GridRetHistReceived.Items(li_countrow).Cells(10).ToolTip = "Click to open the respective Payment"
                            Else
                                GridRetHistReceived.Items(li_countrow).Cells(10).Text = "Payment"
                                GridRetHistReceived.Items(li_countrow).Cells(10).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                                GridRetHistReceived.Items(li_countrow).Cells(10).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=RetainerHistory&pProjectID=" + GridRetHistReceived.Items(li_countrow).Cells(6).Text.Trim + "','ReceiveItem','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
                                GridRetHistReceived.Items(li_countrow).Cells(10).ToolTip = "Click to open the respective Payment"
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                Next
            End If
        Catch ex As Exception
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Formats the bill and paid amounts as currency with the configured number of decimals during
    ''' binding, for every item type except header and footer. "&amp;nbsp;" marks an empty cell and
    ''' is left unformatted.
    ''' </summary>
    Private Sub GridRetHistReceived_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridRetHistReceived.ItemDataBound

        ' Add diminal places for Invoice Total and Amount Due

        If Not e.Item.ItemType = ListItemType.Footer And Not e.Item.ItemType = ListItemType.Header Then
            If CType(e.Item.FindControl("LblTrnsctnInvBillAmtgrdRetRecvd"), Label).Text.Replace("&nbsp;", "") <> "" Then
                CType(e.Item.FindControl("LblTrnsctnInvBillAmtgrdRetRecvd"), Label).Text = FormatCurrency(CType(e.Item.FindControl("LblTrnsctnInvBillAmtgrdRetRecvd"), Label).Text, gs_DecimalPlacesForAmounts)
            End If

            If CType(e.Item.FindControl("LblPaidAmtgrdRetRecvd"), Label).Text.Replace("&nbsp;", "") <> "" Then
                CType(e.Item.FindControl("LblPaidAmtgrdRetRecvd"), Label).Text = FormatCurrency(CType(e.Item.FindControl("LblPaidAmtgrdRetRecvd"), Label).Text, gs_DecimalPlacesForAmounts)
            End If
        End If
    End Sub
    Protected Sub GridRetHistReceived_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridRetHistReceived.SelectedIndexChanged

        toolbar2.Style.Add("display", "block")
        toolbar.Style.Add("display", "none")
        ' Selecting an enabled row (a retainer invoice) ticks its checkbox, so Delete acts on the
        ' selected row without a separate tick. A confirmation prompt is attached to the delete
        ' link only when the user has delete permission.
        If CType(GridRetHistReceived.SelectedItem.FindControl("chkselect"), CheckBox).Enabled Then
            CType(GridRetHistReceived.SelectedItem.FindControl("chkselect"), CheckBox).Checked = True
            If ViewState("AllowDeleteRetainerInvoice") = True Then
                LinkBtnDeleteRetInv.OnClientClick = "javascript:return confirm('Are you sure to Delete the selected item(s).');"
            End If
        End If
    End Sub

    Protected Sub GridRetHistReceived_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridRetHistReceived.PageIndexChanged
        ' Passes NewPageIndex + 1 and NewPageIndex; fp_gridRHReceived uses the second value only
        ' when it has no table to bind.
        fp_gridRHReceived(e.NewPageIndex + 1, e.NewPageIndex)

    End Sub

    ''' <summary>
    ''' Switches the detail panel to the Used tab, making the opposite visibility changes to
    ''' btnRetHistPayment_Click: ID labels hidden, all totals labels and txtCRetApp shown, toolbar
    ''' swapped, and the create-invoice link shown. It does not rebind the Used grid; the grid keeps
    ''' the data bound when the row was selected. Both selection handlers call it with Nothing
    ''' arguments so every selection opens on this tab.
    ''' </summary>
    Protected Sub btnRetainerHistUsed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRetainerHistUsed.Click

        hdnCurrentTab.Value = "btnRetainerHistUsed"
        GridRetHistReceived.Style.Add("Visibility", "hidden")
        grdRetainerHistoryUsed.Style.Add("Visibility", "visible")
        grdRetainerHistoryUsed.Visible = True
        GridRetHistReceived.Visible = False


        Dim lblstatus As Boolean
        lblstatus = True

        Dim lblstatus2 As Boolean
        lblstatus2 = False
        lblCliCompany.Visible = lblstatus2
        lblCliCompany0.Visible = lblstatus2
        LblCliID.Visible = lblstatus2
        LblCliID0.Visible = lblstatus2
        LblProjectID.Visible = lblstatus2
        LblProjectID0.Visible = lblstatus2

        lblProjRetAvail.Visible = lblstatus
        lblProjectRetAppld.Visible = lblstatus
        lblProjectRetAvlbl.Visible = lblstatus
        lblTotAvlbl.Visible = lblstatus
        lblClientRetAvail0.Visible = lblstatus
        lblProjRetAvail0.Visible = lblstatus
        LblCRetApp0.Visible = lblstatus
        lblCliRetPaid0.Visible = lblstatus
        lblCliRetPaid.Visible = lblstatus
        txtCRetApp.Visible = lblstatus
        lblClientRetAvail.Visible = lblstatus
        lblProjRetPaid.Visible = lblstatus
        lblPRetApp.Visible = lblstatus
        lblTotalRetainer.Visible = lblstatus
        lblProjRetAvail.Visible = lblstatus

        toolbar2.Style.Add("display", "none")
        toolbar.Style.Add("display", "block")

        LnkBtnCreatInv.Visible = True

    End Sub
    ''' <summary>
    ''' Same currency formatting as the Received grid, applied to the invoice and applied amounts
    ''' before fp_CalculateSummaryforRetainerUsed reads them back.
    ''' </summary>
    Private Sub grdRetainerHistoryUsed_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdRetainerHistoryUsed.ItemDataBound
        ' Add diminal places for Invoice Total and Amount Due

        If Not e.Item.ItemType = ListItemType.Footer And Not e.Item.ItemType = ListItemType.Header Then
            If CType(e.Item.FindControl("LblInvoiceAmntgrdRetUsed"), Label).Text.Replace("&nbsp;", "") <> "" Then
                CType(e.Item.FindControl("LblInvoiceAmntgrdRetUsed"), Label).Text = FormatCurrency( _
                        CType(e.Item.FindControl("LblInvoiceAmntgrdRetUsed"), Label).Text, gs_DecimalPlacesForAmounts)
            End If
            If CType(e.Item.FindControl("LblAppliedAmntgrdRetUsed"), Label).Text.Replace("&nbsp;", "") <> "" Then
                CType(e.Item.FindControl("LblAppliedAmntgrdRetUsed"), Label).Text = FormatCurrency( _
                        CType(e.Item.FindControl("LblAppliedAmntgrdRetUsed"), Label).Text, gs_DecimalPlacesForAmounts)
            End If
        End If
    End Sub

    Protected Sub grdRetainerHistoryUsed_PageIndexChanged(ByVal source As Object, _
        ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) _
        Handles grdRetainerHistoryUsed.PageIndexChanged

        ' Rebinds the stored Used query at the new page, then recalculates the footer sums, which
        ' cover only the rows on that page.
        gp_BindGridAndHandlePaging(grdRetainerHistoryUsed, e.NewPageIndex, ViewState("sSQlRetUsed"), False, ddRows.SelectedValue, False, Nothing)
        fp_CalculateSummaryforRetainerUsed()
    End Sub
    ''' <summary>
    ''' Also handles gridClientRH.SortCommand, so it fires with the client grid too and returns at
    ''' once when the source's ClientID is "gridClientRH". For a child grid, the first click on a
    ''' field sorts DESC without recording an order, and later clicks toggle. Example: click
    ''' ProjectName with no state gives "ProjectName DESC"; click it again and the stored order is
    ''' not "ASC", giving ASC; a third click gives DESC. The ORDER BY is saved to
    ''' Session("pfs_OrderByRH") for fp_fillChildGrid.
    ''' </summary>
    Public Sub GridProjAsChild_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridClientRH.SortCommand
        If CType(source, DataGrid).ClientID = "gridClientRH" Then Exit Sub
        If Not fp_IsGridSortExpression(CType(source, DataGrid), e.SortExpression) Then Exit Sub
        Dim ls_sort As String
        Dim sSql As String
        If ViewState("pfs_LastSortFieldRH") = e.SortExpression.ToString Then
            If ViewState("pfs_LastSortOrderRH") = "ASC" Then
                ls_sort = e.SortExpression.ToString & " DESC"
                ViewState("pfs_LastSortOrderRH") = "DESC"
            Else
                ls_sort = e.SortExpression.ToString & " ASC"
                ViewState("pfs_LastSortOrderRH") = "ASC"
            End If
        Else
            ls_sort = e.SortExpression.ToString & " DESC"
        End If

        Session("pfs_OrderByRH") = " ORDER BY " & ls_sort
        ViewState("pfs_sSQLRH") = Session("pfs_SelectRH") & _
         Session("pfs_OrderByRH") & ";"
        fdt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ViewState("pfs_sSQLRH"), CType(CType(source, DataGrid).CurrentPageIndex, Short), 0, fs_MaxRecords, True)
        gp_BindGrid(CType(source, DataGrid), fdt)
        ViewState("pfs_LastSortFieldRH") = e.SortExpression.ToString
        CType(source, DataGrid).SelectedIndex = -1
        ViewState("gridClientRHSort") = False
    End Sub
    ''' <summary>
    ''' Re-fills the child grid for the client remembered in ViewState("ProjsClientID") when it was
    ''' expanded. False is passed as pInitVirtualCount.
    ''' </summary>
    Public Sub GridProjAsChild_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs)
        fp_fillChildGrid(ViewState("ProjsClientID"), CType(source, DataGrid), e.NewPageIndex, False)
    End Sub
    ''' <summary>
    ''' Selecting a project row opens the detail panel for it. The project ID comes from cell 2, and
    ''' the client ID is then looked up from the Project table rather than taken from the grid. The
    ''' Used grid, totals and Received grid are loaded in that order from the two IDs, the
    ''' create-invoice link is prepared, and the view lands on the Used tab.
    ''' </summary>
    Public Sub GridProjAsChild_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        ViewState("ProjectIDfromGrid") = ""
        ViewState("ClientIDfromGrid") = ""
        ViewState("ProjectIDfromGrid") = CType(sender, DataGrid).SelectedItem.Cells(2).Text

        ViewState("ClientIDfromGrid") = gf_ExecuteQueryScalar("SELECT ClientID from project where projectid='" & fp_SqlStr(ViewState("ProjectIDfromGrid")) & "'", CType(Session("cnGlobal"), OleDbConnection))

        HideControls("Hide Grid")   'Show Edit Panel
        fp_gridRHUsed()   'Populate Retainer History - Used Grid
        fp_Retainers()
        fp_gridRHReceived()   'Populate Retainer History - Received Grid

        Dim ls_progectID As String
        ls_progectID = ViewState("ProjectIDfromGrid")
        ' AndAlso runs the status query only when a project ID exists. A count above zero means
        ' the project is Active, and only then does the link open the invoice popup for that
        ' project.
        If ls_progectID & "" <> "" AndAlso gf_ExecuteQueryScalar("SELECT Count(ProjectID) FROM Project WHERE ProjectID='" & fp_SqlStr(ls_progectID) & "' AND ProjectStatus = 'Active'", CType(Session("cnGlobal"), OleDbConnection), "") > 0 Then
            LnkBtnCreatInv.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Billing/RetainerInvoice.aspx?pClientID=" & Server.UrlEncode(ViewState("ClientIDfromGrid")) & "&pProjectID=" & Server.UrlEncode(ViewState("ProjectIDfromGrid")) & "','ReceiveItem','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();return false;")
        ElseIf ls_progectID & "" <> "" Then
            ' For an inactive project the link shows an alert naming the custom project label
            ' instead of opening the invoice page. return false stops the link from posting back.
            LnkBtnCreatInv.Attributes.Add("onclick", "javascript: alert('Selected " & Session("gs_Project_CusLabels_0") & "\'s status is not Active');return false;")
        Else
            LnkBtnCreatInv.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Billing/RetainerInvoice.aspx?pClientID=" & Server.UrlEncode(ViewState("ClientIDfromGrid")) & "&pProjectID=','ReceiveItem','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();return false;")
        End If
        btnRetainerHistUsed_Click(Nothing, Nothing)
        LblDispProjID.Text = "( " & ViewState("ProjectIDfromGrid") & " )"
        LblDispClientID.Text = "( " & ViewState("ClientIDfromGrid") & " )"
    End Sub
    ''' <summary>
    ''' Toggles a client row's project sub-grid from its image button, ignoring Sort, Page and
    ''' Select commands. The image URL is the state: plus changes to minus and shows the sub-grid,
    ''' and minus changes to plus and hides it. When the sub-grid ends up shown, the client ID is
    ''' remembered for child paging and page 0 is bound, so the sub-grid is reloaded each time it is
    ''' opened.
    ''' </summary>
    Protected Sub gridClientRH_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridClientRH.ItemCommand
        If e.CommandName = "Sort" Or e.CommandName = "Page" Or e.CommandName = "Select" Then Exit Sub

        If CType(e.Item.FindControl("ImageP"), System.Web.UI.WebControls.ImageButton).ImageUrl = "~/Theme/CustomImages/rplus.gif" Then
            CType(e.Item.FindControl("ImageP"), System.Web.UI.WebControls.ImageButton).ImageUrl = "~/Theme/CustomImages/rminus.gif"
            CType(e.Item.FindControl("GridProjAsChild"), DataGrid).Style("display") = "block"
        ElseIf CType(e.Item.FindControl("ImageP"), System.Web.UI.WebControls.ImageButton).ImageUrl = "~/Theme/CustomImages/rminus.gif" Then
            CType(e.Item.FindControl("ImageP"), System.Web.UI.WebControls.ImageButton).ImageUrl = "~/Theme/CustomImages/rplus.gif"
            CType(e.Item.FindControl("GridProjAsChild"), DataGrid).Style("display") = "none"
        End If

        If CType(e.Item.FindControl("GridProjAsChild"), DataGrid).Style("display") = "block" Then
            If Not CType(e.Item.FindControl("GridProjAsChild"), DataGrid) Is Nothing Then
                ViewState("ProjsClientID") = e.Item.Cells(2).Text.Trim
                fp_fillChildGrid(e.Item.Cells(2).Text.Trim, CType(e.Item.FindControl("GridProjAsChild"), DataGrid), 0, True)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Sorts the client list. The expression must match a declared column and is prefixed with
    ''' "Client.". Clicking the same field again toggles the order, and a new field starts ASC.
    ''' Example after Page_Load's seed: clicking ClientCompany gives "Client.ClientCompany ASC", and
    ''' a second click gives DESC. The ORDER BY is saved to Session("fs_ClieOrderByRH") so
    ''' fp_PopulateClientGrid keeps it on later rebuilds. Exceptions are swallowed.
    ''' </summary>
    Private Sub gridClientRH_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridClientRH.SortCommand
        ViewState("gridClientRHSort") = True
        If Not fp_IsGridSortExpression(gridClientRH, e.SortExpression) Then Exit Sub
        Dim ls_sort As String

        Try
            Dim li_MaxRecords As Integer

            If Session("fs_ClieLastSortFieldRH") = e.SortExpression.ToString Then
                If Session("fs_ClieLastSortOrderRH") = "ASC" Then
                    ls_sort = "Client." & e.SortExpression.ToString & " DESC"
                    Session("fs_ClieLastSortOrderRH") = "DESC"
                Else
                    ls_sort = "Client." & e.SortExpression.ToString & " ASC"
                    Session("fs_ClieLastSortOrderRH") = "ASC"
                End If
            Else
                ls_sort = "Client." & e.SortExpression.ToString & " ASC"
                Session("fs_ClieLastSortOrderRH") = "ASC"
            End If

            Session("ClieSortFieldRH") = "Client." & e.SortExpression.ToString
            Session("fs_ClieOrderByRH") = " ORDER BY " & ls_sort

            ' Inserts whatever Session("fs_ClieWhereRH") holds between the saved SELECT, which
            ' already carries this page's filters, and the ORDER BY.
            Session("fs_CliesSQLRH") = Session("fs_ClieSelectRH") & Session("fs_ClieWhereRH") & _
             Session("fs_ClieOrderByRH") & ";"


            fdt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_CliesSQLRH"), CType(gridClientRH.CurrentPageIndex, Short), CType(ddRows.SelectedValue, Short), _
                        CType(Session("MaximumRecords"), Integer), False)

            ' If that combined query returns no rows, the query is rebuilt from the SELECT and
            ' ORDER BY alone and fetched again.
            If fdt.Rows.Count = 0 Then
                Session("fs_CliesSQLRH") = Session("fs_ClieSelectRH") & _
                                 Session("fs_ClieOrderByRH") & ";"
                fdt = Nothing
                fdt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_CliesSQLRH"), CType(gridClientRH.CurrentPageIndex, Short), CType(ddRows.SelectedValue, Short), _
                 CType(Session("MaximumRecords"), Integer), False)
            End If

            fp_BindGrid(gridClientRH, fdt)
            Session("fs_ClieLastSortFieldRH") = e.SortExpression.ToString
            gridClientRH.SelectedIndex = -1

            gridClientRH.SelectedIndex = -1

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Selecting a client row opens the detail panel for the whole client. The project ID is
    ''' cleared so every query builder takes its client-wide branch, and the client ID comes from
    ''' cell 2, trimmed. The Used grid, totals and Received grid are loaded in that order, the
    ''' create-invoice popup is set for the client with a blank project, and the view lands on the
    ''' Used tab with "( )" shown as the project.
    ''' </summary>
    Private Sub gridClientRH_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridClientRH.SelectedIndexChanged
        HideControls("Hide Grid")   'Show Edit Panel

        ViewState("ProjectIDfromGrid") = ""
        ViewState("ClientIDfromGrid") = ""
        ViewState("ClientIDfromGrid") = gridClientRH.SelectedItem.Cells(2).Text.Trim

        fp_gridRHUsed()   'Populate Retainer History - Used Grid
        fp_Retainers()
        fp_gridRHReceived()   'Populate Retainer History - Received Grid
        LnkBtnCreatInv.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Billing/RetainerInvoice.aspx?pClientID=" & ViewState("ClientIDfromGrid") & "&pProjectID=','ReceiveItem','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
        btnRetainerHistUsed_Click(Nothing, Nothing)
        LblDispProjID.Text = "( )"
        LblDispClientID.Text = "( " & ViewState("ClientIDfromGrid") & " )"
    End Sub
    Private Sub gridClientRH_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridClientRH.PageIndexChanged
        Try
            ' Reuses the full client query saved by fp_PopulateClientGrid or the sort handler, so
            ' the new page keeps the current filters and order.
            gp_BindGridAndHandlePaging(gridClientRH, e.NewPageIndex, Session("fs_CliesSQLRH"), False, ddRows.SelectedValue, False, Nothing)
        Catch ex As Exception
            ' Don't Do anything with the exptions here.
        End Try
    End Sub
    ''' <summary>
    ''' Applies a new rows-per-page value. The client grid goes back to page 0 with the new size,
    ''' the detail grids are rebound, and the value is saved so fp_GetLastUserInfo restores it on
    ''' the next first load. Any exception stops the remaining steps silently.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            gridClientRH.CurrentPageIndex = 0
            gridClientRH.PageSize = CInt(ddRows.SelectedValue)
            fp_PopulateClientGrid(gridClientRH.CurrentPageIndex)  'Populate Client Grid
            gridClientRH.SelectedIndex = -1

            fp_gridRHReceived()

            fp_gridRHUsed()

            fp_SaveDisplaySettings() ' save user settings

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Binds one page of psSQL into pGrid. When pbln_InitalizVirtCount is True, it first loads the
    ''' whole result to count its rows and sets that count as VirtualItemCount, together with the
    ''' page size. It then fetches only the requested page through gf_GetDataTable, binds it and
    ''' clears the selection.
    ''' </summary>
    Private Sub fp_DoPaging(ByVal pGrid As DataGrid, ByVal pCurrentPageIndex As Integer, _
                                            ByVal psSQL As String, ByVal pbln_InitalizVirtCount As Boolean, _
                                            ByVal pPageSize As Integer)

        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim li_VirtCount As Integer

        If pbln_InitalizVirtCount = True Then
            ds = New DataSet
            da = New OleDbDataAdapter(psSQL, CType(Session("cnGlobal"), OleDbConnection))
            da.Fill(ds, "DtTemp")
            li_VirtCount = ds.Tables("DtTemp").Rows.Count()
            pGrid.PageSize = pPageSize

            If Not IsDBNull(li_VirtCount) = True Then
                li_VirtCount = CType(li_VirtCount, Integer)
            Else
                li_VirtCount = 1
            End If

            pGrid.VirtualItemCount = li_VirtCount
        End If

        If pCurrentPageIndex = 0 Then
            pGrid.CurrentPageIndex = 0
        Else
            pGrid.CurrentPageIndex = pCurrentPageIndex
        End If

        fdt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), psSQL, CType(pCurrentPageIndex, Short), CType(pPageSize, Short), CType(fs_MaxRecords, Integer), False)
        fp_BindGrid(pGrid, fdt)
        pGrid.SelectedIndex = -1
    End Sub
    ''' <summary>
    ''' Switches between list mode ("Hide Edit Panel") and detail mode ("Hide Grid", the default).
    ''' The mode is compared trimmed and upper-cased, so letter case does not matter, and an unknown
    ''' mode changes nothing. lnkClose.Text set here decides what lnkClose_Click does. The client
    ''' grid's display style set here is what Page_PreRender checks to show the print and e-mail
    ''' links.
    ''' </summary>
    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid")
        Select Case pMode.Trim.ToUpper
            Case "Hide Edit Panel".Trim.ToUpper
                LnkBtnCreatInv.Visible = False   'Hide create invoice link always when showing retainer grid

                pnlEditPanel.Style.Add("display", "none")   'Hide Edit Panel
                gridClientRH.Style.Add("display", "block")   'Show Client Grid
                grdRetainerHistoryUsed.Style.Add("Visibility", "visible")
                GridRetHistReceived.Style.Add("Visibility", "hidden")
                PanelSumaryTabs.Style.Add("display", "none")

                toolbar2.Style.Add("display", "none")
                toolbar.Style.Add("display", "block")

                lnkClose.Text = "Close"
                lnkClose.ToolTip = "Close"
                ' The help handler returns false, so the click shows help on the client and does
                ' not post back.
                lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Retainer_History_List.htm',false);return false;")
                pnlFilters.Visible = True
            Case "Hide Grid".Trim.ToUpper
                pnlEditPanel.Style.Add("display", "block")   'Show Edit Panel
                gridClientRH.Style.Add("display", "none")   'Hide Client Grid
                grdRetainerHistoryUsed.Style.Add("Visibility", "visible")
                GridRetHistReceived.Style.Add("Visibility", "hidden")
                PanelSumaryTabs.Style.Add("display", "block")

                ' "Return" makes lnkClose_Click go back to the list instead of closing the page.
                lnkClose.Text = "Return"
                lnkClose.ToolTip = "Return"

                Dim lblstatus As Boolean = True
                lblCliCompany.Visible = Not lblstatus
                lblCliCompany0.Visible = Not lblstatus
                LblCliID.Visible = Not lblstatus
                LblCliID0.Visible = Not lblstatus
                LblProjectID.Visible = Not lblstatus
                LblProjectID0.Visible = Not lblstatus

                toolbar2.Style.Add("display", "none")
                toolbar.Style.Add("display", "block")

                lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Retainer_History_-_Summary_Tab.htm',false);return false;")
                pnlFilters.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Runs after every event handler, so its settings win for the response. The tab buttons are
    ''' made to post back with their own IDs as the event target. Print and e-mail links appear only
    ''' in detail mode, detected by the client grid's display style being "none". txtMsg is shown
    ''' only when hdnCurrentTab is "pnlPaymentTab", the Received grid has no rows and the page is in
    ''' detail mode.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        btnRetHistPayment.Attributes.Add("onclick", "javascript:__doPostBack('btnRetHistPayment','');")
        btnRetainerHistUsed.Attributes.Add("onclick", "javascript:__doPostBack('btnRetainerHistUsed','');")
        If gridClientRH.Style("display") = "none" Then
            lnkPrint.Visible = True
            lnkEmail.Visible = True
        Else
            lnkPrint.Visible = False
            lnkEmail.Visible = False
        End If
        If hdnCurrentTab.Value = "pnlPaymentTab" Then
            If GridRetHistReceived.Items.Count <= 0 And gridClientRH.Style("display").ToUpper = "NONE" Then
                txtMsg.Visible = True
            Else
                txtMsg.Visible = False
            End If
        Else
            txtMsg.Visible = False
        End If
    End Sub

    Private Sub LnkBtnPayDetPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkBtnPayDetPrint.Click
        ' Called without a report name, so fp_PrintReport uses its default account-transaction
        ' report.
        fp_PrintReport()
    End Sub

    Private Sub lnkPrintRH1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrintRH1.Click
        ' Each print link passes a fixed report path relative to Session("ReportsPath"); the
        ' filter still comes from the selected client or project.
        fp_PrintReport("Billing\Account Transaction.rpt")
    End Sub

    Private Sub lnkPrintRH2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrintRH2.Click
        fp_PrintReport("Client\Client Retainer Summary.rpt")
    End Sub

    Private Sub lnkPrintRH3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrintRH3.Click
        fp_PrintReport("Payment\Retainer_History.rpt")
    End Sub

    ''' <summary>
    ''' One handler serves all three e-mail links and picks the report from the sender's upper-cased
    ''' ID; an unrecognised ID falls back to the account-transaction report. Passing True switches
    ''' fp_PrintReport's output mode to "EMAIL".
    ''' </summary>
    Private Sub lnkEmailRH1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkEmailRH3.Click, lnkEmailRH1.Click, lnkEmailRH2.Click

        Dim ls_report As String
        Select Case CType(sender, LinkButton).ID.ToUpper
            Case "LNKEMAILRH1" : ls_report = "Billing\Account Transaction.rpt"

            Case "LNKEMAILRH2" : ls_report = "Client\Client Retainer Summary.rpt"

            Case "LNKEMAILRH3" : ls_report = "Payment\Retainer_History.rpt"

            Case Else : ls_report = "Billing\Account Transaction.rpt"
        End Select
        fp_PrintReport(ls_report, True)
    End Sub
End Class
