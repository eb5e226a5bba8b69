Imports System.Web
Imports System.Web.UI.WebControls

Partial Class Billing_MemorizedInvoicesMain
    Inherits BasePage

#Region "FORM LOAD"
    '****************************************************************
    ' Objective: Memorized Invoice Page Load Event
    ' Module : Billing
    ' Last Modified: 13 Jan 2011
    '****************************************************************
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Security Settings for Page
        If Session("MainSecurity_MemorizedInvoice") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Page)

        If Not Page.IsPostBack Then    'Page is loading for the first time 
            fp_GetMemorizedInvSettings()
            fp_getUserSecurity()
            fp_ImplementSecurities()
            txtStartDate.Text = System.DateTime.Now.Date
            txtEndDate.Text = System.DateTime.Now.Date
            gridMI.Columns(2).HeaderText = CType(Session("gs_Project_CusLabels_0") & " ID", String)
            gridMI.Columns(3).HeaderText = CType(Session("Client_CustomLabel") & " ID", String)
            ' Filling Employee ID for Supervisor
            fp_FillEmployeeID()

            ' Filling Memorized Schedules Grid
            If Not Request.QueryString("CalledFrom") Is Nothing Then
                fp_fillEditPanel()
            Else
                fp_FillGrid()
                ' Hiding Buttons on Edit Panel
                fp_HideShowControls("HIDE_EDIT_PANEL")
            End If

        End If
        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        'If Culture is using full year in DateTimeFormat, then change it to 2 digits.
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
    End Sub
    Private Sub fp_GetMemorizedInvSettings()
        Try
            If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then
                Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(Session("cnGlobal"), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper))
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Copies the selected grid row into the edit panel by fixed cell positions, so the grid's
    ''' column order is a contract this method depends on. Cell 0 is the schedule's RecurringID and
    ''' cell 19 is the type that ItemDataBound maps to icons (0 manual, 1 retainer, anything else
    ''' project). It runs when a row is selected and is also called directly by fp_fillEditPanel
    ''' with Nothing for both arguments, so it must never read sender or e.
    ''' </summary>
    Protected Sub gridMI_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridMI.SelectedIndexChanged
        'Update Invoice details with selected grid values
        If gridMI.SelectedItem.Cells(19).Text = "2" Then
            ' Project-type rows (type "2") show the project ID from cell 2 and allow draft
            ' processing while the notify panel is greyed out. All other rows show the invoice
            ' number from cell 1.
            txtInvoice.Text = gridMI.SelectedItem.Cells(2).Text
            lblInvoice.Text = CType(Session("gs_Project_CusLabels_0") & " ID:", String)
            pnlNotifySettings.Enabled = False 'Greyed out Options on Edit Pattern
            chkProcessAsDraft.Enabled = True
        Else
            txtInvoice.Text = gridMI.SelectedItem.Cells(1).Text
            lblInvoice.Text = "Invoice:"
            pnlNotifySettings.Enabled = True
            chkProcessAsDraft.Enabled = False
            chkReleaseTime.Enabled = True
            chkReleaseExpenses.Enabled = True
            'Greyed out Options on Edit Pattern
            If gridMI.SelectedItem.Cells(19).Text = "1" Then 'Release options are not available for retainer invoices
                ' Type "1" rows get the release checkboxes disabled, the same rule
                ' fp_fillEditPanel applies when called from the retainer history page.
                chkReleaseTime.Enabled = False
                chkReleaseExpenses.Enabled = False
            End If
        End If
        txtName.Text = gridMI.SelectedItem.Cells(4).Text
        ddFrequency.SelectedValue = gridMI.SelectedItem.Cells(5).Text
        ' The grid renders an empty cell as the entity "&nbsp;", so both that text and an empty
        ' string mean no stored start date, and today is used instead.
        If gridMI.SelectedItem.Cells(6).Text <> "" And gridMI.SelectedItem.Cells(6).Text <> "&nbsp;" Then
            Dim arrDate As Date
            arrDate = CDate(gridMI.SelectedItem.Cells(6).Text)
            txtStartDate.Text = arrDate
        Else
            txtStartDate.Text = System.DateTime.Now.Date
        End If

        ' The inactive flag is read from the row's template checkbox, not from a text cell.
        ' fp_UpdateSchedule compares this same checkbox with chkInactive to detect reactivation.
        chkInactive.Checked = CType(gridMI.SelectedItem.FindControl("chkGridInactive"), System.Web.UI.WebControls.CheckBox).Checked
        ' Cell 22 value "1" matches AlertType 1 written by the save and update methods, meaning a
        ' named employee processes the invoice. Any other value is treated as automatic processing
        ' with notification. Cell 12 holds the employee for either mode, so it fills the matching
        ' textbox and the other one is cleared.
        If gridMI.SelectedItem.Cells(22).Text = "1" Then
            optAutomaticallyProcess.Checked = False
            optProcessedBy.Checked = True
            txtProcessedByEmp.Text = gridMI.SelectedItem.Cells(12).Text
            txtInformToEmp.Text = ""
        Else
            optProcessedBy.Checked = False
            optAutomaticallyProcess.Checked = True
            txtInformToEmp.Text = gridMI.SelectedItem.Cells(12).Text
            txtProcessedByEmp.Text = ""
        End If
        txtDescription.Text = IIf(gridMI.SelectedItem.Cells(9).Text = "&nbsp;", "", gridMI.SelectedItem.Cells(9).Text)
        optRepeat.Checked = False
        optNeverExpires.Checked = False
        optEndDate.Checked = False
        ' Cell 10 selects the expiry mode and cell 11 holds its value. "1" is never expires. "2"
        ' is an end date stored as an OLE Automation number. Anything else is a repeat count that
        ' was stored as a span of days.
        If gridMI.SelectedItem.Cells(10).Text = "1" Then
            optNeverExpires.Checked = True
        ElseIf gridMI.SelectedItem.Cells(10).Text = "2" Then
            optEndDate.Checked = True
            If gridMI.SelectedItem.Cells(11).Text <> "" And gridMI.SelectedItem.Cells(11).Text <> "&nbsp;" Then
                ' FromOADate reverses the ToOADate used when saving. For example, a stored 45000
                ' becomes 15 March 2023.
                Dim endDate As Date = Date.FromOADate(CType(gridMI.SelectedItem.Cells(11).Text, Double))
                txtEndDate.Text = endDate
            Else
                txtEndDate.Text = System.DateTime.Now.Date
            End If
        Else
            optRepeat.Checked = True
            ' Cell 11 holds the day span from the start date to the end of the last period, and
            ' this converts it back into a period count. Weekly: 21 days gives 21 / 7 = 3.
            ' Monthly: a start of 31 Jan 2023 plus 59 days is 31 Mar 2023, which is a 2-month
            ' difference. The divisions produce a Double, so a span that is not a whole number of
            ' periods shows as a fraction. An unrecognised frequency shows the raw day span.
            Dim iRepeat As String = gridMI.SelectedItem.Cells(11).Text
            ' The start date is rebuilt from its day, month and year through
            ' gf_ConvertDateToString, the same construction the save and update methods use. This
            ' means both directions measure from the same base date.
            Dim arrStartDate As Date = CDate(gf_ConvertDateToString(CDate(txtStartDate.Text).Day, CDate(txtStartDate.Text).Month, CDate(txtStartDate.Text).Year))
            Select Case ddFrequency.SelectedValue.ToUpper
                Case "WEEKLY"
                    iRepeat = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddDays(CInt(iRepeat))) / 7
                Case "BIWEEKLY"
                    iRepeat = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddDays(CInt(iRepeat))) / 14
                Case "SEMIMONTHLY"
                    iRepeat = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddDays(CInt(iRepeat))) / 15
                Case "MONTHLY"
                    iRepeat = DateDiff(DateInterval.Month, arrStartDate, arrStartDate.AddDays(CInt(iRepeat)))
                Case "BIMONTHLY"
                    iRepeat = DateDiff(DateInterval.Month, arrStartDate, arrStartDate.AddDays(CInt(iRepeat))) / 2
                Case "QUARTERLY"
                    iRepeat = DateDiff(DateInterval.Month, arrStartDate, arrStartDate.AddDays(CInt(iRepeat))) / 3
                Case "SEMI-ANNUALLY"
                    iRepeat = DateDiff(DateInterval.Month, arrStartDate, arrStartDate.AddDays(CInt(iRepeat))) / 6
                Case "ANNUALLY"
                    iRepeat = DateDiff(DateInterval.Year, arrStartDate, arrStartDate.AddDays(CInt(iRepeat)))
            End Select
            txtRepeat.Text = iRepeat
        End If
        ' Cell 13 decodes the TransactionOption that the save and update methods build. The base
        ' is 1 for the next invoice number or 2 for a custom number, plus 3 to release time and
        ' plus 6 to release expenses. Values 1, 4, 7 and 10 therefore have base 1.
        If gridMI.SelectedItem.Cells(13).Text = "1" OrElse gridMI.SelectedItem.Cells(13).Text = "4" OrElse _
            gridMI.SelectedItem.Cells(13).Text = "7" OrElse gridMI.SelectedItem.Cells(13).Text = "10" Then
            optCustomInvoiceNo.Checked = False
            optNextInvoiceNo.Checked = True
        Else
            optNextInvoiceNo.Checked = False
            optCustomInvoiceNo.Checked = True
        End If


        ' Release time is set for 4, 5, 10 and 11, the values that include the +3. For example, 11
        ' = 2 + 3 + 6 means custom number, release time and release expenses.
        If gridMI.SelectedItem.Cells(13).Text = "4" OrElse gridMI.SelectedItem.Cells(13).Text = "5" OrElse gridMI.SelectedItem.Cells(13).Text = "10" OrElse gridMI.SelectedItem.Cells(13).Text = "11" Then
            chkReleaseTime.Checked = True
        Else
            chkReleaseTime.Checked = False
        End If

        ' Release expenses is set for 7, 8, 10 and 11, the values that include the +6.
        If gridMI.SelectedItem.Cells(13).Text = "7" OrElse gridMI.SelectedItem.Cells(13).Text = "8" OrElse gridMI.SelectedItem.Cells(13).Text = "10" OrElse gridMI.SelectedItem.Cells(13).Text = "11" Then
            chkReleaseExpenses.Checked = True
        Else
            chkReleaseExpenses.Checked = False
        End If

        txtPrefix.Text = gridMI.SelectedItem.Cells(14).Text
        Dim arrInv() As String = New String(3) {}
        ' NextInvNo is stored as prefix, last number and suffix joined by Chr(254), so splitting
        ' restores the three boxes. The code expects exactly that three-part layout in cell 14.
        arrInv = gridMI.SelectedItem.Cells(14).Text.ToString.Split(Chr(254))
        txtPrefix.Text = arrInv(0)
        txtLastInvoiceNo.Text = arrInv(1)
        txtSuffix.Text = arrInv(2)

        If gridMI.SelectedItem.Cells(15).Text <> "&nbsp;" Then
            ' Memo text passes through CRTF2Text before it is shown. An empty cell leaves txtMemo
            ' unchanged.
            txtMemo.Text = CRTF2Text(gridMI.SelectedItem.Cells(15).Text)
        End If
        chkUseMemo.Checked = gridMI.SelectedItem.Cells(20).Text
        txtAmount.Text = Format(gridMI.SelectedItem.Cells(21).Text, "Currency")
        chkProcessAsDraft.Checked = CBool(gridMI.SelectedItem.Cells(25).Text)
        ' Hiding Buttons on Grid Panel
        fp_HideShowControls("HIDE_GRID")
        ' fp_HideShowControls("HIDE_GRID") makes lnkSave visible, so it has to be hidden again
        ' after that call. Swapping these two lines would offer Save for an existing schedule.
        lnkSave.Visible = False 'Save is not offered while the settings of an existing schedule are displayed
    End Sub
    ''' <summary>
    ''' Runs once per bound row during DataBind. The ItemType test skips header, footer and pager
    ''' rows, which have no imgType, imgEdit or imgDeleteButton controls.
    ''' </summary>
    Protected Sub gridMI_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridMI.ItemDataBound

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            If e.Item.Cells(19).Text.Trim = "0" Then
                CType(e.Item.FindControl("imgType"), System.Web.UI.WebControls.Image).ImageUrl = "../Theme/CustomImages/ManualInvoice.png"
                CType(e.Item.FindControl("imgType"), System.Web.UI.WebControls.Image).ToolTip = "Manual Invoice"
            ElseIf e.Item.Cells(19).Text.Trim = "1" Then
                CType(e.Item.FindControl("imgType"), System.Web.UI.WebControls.Image).ImageUrl = "../Theme/CustomImages/Retainer.png"
                CType(e.Item.FindControl("imgType"), System.Web.UI.WebControls.Image).ToolTip = "Retainer Invoice"
            Else
                CType(e.Item.FindControl("imgType"), System.Web.UI.WebControls.Image).ImageUrl = "../Theme/CustomImages/project.png"
                CType(e.Item.FindControl("imgType"), System.Web.UI.WebControls.Image).ToolTip = Session("gs_Project_CusLabels_0")
            End If

            ' These flags are written to ViewState by fp_getUserSecurity on first load only.
            ' ViewState carries them across postbacks, so later rebinds keep the same enabled
            ' state without reading security again.
            CType(e.Item.FindControl("imgEdit"), LinkButton).Enabled = ViewState("giMemInv_AllowUpdate") 'Edit Button
            CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Enabled = ViewState("giMemInv_AllowDelete")  'Delete Button
            ' When the page is opened from a project, the row whose cell 2 matches the
            ' TransactionInvNum query value is selected during binding. fp_fillEditPanel relies on
            ' this selection existing before it calls gridMI_SelectedIndexChanged. If several rows
            ' match, the last one bound wins.
            If Not Request.QueryString("CalledFrom") Is Nothing Then
                If Request.QueryString("CalledFrom") = "Project" Then
                    If e.Item.Cells(2).Text.Trim = Request.QueryString("TransactionInvNum") Then
                        gridMI.SelectedIndex = e.Item.ItemIndex
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Deletes the schedule whose RecurringID is in cell 0 of the clicked row.
    ''' </summary>
    Protected Sub gridMI_DeleteCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridMI.DeleteCommand
        'Delete Memorized Schedule Entry
        Dim ls_SQLSTMT As String = ""
        Try
            ' The GUID literal differs by provider. "SQL" uses a quoted braced string, and every
            ' other provider uses the {guid {...}} form that the JET branches of this page also
            ' use.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_SQLSTMT = "DELETE FROM RecurringSchedules WHERE RecurringID ='{" & e.Item.Cells.Item(0).Text.Trim & "}'"
            Else
                ls_SQLSTMT = "DELETE FROM RecurringSchedules WHERE RecurringID ={guid {" & e.Item.Cells.Item(0).Text.Trim & "}}"
            End If
            ' The message and grid refresh happen only when at least one row was removed. A delete
            ' that matched nothing leaves the grid as it was, with no feedback.
            If gf_ExecuteQuery(Session("cnGlobal"), ls_SQLSTMT) > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesMain), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Data Deleted Successfully.','MID') ; </script>")
                'Refresh the grid.
                fp_FillGrid()
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        End Try
    End Sub

    ''' <summary>
    ''' Leaves the edit panel. When another page opened this one, it redirects back there; for a
    ''' project, txtInvoice holds the project ID passed on. A CalledFrom value not listed here does
    ''' nothing. Without CalledFrom, the grid view is restored and reloaded.
    ''' </summary>
    Protected Sub lnkEditClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkEditClose.Click
        If Not Request.QueryString("CalledFrom") Is Nothing Then
            If Request.QueryString("CalledFrom") = "MI" Then
                Response.Redirect("ManualInvoice.aspx")
            ElseIf Request.QueryString("CalledFrom") = "IR" Then
                Response.Redirect("InvReview.aspx")
            ElseIf Request.QueryString("CalledFrom") = "RH" Then
                Response.Redirect("..\Billing\RetainerHistory.aspx")
            ElseIf Request.QueryString("CalledFrom") = "Project" Then
                Response.Redirect("../Project/ProjectEdit.aspx?ProjectID=" + Server.UrlEncode(txtInvoice.Text.Trim))
            End If
        Else
            fp_HideShowControls("HIDE_EDIT_PANEL")
            fp_FillGrid()
        End If


    End Sub

    ''' <summary>
    ''' Closing from the grid view is done entirely in client script through LogoutNavigator.
    ''' </summary>
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesMain), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' Save Memorized Transaction
        fp_SaveSchedule()
    End Sub

    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        'Update Memorized Schedule Entry
        fp_UpdateSchedule()
    End Sub
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Client handlers are attached on every render. The employee boxes call GetItems with
        ' 'MemoInvoiceTableAjax', the Session key fp_FillEmployeeID fills on first load, so
        ' suggestions depend on that method having run. Typing a '[' clears the box.
        lstEmp1.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtProcessedByEmp&flts=True&SkipEmployeeControl=True&ShowSupervisor=True','divFullList','txtProcessedByEmp');")
        lstEmp2.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtInformToEmp&flts=True&SkipEmployeeControl=True&ShowSupervisor=True','divFullList','txtInformToEmp');")

        txtProcessedByEmp.Attributes.Add("onclick", "javascript:selectOptionBox(1);")
        txtProcessedByEmp.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'MemoInvoiceTableAjax',true)")
        txtProcessedByEmp.Attributes.Add("autocomplete", "off")
        txtProcessedByEmp.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProcessedByEmp')")

        txtInformToEmp.Attributes.Add("onclick", "javascript:selectOptionBox(2);")
        txtInformToEmp.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'MemoInvoiceTableAjax',true)")
        txtInformToEmp.Attributes.Add("autocomplete", "off")
        txtInformToEmp.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtInformToEmp')")

        ' Repeat count is limited to digits at the keyboard because the save and update methods
        ' assign it to an Integer, and non-numeric text would raise there.
        txtRepeat.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtMemo.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        txtDescription.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtDescription.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        txtLastInvoiceNo.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtSuffix.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtSuffix.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtPrefix.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtPrefix.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        ' Open Memorized Invoices List on Later Click
        lnkInvoice.Attributes.Add("href", "javascript:var Nwnd= window.open('MemorizedInvoicesList.aspx','MemorizedInvoices','status=0,top=200,left=50,toolbar=0,width=700,height=600,scrollbars=1,resizable=0');Nwnd.focus();")
    End Sub

#End Region


#Region "FUNCTIONS"
    ''' <summary>
    ''' Clearing SelectedIndex before rebinding removes any highlighted row. Only the project flow
    ''' in ItemDataBound can set it again during the bind.
    ''' </summary>
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        gridMI.SelectedIndex = -1
        fp_FillGrid()
    End Sub
    ''' <summary>
    ''' Returns focus to the box after its text-change postback so the user can keep typing or
    ''' choosing from the list.
    ''' </summary>
    Protected Sub txtInformToEmp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInformToEmp.TextChanged
        txtInformToEmp.Focus()
    End Sub
    Protected Sub txtProcessedByEmp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProcessedByEmp.TextChanged
        txtProcessedByEmp.Focus()
    End Sub


    ''' <summary>
    ''' Builds the grid data in three queries merged in memory rather than one join. First it loads
    ''' every schedule with placeholder columns, then fills project amounts and clients, then fills
    ''' invoice details from the transaction table or, failing that, retainer history.
    ''' </summary>
    Private Sub fp_FillGrid()
        '****************************************************************
        ' Purpose: Fill Grid for Memorized Invoice Page
        '
        ' Modification history:
        '
        ' Date      By      Reason
        '****************************************************************
        Dim ls_Sql As String
        Dim ls_FieldList As String = ""
        Dim ls_TableList As String = ""
        Dim lo_Dt As New DataTable
        Dim lo_InvoiceDt As DataTable = Nothing
        Dim lo_ProjectDt As DataTable = Nothing
        Dim lo_dr As DataRow
        Try
            ' The empty-string columns reserve InvoiceNumber, InvBillAmt and ClientID for the
            ' later passes. ProjID copies ProjectID so the project pass has a column to match on
            ' and the invoice pass can overwrite it.
            ls_Sql = "SELECT RecurringSchedules.*, '' AS InvoiceNumber, ProjectID AS ProjID, '' AS InvBillAmt, '' AS ClientID FROM RecurringSchedules"
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                ' For each joined field, the transaction value is taken when present and the
                ' retainer history value otherwise. SQL expresses this with CASE and other
                ' providers with IIF, but both produce the same five aliases.
                ls_FieldList = "(SELECT CASE WHEN(TransactionTable.ClientID IS NULL) THEN RetainerHistory.ClientID ELSE TransactionTable.ClientID END) AS ClientID, "
                ls_FieldList += "(SELECT CASE WHEN(TransactionTable.TransactionInvNum IS NULL) THEN RetainerHistory.TransactionInvNum ELSE TransactionTable.TransactionInvNum END) AS InvoiceNumber, "
                ls_FieldList += "(SELECT CASE WHEN(TransactionTable.ProjectID IS NULL) THEN RetainerHistory.ProjectID ELSE TransactionTable.ProjectID END) AS ProjID, "
                ls_FieldList += "(SELECT CASE WHEN(TransactionTable.TransactionInvBillAmt IS NULL) THEN RetainerHistory.TransactionInvBillAmt ELSE TransactionTable.TransactionInvBillAmt END) AS InvBillAmt, "
                ls_FieldList += "(SELECT CASE WHEN(TransactionTable.TransactionID IS NULL) THEN RetainerHistory.TransactionID ELSE TransactionTable.TransactionID END) AS TID "
            Else
                ls_FieldList = "IIF(TransactionTable.ClientID IS NULL, RetainerHistory.ClientID, TransactionTable.ClientID) AS ClientID, "
                ls_FieldList += "IIF(TransactionTable.TransactionInvNum IS NULL, RetainerHistory.TransactionInvNum, TransactionTable.TransactionInvNum) AS InvoiceNumber, "
                ls_FieldList += "IIF(TransactionTable.ProjectID IS NULL, RetainerHistory.ProjectID, TransactionTable.ProjectID) AS ProjID, "
                ls_FieldList += "IIF(TransactionTable.TransactionInvBillAmt IS NULL, RetainerHistory.TransactionInvBillAmt, TransactionTable.TransactionInvBillAmt) AS InvBillAmt, "
                ls_FieldList += "IIF(TransactionTable.TransactionID IS NULL, RetainerHistory.TransactionID, TransactionTable.TransactionID) AS TID "
            End If
            ' The field list becomes a complete SELECT body, joined from RecurringSchedules so
            ' every schedule appears once per matching transaction. "SELECT " is prepended when it
            ' runs.
            ls_FieldList += "FROM (RecurringSchedules LEFT JOIN TransactionTable ON RecurringSchedules.TransactionID = TransactionTable.TransactionID) "
            ls_FieldList += "LEFT JOIN RetainerHistory ON RecurringSchedules.TransactionID = RetainerHistory.TransactionID;"
            lo_Dt = gf_GetDataTable2(Session("cnGlobal"), ls_Sql, True)

            ' ls_FieldList is set on both provider branches, so both merge passes always run here.
            If ls_FieldList.Trim <> "" Then
                lo_ProjectDt = gf_GetDataTable2(Session("cnGlobal"), "SELECT ProjectID, ProjectConAmt, ClientID FROM Project;", True)
                ' Pass 1 matches each project against schedules by ProjID and copies its contract
                ' amount and client. Single quotes are doubled for DataTable.Select filter syntax,
                ' so O'Neil becomes 'O''Neil'.
                For Each lo_dr In lo_ProjectDt.Rows
                    For Each row As DataRow In lo_Dt.Select("ProjID='" & lo_dr("ProjectID").ToString().Replace("'", "''") & "'")
                        row("InvBillAmt") = lo_dr("ProjectConAmt")
                        row("ClientID") = lo_dr("ClientID")
                    Next
                Next

                lo_InvoiceDt = gf_GetDataTable2(Session("cnGlobal"), "SELECT " & ls_FieldList, True)

                ' Pass 2 runs after pass 1, so for a schedule whose TransactionID equals a
                ' returned TID, the invoice values overwrite what the project pass wrote. Both
                ' passes scan lo_Dt once per source row.
                For Each lo_dr In lo_InvoiceDt.Rows
                    For Each row As DataRow In lo_Dt.Select("TransactionID='" & lo_dr("TID").ToString() & "'")
                        row("InvoiceNumber") = lo_dr("InvoiceNumber")
                        row("ProjID") = lo_dr("ProjID")
                        row("InvBillAmt") = lo_dr("InvBillAmt")
                        row("ClientID") = lo_dr("ClientID")
                    Next
                Next
            End If
            ' Binding raises ItemDataBound for each row, which sets icons, button states and the
            ' project preselection.
            With gridMI
                .DataSource = lo_Dt
                .DataBind()
            End With
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' The references are released whether or not loading failed. Failures go to
            ' gp_ExceptionHandler and the grid keeps its previous data.
            lo_Dt = Nothing
            lo_InvoiceDt = Nothing
            lo_ProjectDt = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Switches between the grid view and the edit panel. Any mode string other than the two
    ''' handled leaves everything unchanged. Panels are toggled through the CSS display style, so
    ''' both stay in the page markup, while the menu links use Visible.
    ''' </summary>
    Private Sub fp_HideShowControls(ByVal pMode As String)
        '****************************************************************
        ' Purpose: Managing controls visibility on Menu Buttons
        '
        ' Modification history:
        '
        ' Date      By      Reason
        '****************************************************************
        If pMode = "HIDE_EDIT_PANEL" Then
            ' The help link target changes with the view so help matches what is on screen.
            pnlEditPanel.Style.Add("display", "none")
            pnlMain.Style.Add("display", "block")
            lnkSave.Visible = False
            lnkUpdate.Visible = False
            lnkEditClose.Visible = False
            lnkInvoice.Visible = True
            lnkRefresh.Visible = True
            lnkClose.Visible = True
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Memorized_Invoices_List.htm',false)")
        ElseIf pMode = "HIDE_GRID" Then
            pnlEditPanel.Style.Add("display", "block")
            pnlEditPanel.Style.Add("top", "46px")
            pnlMain.Style.Add("display", "none")
            lnkSave.Visible = True
            lnkUpdate.Visible = True
            lnkEditClose.Visible = True
            lnkInvoice.Visible = False
            lnkRefresh.Visible = False
            lnkClose.Visible = False

            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Automatic_Billing.htm',false)")
        End If
    End Sub

#Region "Modify Recurring Schedules"
    ''' <summary>
    ''' Builds a single UPDATE statement step by step and runs it once at the end. Every validation
    ''' failure exits before execution, so nothing is written partially. It reads the original name,
    ''' RecurringID, inactive state and ProcessCounter from gridMI.SelectedItem, so a row must be
    ''' selected first; in the project flow, fp_fillEditPanel makes that selection.
    ''' </summary>
    Private Sub fp_UpdateSchedule()
        '****************************************************************
        ' Purpose: Updating Memorized Schedule 
        '
        ' Modification history:
        '
        ' Date      By      Reason
        '****************************************************************
        Dim ls_TableList As String = ""
        Dim ls_FieldList As String = ""
        Dim ls_Value As String
        ' ls_NextInvNo is reused: first for the RecurValue day span, then for the
        ' TransactionOption code.
        Dim ls_NextInvNo As Integer

        ls_FieldList = "UPDATE RecurringSchedules SET "

        Try
            ' Validating for Empty Name
            If txtName.Text.Trim = "" Then
                Alert.Show("Please enter memorized record name.", "", False, "", Page.Title)
                txtName.Focus()
                Exit Sub
            Else
                ' Validating for Already Recorded Name
                If txtName.Text.Trim.ToUpper <> CType(Me.gridMI.SelectedItem.Cells(4).Text, String).ToUpper AndAlso gf_ExecuteQueryScalar("SELECT Count(RecurringName) FROM RecurringSchedules WHERE RecurringName='" & txtName.Text.Trim.Replace("'", "''") & "'", Session("CnGlobal")) <> "0" Then
                    ' The duplicate-name check is skipped when the name matches the selected row's
                    ' original name in cell 4, ignoring case. This lets a schedule be saved
                    ' without renaming it while still blocking a clash with another schedule.
                    Alert.Show("The Record name you entered already exists, please chose different one.", "", False, "", Page.Title)
                    txtName.Focus()
                    Exit Sub
                End If

            End If

            'Generating Repeat and Expiration Value on Pattern of Retainer related
            'if it is just a name edit then there should be no need to change any value for it.
            If optNeverExpires.Checked Then
                ' Never-expires sets only RecurOption and leaves the stored RecurValue as it was.
                ' A new save writes 0 instead.
                ls_FieldList = ls_FieldList & "RecurOption = 1, "
            ElseIf optEndDate.Checked Then
                ls_FieldList = ls_FieldList & "RecurOption = 2, "
                ls_Value = gf_ConvertDateToString(CDate(txtEndDate.Text).Day, CDate(txtEndDate.Text).Month, CDate(txtEndDate.Text).Year)
                ' The end date is stored as an OLE Automation number, so 15 Mar 2023 becomes
                ' 45000. gridMI_SelectedIndexChanged reads it back with FromOADate.
                ls_FieldList = ls_FieldList & "RecurValue = " & CDate(ls_Value).ToOADate & ", "
            Else
                If txtRepeat.Text = "" Then
                    Alert.Show("Please enter the number of times to generate the invoice.", "", False, "", Page.Title)
                    txtRepeat.Focus()
                    Exit Sub
                Else
                    ls_FieldList = ls_FieldList & "RecurOption = 3, "

                    ' The trimmed text converts implicitly to Integer. Non-numeric input raises
                    ' and ends up in the Catch, so no update is run.
                    ls_NextInvNo = txtRepeat.Text.Trim

                    Dim arrStartDate As Date = CDate(gf_ConvertDateToString(CDate(txtStartDate.Text).Day, CDate(txtStartDate.Text).Month, CDate(txtStartDate.Text).Year))
                    ' RecurValue stores the number of days from the start to the end of the
                    ' requested periods. Example: monthly, start 31 Jan 2023, repeat 2 gives
                    ' AddMonths(2) = 31 Mar 2023, which is 59 days. Month and year frequencies use
                    ' calendar arithmetic, so the same count gives different day spans for
                    ' different starts. An unrecognised frequency stores the raw count.
                    Select Case ddFrequency.SelectedValue.ToUpper
                        Case "WEEKLY"
                            ls_NextInvNo = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddDays(7 * ls_NextInvNo))
                        Case "BIWEEKLY"
                            ls_NextInvNo = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddDays(14 * ls_NextInvNo))
                        Case "SEMIMONTHLY"
                            ls_NextInvNo = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddDays(15 * ls_NextInvNo))
                        Case "MONTHLY"
                            ls_NextInvNo = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddMonths(ls_NextInvNo))
                        Case "BIMONTHLY"
                            ls_NextInvNo = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddMonths(2 * ls_NextInvNo))
                        Case "QUARTERLY"
                            ls_NextInvNo = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddMonths(3 * ls_NextInvNo))
                        Case "SEMI-ANNUALLY"
                            ls_NextInvNo = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddMonths(6 * ls_NextInvNo))
                        Case "ANNUALLY"
                            ls_NextInvNo = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddYears(1 * ls_NextInvNo))
                    End Select


                    ls_FieldList = ls_FieldList & "RecurValue = " & ls_NextInvNo & ", "
                End If
            End If
            'Retainer related on Take Option
            'if it is just a name edit then there should be no need to change any value for it.
            If optProcessedBy.Checked = True Then
                ' AlertType 1 means the named employee processes the invoice. The matching name
                ' box must not be empty.
                ls_FieldList = ls_FieldList & "AlertType = 1, "
                If txtProcessedByEmp.Text.Trim = "" Then
                    Alert.Show("Please specify to whom the invoice will be shown for processing.", "", False, "", Page.Title)
                    txtProcessedByEmp.Focus()
                    Exit Sub
                Else
                    ls_FieldList = ls_FieldList & "EmployeeID = '" & txtProcessedByEmp.Text.Trim.Replace("'", "''") & "', "
                End If
            Else
                ' AlertType 2 means automatic processing with the named employee notified.
                ls_FieldList = ls_FieldList & "AlertType = 2, "

                If txtInformToEmp.Text.Trim = "" Then
                    Alert.Show("Please specify to who will be notified about the processing of invoice.", "", False, "", Page.Title)
                    txtInformToEmp.Focus()
                    Exit Sub
                Else
                    ls_FieldList = ls_FieldList & "EmployeeID = '" & txtInformToEmp.Text.Trim.Replace("'", "''") & "', "
                End If
            End If
            ' Builds TransactionOption: base 1 for next number or 2 for custom, then +3 for
            ' release time and +6 for release expenses. For example, next number with release
            ' expenses only gives 1 + 6 = 7. gridMI_SelectedIndexChanged decodes this same
            ' encoding.
            If optNextInvoiceNo.Checked Then
                ls_NextInvNo = 1
            Else
                ls_NextInvNo = 2
            End If
            ' Prompt User to enter a non zero custom invoice number.
            If optCustomInvoiceNo.Checked Then
                If txtLastInvoiceNo.Text = "" Then
                    Alert.Show("You have selected to use custom invoice number, Please specify the one.", "", False, "", Page.Title)
                    txtLastInvoiceNo.Focus()
                    Exit Sub
                Else
                    ' The combined length of prefix, number and suffix is capped at 93. Focus goes
                    ' to the suffix if it has text, else the prefix, else the number.
                    If txtLastInvoiceNo.Text.Length + txtPrefix.Text.Length + txtSuffix.Text.Length > 93 Then
                        Alert.Show("The Custom Invoice Number length exceeds the maximum limit of 93 characters.", "", False, "", Page.Title)
                        If txtSuffix.Text <> "" Then
                            txtSuffix.Focus()
                        ElseIf txtPrefix.Text <> "" Then
                            txtPrefix.Focus()
                        Else
                            txtLastInvoiceNo.Focus()
                        End If
                        Exit Sub
                    End If
                End If
            End If
            If chkReleaseTime.Checked Then
                ls_NextInvNo = ls_NextInvNo + 3
            End If
            If chkReleaseExpenses.Checked Then
                ls_NextInvNo = ls_NextInvNo + 6
            End If
            ' The code is written as an unquoted number after any custom-number validation has
            ' passed.
            ls_FieldList = ls_FieldList & "TransactionOption = " & ls_NextInvNo & ", "

            'Retainer related RecurringName
            ls_FieldList = ls_FieldList & "RecurringName = '" & txtName.Text.Trim.Replace("'", "''") & "', "
            ' Retainer related Description
            If txtDescription.Text <> "" Then
                ls_FieldList = ls_FieldList & "Description = '" & txtDescription.Text.Trim.Replace("'", "''") & "', "
            Else
                ls_FieldList = ls_FieldList & "Description = '', "
            End If
            'Retainer Related Frequency Schedule
            ls_FieldList = ls_FieldList & "Frequency = '" & ddFrequency.SelectedValue & "', "
            ' Retainer related StartDate 
            ls_Value = gf_ConvertDateToString(CDate(txtStartDate.Text).Day, CDate(txtStartDate.Text).Month, CDate(txtStartDate.Text).Year)
            ' The date literal syntax depends on the provider: JET uses #...# and others use a
            ' quoted string. MakeUSDATE formats the value in both cases.
            If UCase(CStr(Session("gs_DataProvider"))) = "JET" Then
                ls_FieldList = ls_FieldList & "StartDate = #" & MakeUSDATE(CDate(ls_Value)) & "#, "
            Else
                ls_FieldList = ls_FieldList & "StartDate = '" & MakeUSDATE(CDate(ls_Value)) & "', "
            End If

            ' The three invoice-number parts are joined with Chr(254) and quote-doubled. Unlike
            ' most fields they are not trimmed, so spaces are kept and come back unchanged when
            ' the row is split in gridMI_SelectedIndexChanged.
            ls_FieldList = ls_FieldList & "NextInvNo = '" & txtPrefix.Text.Replace("'", "''") & Chr(254) & txtLastInvoiceNo.Text.Replace("'", "''") & Chr(254) & txtSuffix.Text.Replace("'", "''") & "', "
            ' Retainer related RecMemo
            ls_FieldList = ls_FieldList & "RecMemo = '" & txtMemo.Text.Trim.Replace("'", "''") & "', "
            ' On reactivation (the grid row was inactive and the box is now unchecked),
            ' ProcessCounter is raised to the number of days from the start date to today if the
            ' stored value in cell 18 is lower. Example: start 10 days ago with a stored 4 sets
            ' 10. It is never lowered here. At this point ls_Value still holds the start date.
            If CType(Me.gridMI.SelectedItem.FindControl("chkGridInactive"), System.Web.UI.WebControls.CheckBox).Checked = True AndAlso chkInactive.Checked = False Then
                If CType(gridMI.SelectedItem.Cells(18).Text, Int64) < DateDiff(DateInterval.Day, CDate(ls_Value), CDate(Date.Now.Date)) Then
                    ls_FieldList = ls_FieldList & "ProcessCounter = " & DateDiff(DateInterval.Day, CDate(ls_Value), CDate(System.DateTime.Now.Date)) & ", "
                End If
            End If
            ' CInt(True) is -1 in Visual Basic, so a checked box stores -1 and an unchecked one
            ' stores 0. UseMemoOnInvoice and ProcessAsDraft follow the same rule.
            ls_FieldList = ls_FieldList & "isInActive = " & CInt(chkInactive.Checked) & ", "

            ' CreatedBy is overwritten with the current user on every update.
            ls_FieldList = ls_FieldList + "CreatedBy = '" & Session("gs_UserID") & "', "

            ' Retainer related UseMemoOnInvoice
            ls_FieldList = ls_FieldList & "UseMemoOnInvoice = " & CInt(chkUseMemo.Checked) & ", "
            ls_FieldList = ls_FieldList & "ProcessAsDraft = " & CInt(chkProcessAsDraft.Checked) & ", "
            ' Retainer related LastUpdated 
            If UCase(CStr(Session("gs_DataProvider"))) = "JET" Then
                ' LastUpdated is the current time converted to UTC. It is the last assignment, so
                ' it carries no trailing comma before the WHERE clause.
                ls_FieldList = ls_FieldList & "LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#"
                ls_FieldList = ls_FieldList & " WHERE RecurringID= {guid {" & Me.gridMI.SelectedItem.Cells(0).Text & "}} "
            Else
                ls_FieldList = ls_FieldList & "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                ls_FieldList = ls_FieldList & " WHERE RecurringID= '{" & Me.gridMI.SelectedItem.Cells(0).Text & "}'"
            End If


            ' The affected-row count is not checked. The success message is shown whenever no
            ' exception occurred.
            gf_ExecuteQuery(Session("cnGlobal"), ls_FieldList)
            Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesMain), "Conformation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Invoice updated successfully!'); </script>")
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds an INSERT as two parallel strings, one of column names and one of values. Each column
    ''' appended to one must be matched in the same order in the other, or values land in the wrong
    ''' columns. Validation and encoding follow the same rules as fp_UpdateSchedule.
    ''' </summary>
    Private Sub fp_SaveSchedule()
        '****************************************************************
        ' Purpose: Saving Memorized Schedule 
        '
        ' Modification history:
        '
        ' Date      By      Reason
        '****************************************************************
        Dim ls_TableList As String = ""
        ' Holds the column names. The same variable is reused at the end for the complete INSERT
        ' statement.
        Dim ls_FieldList As String = ""
        Dim ls_FieldValue As String = ""
        Dim ls_Value As String
        Dim ls_NextInvNo As Integer
        Dim lo_Dt As DataTable
        ' Holds the new schedule's GUID as text, generated fresh for each save.
        Dim ls_RecurringID As String

        Try
            ' Validating for Empty Name
            If txtName.Text.Trim = "" Then
                Alert.Show("Please enter memorized record name.", "", False, "", Page.Title)
                txtName.Focus()
                Exit Sub
            Else
                ' Validating for Already Recorded Name
                If gf_ExecuteQueryScalar("SELECT Count(RecurringName) FROM RecurringSchedules WHERE RecurringName='" & txtName.Text.Trim.Replace("'", "''") & "'", Session("CnGlobal")) <> "0" Then
                    Alert.Show("The Record name you entered already exists, please chose different one.", "", False, "", Page.Title)
                    txtName.Focus()
                    Exit Sub
                End If

            End If

            'Generating Repeat and Expiration Value on Pattern of Retainer related
            If optNeverExpires.Checked Then
                ' Never-expires stores RecurValue 0, while the end-date and repeat modes store an
                ' OLE date or a day span.
                ls_FieldList = "RecurOption, "
                ls_FieldValue = "1, "
                ls_FieldList = ls_FieldList & "RecurValue, "
                ls_FieldValue = ls_FieldValue & "0, "
            ElseIf optEndDate.Checked Then
                ls_FieldList = "RecurOption, "
                ls_FieldValue = "2, "
                ls_Value = gf_ConvertDateToString(CDate(txtEndDate.Text).Day, CDate(txtEndDate.Text).Month, CDate(txtEndDate.Text).Year)
                ls_FieldList = ls_FieldList & "RecurValue, "
                ls_FieldValue = ls_FieldValue & CDate(ls_Value).ToOADate & ", "
            Else
                If txtRepeat.Text = "" Then
                    Alert.Show("Please enter the number of times to generate the invoice.", "", False, "", Page.Title)
                    txtRepeat.Focus()
                    Exit Sub
                Else
                    ls_FieldList = "RecurOption, "

                    ls_FieldValue = "3, "

                    ls_FieldList = ls_FieldList & "RecurValue, "

                    ' Same conversion and day-span calculation as in fp_UpdateSchedule. For
                    ' example, weekly with 3 repeats stores 21.
                    ls_NextInvNo = txtRepeat.Text.Trim

                    Dim arrStartDate As Date = CDate(gf_ConvertDateToString(CDate(txtStartDate.Text).Day, CDate(txtStartDate.Text).Month, CDate(txtStartDate.Text).Year))
                    Select Case ddFrequency.SelectedValue.ToUpper
                        Case "WEEKLY"
                            ls_NextInvNo = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddDays(7 * ls_NextInvNo))
                        Case "BIWEEKLY"
                            ls_NextInvNo = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddDays(14 * ls_NextInvNo))
                        Case "SEMIMONTHLY"
                            ls_NextInvNo = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddDays(15 * ls_NextInvNo))
                        Case "MONTHLY"
                            ls_NextInvNo = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddMonths(ls_NextInvNo))
                        Case "BIMONTHLY"
                            ls_NextInvNo = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddMonths(2 * ls_NextInvNo))
                        Case "QUARTERLY"
                            ls_NextInvNo = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddMonths(3 * ls_NextInvNo))
                        Case "SEMI-ANNUALLY"
                            ls_NextInvNo = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddMonths(6 * ls_NextInvNo))
                        Case "ANNUALLY"
                            ls_NextInvNo = DateDiff(DateInterval.Day, arrStartDate, arrStartDate.AddYears(1 * ls_NextInvNo))
                    End Select


                    ls_FieldValue = ls_FieldValue & ls_NextInvNo & ", "
                End If
            End If

            'Retainer related on Take Option
            If optProcessedBy.Checked = True Then
                ls_FieldList = ls_FieldList & "AlertType,"
                ls_FieldValue = ls_FieldValue & "1, "
                If txtProcessedByEmp.Text.Trim = "" Then
                    Alert.Show("Please specify to whom the invoice will be shown for processing.", "", False, "", Page.Title)
                    txtProcessedByEmp.Focus()
                    Exit Sub
                Else
                    ls_FieldList = ls_FieldList & "EmployeeID, "
                    ls_FieldValue = ls_FieldValue & "'" & txtProcessedByEmp.Text.Trim.Replace("'", "''") & "', "
                End If
            Else
                ls_FieldList = ls_FieldList & "AlertType, "
                ls_FieldValue = ls_FieldValue & "2, "

                If txtInformToEmp.Text.Trim = "" Then
                    Alert.Show("Please specify to who will be notified about the processing of invoice.", "", False, "", Page.Title)
                    txtInformToEmp.Focus()
                    Exit Sub
                Else
                    ls_FieldList = ls_FieldList & "EmployeeID, "
                    ls_FieldValue = ls_FieldValue & "'" & txtInformToEmp.Text.Trim.Replace("'", "''") & "', "
                End If
            End If
            If optNextInvoiceNo.Checked Then
                ls_NextInvNo = 1
            Else
                ls_NextInvNo = 2
            End If
            ' Prompt User to enter a non zero custom invoice number.
            If optCustomInvoiceNo.Checked Then
                If txtLastInvoiceNo.Text = "" Then
                    Alert.Show("You have selected to use custom invoice number, Please specify the one.", "", False, "", Page.Title)
                    txtLastInvoiceNo.Focus()
                    Exit Sub
                Else
                    If txtLastInvoiceNo.Text.Length + txtPrefix.Text.Length + txtSuffix.Text.Length > 93 Then
                        Alert.Show("The Custom Invoice Number length exceeds the maximum limit of 93 characters.", "", False, "", Page.Title)
                        If txtSuffix.Text <> "" Then
                            txtSuffix.Focus()
                        ElseIf txtPrefix.Text <> "" Then
                            txtPrefix.Focus()
                        Else
                            txtLastInvoiceNo.Focus()
                        End If
                        Exit Sub
                    End If
                End If
            End If
            If chkReleaseTime.Checked Then
                ls_NextInvNo = ls_NextInvNo + 3
            End If
            If chkReleaseExpenses.Checked Then
                ls_NextInvNo = ls_NextInvNo + 6
            End If
            ' TransactionOption uses the same encoding as fp_UpdateSchedule. For example, custom
            ' number with release time gives 2 + 3 = 5.
            ls_FieldList = ls_FieldList & "TransactionOption, "
            ls_FieldValue = ls_FieldValue & ls_NextInvNo & ", "

            'Retainer related RecurringName
            ls_FieldList = ls_FieldList & "RecurringName, "
            ls_FieldValue = ls_FieldValue & "'" & txtName.Text.Trim.Replace("'", "''") & "', "
            ' Retainer related Description
            ls_FieldList = ls_FieldList & "Description, "
            ls_FieldValue = ls_FieldValue & "'" & txtDescription.Text.Trim.Replace("'", "''") & "', "
            'Retainer Related Frequency Schedule
            ls_FieldList = ls_FieldList & "Frequency, "
            ls_FieldValue = ls_FieldValue & "'" & ddFrequency.SelectedValue & "', "
            ' Retainer related StartDate 
            ls_Value = gf_ConvertDateToString(CDate(txtStartDate.Text).Day, CDate(txtStartDate.Text).Month, CDate(txtStartDate.Text).Year)
            If UCase(CStr(Session("gs_DataProvider"))) = "JET" Then
                ls_FieldList = ls_FieldList & "StartDate, "
                ls_FieldValue = ls_FieldValue & "#" & MakeUSDATE(CDate(ls_Value)) & "#, "
            Else
                ls_FieldList = ls_FieldList & "StartDate, "
                ls_FieldValue = ls_FieldValue & "'" & MakeUSDATE(CDate(ls_Value)) & "', "
            End If
            ls_FieldList = ls_FieldList & "NextInvNo, "
            ' Prefix, number and suffix are joined with Chr(254) so gridMI_SelectedIndexChanged
            ' can split them back into three boxes.
            ls_FieldValue = ls_FieldValue & "'" & txtPrefix.Text.Replace("'", "''") & Chr(254) & txtLastInvoiceNo.Text.Replace("'", "''") & Chr(254) & txtSuffix.Text.Replace("'", "''") & "', "
            ' Retainer related RecMemo
            ls_FieldList = ls_FieldList & "RecMemo, "
            ls_FieldValue = ls_FieldValue & "'" & txtMemo.Text.Trim.Replace("'", "''") & "', "
            ls_FieldList = ls_FieldList & "isInActive, "
            ls_FieldValue = ls_FieldValue & CInt(chkInactive.Checked) & ", "
            ls_FieldList = ls_FieldList + "CreatedBy, "
            ls_FieldValue = ls_FieldValue + "'" & Session("gs_UserID") & "', "

            ' Retainer related UseMemoOnInvoice
            ls_FieldList = ls_FieldList & "UseMemoOnInvoice, "
            ls_FieldValue = ls_FieldValue & CInt(chkUseMemo.Checked) & ", "
            ls_FieldList = ls_FieldList & "BQTableID, "

            ' Retainer related BQTableID if value is 0 for manual invoice ,
            ' if value is 1 for retainer invoice , if value is 2 for project
            'BQTableID
            If Request.QueryString("CalledFrom") = "MI" Or Request.QueryString("CalledFrom") = "IR" Then
                ' BQTableID follows the calling page. MI and IR give 0 (manual). Project gives 2
                ' and also adds ProjectID and ProcessAsDraft, which only project schedules write.
                ' Any other caller, including RH, gives 1 (retainer).
                ls_FieldValue = ls_FieldValue & "0, "
            ElseIf Request.QueryString("CalledFrom") = "Project" Then
                ls_FieldValue = ls_FieldValue + "2, "
                ls_FieldList = ls_FieldList & "ProjectID, "
                ls_FieldValue = ls_FieldValue & "'" & txtInvoice.Text.Trim.Replace("'", "''") & "', "
                ls_FieldList = ls_FieldList & "ProcessAsDraft, "
                ls_FieldValue = ls_FieldValue & CInt(chkProcessAsDraft.Checked) & ", "
            Else
                ls_FieldValue = ls_FieldValue & "1, "
            End If

            ' Retainer related ProcessCounter
            ls_FieldList = ls_FieldList & "ProcessCounter, "
            ' A new schedule starts with ProcessCounter 0. fp_UpdateSchedule may raise it later on
            ' reactivation.
            ls_FieldValue = ls_FieldValue & "0, "

            'Retainer related RecurringID && TransactionID && LastUpdated
            ls_RecurringID = System.Guid.NewGuid.ToString
            ' The JET branch parses the TransactionID query value with New Guid, so malformed text
            ' raises before the insert and is handled in the Catch. The other branch embeds the
            ' text directly with quotes doubled.
            If UCase(CStr(Session("gs_DataProvider"))) = "JET" Then
                ls_FieldList = ls_FieldList & "RecurringID, "
                ls_FieldValue = ls_FieldValue & "{guid {" & ls_RecurringID & "}} , "

                ls_FieldList = ls_FieldList & "TransactionID, "
                ls_FieldValue = ls_FieldValue & "{guid {" & New System.Guid(CStr(Request.QueryString("TransactionID"))).ToString & "}} , "

                ls_FieldList = ls_FieldList & "LastUpdated "
                ls_FieldValue = ls_FieldValue & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#"
            Else

                ls_FieldList = ls_FieldList & "RecurringID, "
                ls_FieldValue = ls_FieldValue & "'{" & ls_RecurringID & "}' , "

                ls_FieldList = ls_FieldList & "TransactionID, "
                ls_FieldValue = ls_FieldValue & "'{" & Replace(Request.QueryString("TransactionID"), "'", "''") & "}' , "

                ls_FieldList = ls_FieldList & "LastUpdated "
                ls_FieldValue = ls_FieldValue & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
            End If

            ' Execute Query
            ls_FieldList = "INSERT INTO RecurringSchedules(" & ls_FieldList & ") VALUES(" & ls_FieldValue & ");"

            ' The return value is not checked. Any database error surfaces as an exception and
            ' goes to gp_ExceptionHandler.
            gf_ExecuteQuery(Session("cnGlobal"), ls_FieldList)

            Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesMain), "Conformation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Invoice memorized successfully!'); </script>")
            ' Disabling Save after a successful insert stops the same schedule being inserted
            ' twice. A repeat would also fail the duplicate-name check.
            lnkSave.Enabled = False 'Save is disabled after one click
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Loads active employees for the autocomplete boxes as pairs of ID and display text "ID |.
    ''' first name". SQL uses coalesce so a missing first name still yields a display value. The
    ''' arguments 1, 10 and MaximumRecords are passed to gf_GetDataTable as they stand.
    ''' </summary>
    Private Sub fp_FillEmployeeID()
        Dim arrPeriod As DataRow = Nothing
        Try
            Dim arrTable As DataTable
            Dim ls_Sql As String
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_Sql = "SELECT  EmployeeID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
            Else
                ls_Sql = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpFName  as ID "
            End If

            ls_Sql = ls_Sql & " FROM Employee WHERE Status = 'Active';"
            arrTable = gf_GetDataTable(Session("CnGlobal"), ls_Sql, 1, 10, Session("MaximumRecords"), True)
            'Supervisor row is added in the table for regular users and to know the suprvisor ID the following script is modified
            arrPeriod = arrTable.NewRow
            ' A SUPERVISOR row is inserted at position 0 with the same value in both columns, so
            ' it is first in the list. The table is kept in Session under the key the GetItems
            ' handlers in Page_PreRender name. Any exception is swallowed, which leaves the
            ' previous Session value in place.
            arrPeriod(0) = "SUPERVISOR"
            arrPeriod(1) = "SUPERVISOR"
            arrTable.Rows.InsertAt(arrPeriod, 0)
            Session("MemoInvoiceTableAjax") = arrTable

        Catch ex As Exception
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Entry point when another page passes invoice details in the query string. It opens the edit
    ''' panel with those values and hides Update, because by default this is a new schedule.
    ''' </summary>
    Protected Sub fp_fillEditPanel()
        '****************************************************************
        ' Purpose: Fill Edit Pan Values from Calling Screens
        '
        ' Modification history:
        '
        ' Date      By      Reason
        '****************************************************************
        fp_HideShowControls("HIDE_GRID")
        txtInvoice.Text = Request.QueryString("TransactionInvNum")
        txtAmount.Text = Request.QueryString("TransactionInvBillAmt")
        lnkUpdate.Visible = False
        ' The frequency list defaults to index 4, and the new-project branch sets the same index
        ' again.
        ddFrequency.SelectedIndex = 4
        If Request.QueryString("CalledFrom") = "Project" Then
            Try
                ' Counts existing schedules for the project ID. A blank result is treated as zero
                ' before converting.
                Dim li_Count As String = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM RecurringSchedules WHERE ProjectId='" & Replace(Request.QueryString("TransactionInvNum"), "'", "''") & "';", HttpContext.Current.Session("cnGlobal"))
                If li_Count.Trim = "" Then
                    li_Count = "0"
                End If
                ' When a schedule exists, loading the grid lets ItemDataBound select the matching
                ' row. gridMI_SelectedIndexChanged then fills the panel and hides Save, and Update
                ' is shown, so the user edits the existing schedule instead of creating another.
                ' Exceptions in this block are swallowed, which can leave the panel partly filled.
                If CDbl(li_Count) > 0 Then
                    fp_FillGrid()
                    gridMI_SelectedIndexChanged(Nothing, Nothing)
                    lnkUpdate.Visible = True
                Else
                    ' For a new project schedule, the name defaults to the project ID and the
                    ' description to the pName query value.
                    lblInvoice.Text = CType(Session("gs_Project_CusLabels_0") & " ID:", String)
                    txtDescription.Text = Request.QueryString("pName")
                    txtName.Text = Request.QueryString("TransactionInvNum")
                    ddFrequency.SelectedIndex = 4

                End If
                ' Both project branches end with notify settings disabled, draft processing
                ' enabled, and the amount and its label hidden.
                pnlNotifySettings.Enabled = False 'Greyed out Options on Edit Pattern
                chkProcessAsDraft.Enabled = True
                txtAmount.Visible = False
                lblchgAmt.Visible = False
            Catch ex As Exception

            End Try
        ElseIf Request.QueryString("CalledFrom") = "RH" Then
            ' From retainer history, the release options are disabled, matching how
            ' gridMI_SelectedIndexChanged treats retainer rows.
            chkReleaseTime.Enabled = False
            chkReleaseExpenses.Enabled = False 'Greyed out Options on Edit Pattern
        End If
    End Sub
#Region " Security Settings "

    ''' <summary>
    ''' Reads page permissions into ViewState flags. Everything starts allowed, and denials apply
    ''' only when security is on and the user is not SUPERVISOR (compared case-insensitively). The
    ''' function never assigns a return value, so it returns False, and Page_Load ignores the
    ''' result.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean
        '****************************************************************
        ' Purpose: Getting Page level Security Settings
        '
        ' Modification history:
        '
        ' Date      By      Reason
        '****************************************************************
        Dim li_Security As Int16
        ' Five slots are declared, but only indexes 0 to 3 are consulted: read, add, update and
        ' delete.
        Dim lsa_Security(4) As Byte
        Dim ls_SecurityStr As String
        Dim i As Int16

        ' Define All True
        ViewState("giMemInv_AllowRead") = True
        ViewState("giMemInv_AllowAddNew") = True
        ViewState("giMemInv_AllowUpdate") = True
        ViewState("giMemInv_AllowDelete") = True


        ' Clear Array
        For i = 0 To 4
            ' Each slot starts at 1 (allowed), so any position the security string does not supply
            ' stays allowed.
            lsa_Security(i) = "1"
        Next

        ' Get Security String
        ls_SecurityStr = gf_GetSecuritySettings(53, Session("gs_UserID"), Session("cnGlobal"), True, False)

        'Empty security entries are treated as allowed
        ls_SecurityStr = ls_SecurityStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' Replace runs three times because one pass cannot fill adjacent gaps: "|||" becomes
        ' "|1||" and then "|1|1|". The loop then reads every second character, assuming
        ' one-character entries with one separator, so "1|0|1|1" yields 1, 0, 1, 1. A non-digit
        ' leaves its slot at 1, and entries past the fifth raise inside the Try and are ignored.
        For i = 0 To Len(Trim(ls_SecurityStr)) - 1 Step 2
            Try
                lsa_Security(li_Security) = CByte(ls_SecurityStr.Substring(i, 1))
            Catch
            End Try
            li_Security = li_Security + 1
        Next

        ' The 0 checks apply only when global security is on, and only to non-SUPERVISOR users.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ' Assign Security
            If lsa_Security(0) = 0 Then ViewState("giMemInv_AllowRead") = False
            If lsa_Security(1) = 0 Then ViewState("giMemInv_AllowAddNew") = False
            If lsa_Security(2) = 0 Then ViewState("giMemInv_AllowUpdate") = False
            If lsa_Security(3) = 0 Then ViewState("giMemInv_AllowDelete") = False

        End If



    End Function
    ''' <summary>
    ''' Must run after fp_getUserSecurity has set the ViewState flags. Denied read access ends the
    ''' response, while denied update or add only disables the matching button. Edit and delete
    ''' permissions are applied per row in gridMI_ItemDataBound.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        ' Implements security settings on various controls
        If ViewState("giMemInv_AllowRead") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' lnkUpdate stays disabled for the whole page lifetime, because this runs only on first
        ' load and the enabled state is kept across postbacks.
        If ViewState("giMemInv_AllowUpdate") = False Then
            lnkUpdate.Enabled = False
        End If

        If ViewState("giMemInv_AllowAddNew") = False Then
            lnkSave.Enabled = False
        End If

    End Sub

#End Region

#End Region


End Class
