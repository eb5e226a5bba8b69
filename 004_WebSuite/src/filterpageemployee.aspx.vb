' Lists active employees in a grid with one checkbox per row, so the user can pick which employees
' make up a saved filter, stored under the EMP_FILTERS setting for the current user. On first load
' the page loads time-card security flags into session, binds the grid, then re-checks rows whose
' IDs appear in the saved setting. Sorting and the vendor-only toggle repeat the same
' bind-then-recheck pair. Saving rebuilds the setting from the checked rows, and closing either
' redirects to a session return URL or closes the popup through client script. Rows and checkboxes
' are matched by position through generated control names, so the grid must be bound before
' filters are loaded or saved.
Imports System.Web.UI.WebControls

Public Class filterpageemployee
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Session("ID") has to equal the current session id. On a mismatch the expiry message is
        ' written and Response.End stops the page, so nothing below runs.
        If Session.Item("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Not Page.IsPostBack Then
            Page.Title = Session.Item("gs_Employee_CusLabels_0") & " Filters"
            Label1.Text = Session.Item("gs_Employee_CusLabels_0") & " Filters"
            ' Security has to run before fp_loadGrid, which reads giTERUDNUrTEs (set here) to
            ' choose between all active employees and only the user's own row.
            fp_GetTimeCardUserSecurity(Session.Item("gs_UserID"))
            ' The default sort is kept in ViewState so later postbacks rebuild the same query. The
            ' sort handler replaces it.
            ViewState("OrderBY") = "ORDER BY EmployeeID"
            Call fp_loadGrid()
            ' This has to follow the bind, because it finds the checkboxes inside the rows that
            ' DataBind creates.
            Call fp_LoadFilters()
            Label1.Text = Session("gs_Employee_CusLabels_0").ToString() & " Filters"
            chkVendorOnly.Text = "Show " & Session("VNDRCustonLabel") & " Only"
        End If

    End Sub

#Region "        Display Cust 'n' Grid            "
    Private Sub fp_loadGrid()
        Dim myTable As New DataTable
        Dim sSQL As String

        If chkVendorOnly.Checked = True Then
            sSQL = "SELECT EmployeeID, EmpFName, EmpLName, IsSub FROM Employee WHERE Status = 'Active' AND IsSub=-1 "
        Else
            sSQL = "SELECT EmployeeID, EmpFName, EmpLName, IsSub FROM Employee WHERE Status = 'Active' "
        End If
        ' Without the rights flag, the list is cut down to the logged-in user's own ID. Single
        ' quotes are doubled so the ID stays a single SQL string literal.
        If Session("giTERUDNUrTEs") = False Then
            sSQL = sSQL & " AND (EmployeeID = '" & Replace(CStr(Session.Item("gs_UserID")), "'", "''") & "') "
        End If
        sSQL = sSQL + ViewState("OrderBY") + ";"
        myTable = gf_GetDataTable(Session("cnGlobal"), sSQL, 0, 10, Session("MaximumRecords"), True)
        gridEmployee.DataSource = myTable
        gridEmployee.DataBind()


    End Sub

#End Region

#Region "            Filter Procedures            "
    Private Sub fp_LoadFilters()
        Dim i As Integer
        Dim iGridItemCount As Integer
        Dim chkTMP As CheckBox
        Dim sCol As String = String.Empty
        Dim sSetting As String
        Dim sID As String
        ' The count is taken after binding. On an empty grid the loop does not run.
        iGridItemCount = gridEmployee.Items.Count
        ' Check the Settings
        sSetting = gf_GetSettings(Session("cnGlobal"), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))

        ' The setting holds quoted, comma-separated IDs as written by fp_SaveFilters, for example
        ' 'E1','E10'. Searching for the quoted form 'E1' keeps E1 from matching inside 'E10'. An
        ' empty setting leaves every box unchecked.
        If sSetting <> "" Then
            For i = 0 To iGridItemCount - 1
                ' Cells(1) holds the EmployeeID text. fp_SaveFilters reads the same cell, so both
                ' depend on the same column order.
                sID = gridEmployee.Items(i).Cells(1).Text
                If sSetting.IndexOf("'" & sID & "'") >= 0 Then
                    ' Row i is found by the generated name ctl(i+2), padded to two digits below
                    ' 10: row 0 gives ctl02, row 7 gives ctl09, and row 8 gives ctl10.
                    If i < 8 Then
                        sCol = 0 & CStr(i + 2)
                        chkTMP = DirectCast(FindControl("gridemployee$ctl" & sCol & "$chkEmp"), CheckBox)
                    Else
                        chkTMP = DirectCast(FindControl("gridemployee$ctl" & CStr(i + 2) & "$chkEmp"), CheckBox)
                    End If

                    ' A row whose checkbox is not found is skipped without error.
                    If Not IsNothing(chkTMP) Then chkTMP.Checked = True
                End If
            Next
        End If

    End Sub
#End Region
    Private Sub LinkReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkReturn.Click
        fp_CloseFilterWindow()
    End Sub

    Private Sub cmdSaveProjFilters_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        fp_SaveFilters()
    End Sub

    Private Sub lnkSaveProjFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSaveProjFilters.Click
        fp_SaveFilters()
    End Sub

    Private Sub fp_SaveFilters()
        Dim i As Integer
        Dim iGridItemCount As Integer
        Dim sFilterString As String
        Dim chkTMP As CheckBox
        Dim sCol As String
        Try
            sFilterString = String.Empty
            sCol = String.Empty
            iGridItemCount = gridEmployee.Items.Count

            ' Walks the rows with the same name mapping as fp_LoadFilters. Each checked row adds
            ' its ID in quotes, followed by a comma.
            For i = 0 To iGridItemCount - 1
                If i < 8 Then
                    sCol = 0 & CStr(i + 2)
                    chkTMP = DirectCast(FindControl("gridemployee$ctl" & sCol & "$chkEmp"), CheckBox)
                Else
                    chkTMP = DirectCast(FindControl("gridemployee$ctl" & CStr(i + 2) & "$chkEmp"), CheckBox)
                End If
                If Not chkTMP Is Nothing Then
                    If chkTMP.Checked = True Then
                        sFilterString = sFilterString + "'" + gridEmployee.Items(i).Cells(1).Text + "',"
                    End If
                End If
            Next

            ' Drops the final comma, so checked IDs E1 and E2 give 'E1','E2'. With nothing
            ' checked, an empty string is saved, which clears the filter.
            If sFilterString <> "" Then sFilterString = sFilterString.TrimEnd(",")

            ' The user ID is upper-cased, as UCase does in fp_LoadFilters, so reads and writes use
            ' the same key.
            gf_WriteSettings(Session("cnGlobal"), "EMP_FILTERS", sFilterString, True, Session("gs_UserID").ToUpper)

            Label2.Visible = True
            Dim g As System.Random

            g = New System.Random(GetHashCode)

            ' The blue component is 255 minus a multiple of 10 between 0 and 90, giving 165 to
            ' 255. Red and green are 0.
            Label2.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0, 255 - (g.Next Mod 10) * 10)
            Label2.Text = " Changes Applied Successfully"
            Page.ClientScript.RegisterClientScriptBlock(GetType(filterpageemployee), "Alert Message", "<script language=Javascript> window.status= 'Changes Applied Successfully.'; </script>")
        Catch oExcept As Exception
            Label2.Visible = True
            Label2.Text = " Error Saving Data!" & oExcept.Message.ToString
            Page.ClientScript.RegisterClientScriptBlock(GetType(filterpageemployee), "Alert Message", "<script language=Javascript> window.status= 'Error Saving Data!'; </script>")
        End Try
        ' This runs after both success and failure, passing the label's text on through session
        ' with a prefix.
        Session("showStatus") = "Employee Filters:-" & Label2.Text
    End Sub

    Private Sub cmdReturn_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        fp_CloseFilterWindow()
    End Sub
    Private Sub fp_CloseFilterWindow()
        Try
            MaintainScrollPositionOnPostBack = False
            ' There are three exits. From Home, the flag is cleared so LogoutNavigator runs once.
            ' A stored ReturnURL redirects relative to the parent folder. Otherwise the page sets
            ' FromFilterPage, passes Control_ID through session, closes the popup and asks the
            ' opener to refresh.
            If Session("FilterCalledFrom") = "Home" Then
                Session("FilterCalledFrom") = ""
                Page.ClientScript.RegisterClientScriptBlock(GetType(filterpageemployee), "1", "<script language=Javascript>  LogoutNavigator(false); </script>")
            ElseIf Session("ReturnURL") <> "" Then
                ' Passing False lets the page finish instead of ending the response at once, so
                ' the Catch below is not reached by the redirect.
                Response.Redirect("../" & Session("ReturnURL"), False)
            ElseIf Session("ReturnURL") = "" Then
                Session("FromFilterPage") = "True"
                If Request.QueryString("Control_ID") <> Nothing And Request.QueryString("Control_ID") <> "" Then Session("Control_ID") = CStr(Request.QueryString("Control_ID")) Else Session("Control_ID") = ""
                Page.ClientScript.RegisterClientScriptBlock(GetType(filterpageemployee), "Alert Message", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();}</script>")

            End If

        Catch ex As Exception
            ' Any failure while closing falls back to simply closing the window.
            Page.ClientScript.RegisterClientScriptBlock(GetType(filterpageemployee), "2", "<script language=Javascript>window.close();</script>")
        End Try


    End Sub
    Private Sub gridEmployee_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridEmployee.SortCommand

        Dim strSortExpression As String

        ' Clicking the same column again flips between ASC and DESC, and a new column always
        ' starts with ASC. For example, clicking one column three times gives ASC, DESC, ASC.
        If Session("fs_LastSortField") = e.SortExpression.ToString Then
            If Session("fs_LastSortOrder") = "ASC" Then
                strSortExpression = e.SortExpression.ToString & " DESC"
                Session("fs_LastSortOrder") = "DESC"
            Else
                strSortExpression = e.SortExpression.ToString & " ASC"
                Session("fs_LastSortOrder") = "ASC"
            End If
        Else
            strSortExpression = e.SortExpression.ToString & " ASC"
            Session("fs_LastSortOrder") = "ASC"
        End If

        Session("fs_LastSortField") = e.SortExpression.ToString
        ViewState("OrderBY") = "ORDER BY " + strSortExpression

        ' Rebinding recreates the checkboxes unchecked, so fp_LoadFilters re-checks them from the
        ' saved setting. Clicks that were not saved are not kept.
        fp_loadGrid()
        fp_LoadFilters()

    End Sub

    Private Sub chkVendorOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkVendorOnly.CheckedChanged
        fp_loadGrid()
        fp_LoadFilters()
    End Sub

    Private Sub gridEmployee_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridEmployee.ItemDataBound
        Select Case e.Item.ItemType
            Case ListItemType.Header
                If e.Item.FindControl("chkHeader") Is Nothing = False Then
                    ' The header checkbox calls the client selectAllChk with its own client ID,
                    ' the row checkbox id chkEmp, the grid id and 2.
                    CType(e.Item.FindControl("chkHeader"), CheckBox).Attributes.Add("onclick", "javascript: selectAllChk('" + CType(e.Item.FindControl("chkHeader"), CheckBox).ClientID + "','chkEmp','gridEmployee',2);")
                End If
        End Select
    End Sub

    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)

        Dim j As Short
        Dim a_GC_Security() As Byte ' Array
        Dim aTimeCardSecurity(23) As Byte 'Array

        'Default to On 
        'If TimeCard Security Option is On then Accesses/Permissions Will be controled 
        Session("giAllowToUseTC") = True
        ' Every flag starts True. A flag becomes False below only when security is on and its
        ' position holds 0.
        Session("giTEAllowUpdate") = True
        Session("giTEAllowDelete") = True
        Session("giTERUDNUrTEs") = True
        Session("giTEAccesTopEval") = True
        Session("giAllowPostTEs") = True
        Session("giAllowBN_NB") = True
        Session("giTEAllowPrint") = True
        Session("giTEAllowMemo") = True
        Session("giTEAllowAddNew") = True
        Session("gi_TEAllowPostedEdit") = True
        Session("gi_TEAllowBilledEdit") = True
        Session("gi_TEShowBill_CostRates") = True
        Session("gi_TEAllowDescriptionEdit") = True
        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("gi_TEAllow_OT") = True

        Dim sSecuritySettings As String
        Dim i As Short
        ' All 24 positions default to 1, so entries missing from the settings string grant access.
        For i = 0 To 23 Step 1
            aTimeCardSecurity(i) = "1"
        Next


        ' SUPERVISOR returns here with every flag True and skips both lookups, so
        ' gi_AllowProjectControl is not set by this call.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then  'Wild Card 'Supervisor' -- MASTER RIGHTS [CANNOT be "CUTOUT"]
            Exit Sub
        End If

        'Otherwise Get the User's Accessess
        '-----------------------------------
        sSecuritySettings = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True, False)
        ' Settings arrive as pipe-separated digits. Each pass turns an empty slot into 1, and
        ' repeated passes are needed because one pass cannot fill adjacent empty slots: "|1||0|"
        ' becomes "|1|1|0|".
        sSecuritySettings = sSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' Removes the leading pipe together with the last character, so "|1|1|0|" becomes "1|1|0".
        If Left(sSecuritySettings, 1) = "|" Then sSecuritySettings = Mid(sSecuritySettings, 2, sSecuritySettings.Length - 2)

        ' Stepping by 2 reads only the digit characters: "1|1|0" gives slots 0, 1 and 2 the values
        ' 1, 1 and 0. j tracks the array slot.
        For i = 0 To Len(Trim(sSecuritySettings)) - 1 Step 2
            ' The first Try resets the slot to 1 and the second overwrites it with the digit. A
            ' non-numeric character makes CByte throw, so the slot keeps 1. Once j passes 23, both
            ' assignments throw and are ignored.
            Try : aTimeCardSecurity(j) = "1" : Catch : End Try
            Try : aTimeCardSecurity(j) = CByte(sSecuritySettings.Substring((i), 1)) : Catch : End Try
            j = j + 1
        Next
        ' With security off, the parsed values are ignored and every flag stays True.
        If Session("gb_SecurityOn") = True Then
            If aTimeCardSecurity(0) = 0 Then Session("giAllowToUseTC") = False ' no access, so get outta here.

            If aTimeCardSecurity(1) = 0 Then Session("giTEAllowUpdate") = False ' no update permission
            If aTimeCardSecurity(2) = 0 Then Session("giTEAllowDelete") = False ' no delete permission
            If aTimeCardSecurity(3) = 0 Then Session("giTEAllowAddNew") = False ' no new permission
            ' fp_loadGrid checks this flag to limit the grid to the user's own row.
            If aTimeCardSecurity(4) = 0 Then Session("giTERUDNUrTEs") = False
            If aTimeCardSecurity(6) = 0 Then Session("giAllowPostTEs") = False ' allow post
            If aTimeCardSecurity(7) = 0 Then Session("giAllowBN_NB") = False ' allow Billable Non Billable
            If aTimeCardSecurity(9) = 0 Then Session("giTEAccesTopEval") = False ' top Evalutaion
            If aTimeCardSecurity(10) = 0 Then Session("giTEAllowPrint") = False

            If aTimeCardSecurity(13) = 0 Then Session("gi_TEAllowBilledEdit") = False  ''13 Edit allowed For billed [Transactions]
            If aTimeCardSecurity(14) = 0 Then Session("giTEAllowMemo") = False
            If aTimeCardSecurity(15) = 0 Then Session("gi_TEShowBill_CostRates") = False

            If aTimeCardSecurity(16) = 0 Then Session("gi_TEAllowPostedEdit") = False
            If aTimeCardSecurity(17) = 0 Then Session("gi_TEAllowDescriptionEdit") = False
            If aTimeCardSecurity(18) = 0 Then Session("gi_TEAllow_RUD_EmpMNGR") = False
            If aTimeCardSecurity(19) = 0 Then Session("gi_TEAllow_OT") = False
        End If

        ' Response.End stops the page before the grid is loaded.
        If Session("giAllowToUseTC") = False Then
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If


        '/**********************************************
        '  for Grid Calander 
        'Note: GC = Grid Calander ie Grig Calander Project
        '/**********************************************
        ReDim a_GC_Security(4)
        For i = 0 To 4 Step 1
            a_GC_Security(i) = "1" ' Defaults

        Next
        ' Security group 31 is parsed the same way into a five-slot array. Only slot 0 is used,
        ' setting gi_AllowProjectControl whether or not gb_SecurityOn is set.
        sSecuritySettings = gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True, False)
        sSecuritySettings = sSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        If Left(sSecuritySettings, 1) = "|" Then sSecuritySettings = Mid(sSecuritySettings, 2, sSecuritySettings.Length - 2)
        j = 0
        For i = 0 To Len(Trim(sSecuritySettings)) - 1 Step 2
            Try : a_GC_Security(j) = "1" : Catch : End Try
            Try : a_GC_Security(j) = CByte(sSecuritySettings.Substring((i), 1)) : Catch : End Try
            j = j + 1
        Next

            If a_GC_Security(0) = 0 Then
                Session("gi_AllowProjectControl") = False
            Else
                Session("gi_AllowProjectControl") = True
            End If

    End Sub


End Class
