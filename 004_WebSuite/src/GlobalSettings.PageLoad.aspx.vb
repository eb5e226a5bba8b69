Partial Public Class GlobalSettings
    Inherits BasePage

#Region "Form Control Declaration Starts Here"

#End Region
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LockScreenAfterClick(LnkOptimizeTimeEntryTable, "Optimization in progress. Please wait ...")
        LockScreenAfterClick(LnkOptimizeExpLogTable, "Optimization in progress. Please wait ...")
        LockScreenAfterClick(LnkOptimizeOtherTables, "Optimization in progress. Please wait ...")
        LockScreenAfterClick(LnkOptimizeViews, "Optimization in progress. Please wait ...")
        'Code added on 31-05-2006, Immediately after tab is postedback starts here 
        txtpnl.Text = txtpnl.Text

        ' A session whose stored ID differs from the current SessionID gets only the expiry
        ' message. Response.End stops the request, so nothing below runs for it.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' A missing permission value also compares equal to False under late binding, so the page
        ' is refused unless the flag is set.
        If Session("MainSecurity_SYS_SETTINGS") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        'Code added on 31-05-2006, Immediately after tab is postedback starts here

        gp_AddGlobalClientVar(Page)
        ' The lists are filled only on the first request; on postbacks they keep their items from
        ' view state.
        If Page.IsPostBack = False Then
            gp_FillTermsCombo(ddPaymentTermClient, True, False)
            gp_FillTermsCombo(ddPaymentTermVendor, True, False)
            gp_FillClassList(ddDefClass, False)
            ' DayNames always starts at Sunday whatever the culture's first day, so item index 0
            ' to 6 matches the DayOfWeek value.
            Dim arrWeekDay As String() = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames
            arrWeekDay = Array.ConvertAll(Of String, String)(arrWeekDay, AddressOf ConvertToUpperCase)
            ddDaysofWeek.DataSource = arrWeekDay
            ddDaysofWeek.DataBind()

            'Function Modified on 11/28/2006.
            'In WebSuite, from the GLOBAL SETTINGS there are a few settings one can set. General, Regional Settings.
            'But there are some tabs & features which these settings restricts.
            'For these tabs, instead of just hiding them what we should do is restrict the USER and the not show any data to the user
            'in those tabs.
            fp_GetSettingSecurity(Session("gs_UserID").ToString)
            ' Applies the restrictions just read for the current user before any data is bound.
            fp_ImplementSettingSecurity()

            fp_ControlAttributes()


            fp_populateActivity()
            fp_BindControlsToPage()
            ' Set after binding so the current culture wins over any stored value. SelectedValue
            ' throws if that culture name is not among the list items.
            ddCulture.SelectedValue = System.Globalization.CultureInfo.CurrentCulture.Name

            'Code Added on 07 June 2005 starts here
            fp_CustomLabel()
            'Code Added on 07 June 2005 ends here
            'Hide Locations in HOST mode.
            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                ' In HOST mode the password rule box is hidden with CSS rather than Visible, so it
                ' is still rendered and posted back.
                divLocations.Visible = False
                divShowPatchUpdate.Visible = False
                chkPasswordRule.Style.Add("display", "none")
                txtReportCenterURL.Visible = False
                lblReportCenter.Visible = False
            Else
                divLocations.Visible = True
                divShowPatchUpdate.Visible = True
                ' The options links are set only when an admin page URL is in the session. If it
                ' lacks "frmStartupOptions.aspx?", Replace leaves it unchanged and no extra
                ' parameters are added.
                If Session("strAdminPage") IsNot Nothing Then
                    ' The extra parameters go straight after the "?", ahead of the existing query
                    ' string.
                    Session("strAdminPageSetting") = Session("strAdminPage").ToString.Replace("frmStartupOptions.aspx?", "frmStartupOptions.aspx?CalledFromGlobalSetting=True&OpenAs=Open&Mode=Open&DataProviderType=" & Session("gs_DataProvider") & "&")
                    lnkSetLogFileLocation.Attributes.Add("href", "javascript:OpenCustomizedPage('" & Session("strAdminPageSetting") & "','Options','status=1,top=20,left=70,toolbar=0,width=850,height=800,scrollbars=1,resizable=1')")
                    lnkSetLinkFileLocation.Attributes.Add("href", "javascript:OpenCustomizedPage('" & Session("strAdminPageSetting") & "','Options','status=1,top=20,left=70,toolbar=0,width=850,height=800,scrollbars=1,resizable=1')")
                End If
            End If
        End If
        ' This runs on every request. For en-US, "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy".
        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

        'Add to list dynamically when a user adds a class from web.
        If Session("RefillClass") IsNot Nothing Then
            ' The class list is refilled once and the flag cleared, so later postbacks do not
            ' reload it.
            If Session("RefillClass") = True Then
                gp_FillClassList(ddDefClass, False)
                Session("RefillClass") = Nothing
            End If
        End If
    End Sub

End Class
