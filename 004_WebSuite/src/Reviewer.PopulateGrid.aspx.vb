' The Reviewer page builds a grid that combines time entries and expense-log entries for review,
' with filters, sorting, paging and footer totals. fp_GetExpenseLogUserSecurity turns a
' pipe-separated security string into expense-log permission flags in Session and
' column-visibility flags in ViewState, and the ELAllowRead flag it sets is read when the grid is
' populated. fp_PopulateTEReviewerGrid enables the filter checkboxes, gets SQL from
' fp_GetReviewerQuery and loads rows into the shared f_DT field. On a full load it also computes
' totals into ViewState through fp_calculateTotals. It then sorts, binds, adds row images and
' writes the footer labels through fp_AssignTotals. fp_Bind_VendorBillImage walks f_DT and the
' grid items by the same index, so f_DT must hold exactly the rows just bound.
Imports System.Web
Imports System.Web.UI.WebControls
Imports WebSuite.TimeEntry.Utils
Imports WebSuite.TimeEntry.FileLinks
Partial Public Class Reviewer
    Inherits BasePage

    ''' <summary>
    ''' Resets every expense-log flag to its default, then, for any user other than SUPERVISOR,
    ''' reads the security string and clears each flag whose slot holds 0.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean
        'Sets the available Expense Log privleges for the user.
        Dim ls_Security As String
        Dim li_This As Int16
        ' Upper bound 41 gives 42 slots (0 to 41), one per value in the decoded security string;
        ' slots 8, 11, 20, 22 and 31 to 38 are not consulted here.
        Dim lab_Settings(41) As Byte        'holds the settings for various privleges (boolean)
        Dim li_Index As Int16

        ' Defaults grant every privilege except adjust-date and post-when-employee-is-manager, so
        ' these values stand whenever security is off or the user is SUPERVISOR.
        Session("giAllowToUseEL") = True
        Session("giELAllowUpdate") = True
        Session("giELAllowDelete") = True
        Session("giELReadAllEmpData") = True
        Session("giELAccesTopEval") = True
        Session("giELAllowPrint") = True
        Session("giELAccesBillCol") = True
        Session("giELAllowRemb") = True
        Session("giELAllowMarkPaid") = True
        Session("giELAllowPost") = True
        Session("giELAllowMemo") = True
        Session("gi_ELAllowBilledEdit") = True            'Current Process In Billing EL
        Session("gi_ELAllowPostedEdit") = True           'Current Process The posting EL
        Session("giELAllowAddNew") = True
        Session("giELAllowAdjustDate") = False
        Session("giELPostWhenEmpIsMgr") = False
        Session("gi_ELAllowDescriptionEdit") = True
        Session("gi_ELAllow_RUD_EmpMNGR") = True          'Allow EmpMngr to Remb, Unmark and Delete EL.
        Session("gi_ELAllowApproveOwnTime") = True        'Allow to approve their own time.
        Session("ELAllowRead") = True       'allow to access el

        ' Column-visibility flags live in ViewState rather than Session; the other-fields array
        ' holds six string flags, read as two groups of three.
        ViewState("gi_ELShowClassification") = True
        ViewState("gi_ELShowMarkup") = True
        ViewState("gi_ELShowChargeAmount") = True
        ViewState("gi_ELShowCostAmount") = True
        ViewState("gi_ELShowCost") = True
        ViewState("gi_ELAllowAccessToOtherFields") = {"True", "True", "True", "True", "True", _
                                                      "True"}

        ' SUPERVISOR keeps the defaults above, and no security query is run.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Function
        ' Every slot starts at 1 so any position missing from the security string counts as
        ' allowed.
        For li_This = 0 To lab_Settings.Length - 1
            lab_Settings(li_This) = CByte("1")
        Next
        ' Open the Security Query
        ls_Security = mdlGProc.gf_GetSecuritySettings(10, UID, Session("cnGlobal"), True, False)
        ' Empty values between pipes become 1; each non-overlapping pass fills only some gaps,
        ' e.g. "|||" becomes "|1||" after one pass and "|1|1|" after two.
        ls_Security = ls_Security.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        'remove leading pipe
        If Left(ls_Security, 1) = "|" Then ls_Security = Mid(ls_Security, 2, ls_Security.Length - 2)

        ' Decode the Expense Log Security (Used by Page through Local Variable lab_Settings)
        For li_This = 0 To Len(Trim(ls_Security)) - 1 Step 2
            ' The loop steps by 2 because values alternate with pipe separators, so "1|0|1" puts
            ' 1, 0, 1 into slots 0, 1, 2; li_Index starts at 0 by default. The slot is first set
            ' to 1 so that a non-numeric character leaves it allowed, and past slot 41 both
            ' assignments throw and are swallowed, so extra values are ignored.
            Try
                lab_Settings(li_Index) = CByte("1")
            Catch ex As Exception
            End Try
            Try
                ' A "0" character gives CByte value 0, which denies the matching privilege below.
                lab_Settings(li_Index) = CByte(ls_Security.Substring(li_This, 1))
            Catch exc As Exception
            End Try
            li_Index = CShort(li_Index + 1)
        Next
        ' Decoded slots only lower flags when gb_SecurityOn is True; otherwise the defaults set
        ' above stand.
        If Session("gb_SecurityOn") = True Then
            If lab_Settings(0) = 0 Then Session("giAllowToUseEL") = False
            If lab_Settings(1) = 0 Then Session("giELAllowUpdate") = False
            If lab_Settings(2) = 0 Then Session("giELAllowDelete") = False
            If lab_Settings(3) = 0 Then Session("giELAllowAddNew") = False
            If lab_Settings(4) = 0 Then Session("giELReadAllEmpData") = False
            If lab_Settings(5) = 0 Then Session("giELPostWhenEmpIsMgr") = False       'if false then user can't post even if quit mark pasted check is on EL.
            If lab_Settings(6) = 0 Then Session("giELAllowPost") = False
            If lab_Settings(7) = 0 Then Session("giELAccesBillCol") = False
            If lab_Settings(9) = 0 Then Session("giELAllowRemb") = False
            If lab_Settings(10) = 0 Then Session("giELAllowMarkPaid") = False
            If lab_Settings(12) = 0 Then Session("giELAccesTopEval") = False       'Access Top Eval
            ' Slot 13 both sets and clears its flag, because its default is False and a 1 must be
            ' able to grant it.
            If lab_Settings(13) = 0 Then Session("giELAllowAdjustDate") = False Else Session("giELAllowAdjustDate") = True
            If lab_Settings(14) = 0 Then Session("gi_ELAllowBilledEdit") = False
            If lab_Settings(15) = 0 Then Session("gi_ELAllowPostedEdit") = False
            If lab_Settings(16) = 0 Then Session("giELAllowMemo") = False
            If lab_Settings(17) = 0 Then Session("giELAllowPrint") = False
            If lab_Settings(18) = 0 Then Session("gi_ELAllowDescriptionEdit") = False
            If lab_Settings(19) = 0 Then Session("gi_ELAllow_RUD_EmpMNGR") = False
            If lab_Settings(21) = 0 Then Session("gi_ELAllowApproveOwnTime") = False
            If lab_Settings(23) = 0 Then ViewState("gi_ELShowMarkup") = False
            If lab_Settings(24) = 0 Then ViewState("gi_ELShowChargeAmount") = False
            If lab_Settings(25) = 0 Then ViewState("gi_ELShowCostAmount") = False
            If lab_Settings(26) = 0 Then ViewState("gi_ELShowCost") = False
            If lab_Settings(27) = 0 Then ViewState("gi_ELShowClassification") = False
            If lab_Settings(28) = 0 Then ViewState("gi_ELAllowAccessToOtherFields")(0) = "False"  'other field 1
            If lab_Settings(29) = 0 Then ViewState("gi_ELAllowAccessToOtherFields")(1) = "False"  'other field 2
            If lab_Settings(30) = 0 Then ViewState("gi_ELAllowAccessToOtherFields")(2) = "False"  'other field 3

            ' Slots 39 to 41 feed the second group of three other-field entries (array indexes 3
            ' to 5).
            If lab_Settings(39) = 0 Then ViewState("gi_ELAllowAccessToOtherFields")(3) = "False"  'other field 1
            If lab_Settings(40) = 0 Then ViewState("gi_ELAllowAccessToOtherFields")(4) = "False"  'other field 2
            If lab_Settings(41) = 0 Then ViewState("gi_ELAllowAccessToOtherFields")(5) = "False"  'other field 3

            ' Expense-log reading needs both the use privilege and MainSecurity_EL; either one
            ' False denies it.
            If Session("giAllowToUseEL") = False Or Session("MainSecurity_EL") = False Then Session("ELAllowRead") = False       'If allow to use is disabled then user can't access el.
        End If
    End Function
    ''' <summary>
    ''' Fills grdReviewer with custom paging; PageNumber is the zero-based page to show, and
    ''' lb_AllRows forces the full reload that recomputes the totals and the record count.
    ''' </summary>
    Public Sub fp_PopulateTEReviewerGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal lb_AllRows As Boolean = False)
        Dim ls_sql As String = String.Empty    'holds the sql statement to populate the datagrid
        Dim dvView As DataView
        Dim li_RecordCount As Integer 'holds count of finfings result
        Try

            ' If both read flags are False, the TE branch below is taken, so the expense checkbox
            ' stays enabled.
            If Session("TEAllowRead") = True And Session("ELAllowRead") = True Then      'user can access both TE and Expense log info.
                Chck_ShowTEntryOnly.Enabled = True
                Chck_ShowExpenseEntryOnly.Enabled = True
            ElseIf Session("TEAllowRead") = False Then      'user cannot access TE info
                Chck_ShowTEntryOnly.Enabled = False
                Chck_ShowExpenseEntryOnly.Enabled = True
            ElseIf Session("ELAllowRead") = False Then      'user cannot access Expense log info.
                Chck_ShowTEntryOnly.Enabled = True
                Chck_ShowExpenseEntryOnly.Enabled = False
            End If

            ' An empty query means the read flags and checkbox state leave nothing to show, so the
            ' grid is left as it is; a non-empty query is kept in ViewState for later postbacks.
            ls_sql = fp_GetReviewerQuery(False)
            If ls_sql = String.Empty Then
                Exit Sub
            Else
                ViewState("SqlSelect_Reviewer") = ls_sql
            End If
            ' A full load fetches every row once to compute totals and the record count, then
            ' fetches only the requested page. Other postbacks fetch the page alone and reuse the
            ' count and totals stored earlier.
            If lb_AllRows = True Or Page.IsPostBack = False Then           'Populate data to datatable 
                f_DT = Nothing
                f_DT = mdlGDataAccess.gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_sql, True) 'get datatable for total calculation
                fp_calculateTotals(f_DT)
                li_RecordCount = f_DT.Rows.Count
                If IsNothing(li_RecordCount) = False Or li_RecordCount < 1 Then
                    ' This count is what later postbacks use as the grid's VirtualItemCount.
                    Session("VirtualItemCount") = li_RecordCount
                Else
                    Session("VirtualItemCount") = 1
                End If

                ' This second fetch replaces the full table with the page chosen by PageNumber and
                ' the ddRows page size.
                f_DT = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sql, PageNumber, ddRows.SelectedValue, fs_MaxRecords, False) 'Get the datatable
            Else
                f_DT = Nothing
                f_DT = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sql, PageNumber, ddRows.SelectedValue, fs_MaxRecords, False) 'Get the datatable
            End If
            ' With no stored count, 1 is used so the grid still has one virtual row.
            grdReviewer.VirtualItemCount = IIf(Session("VirtualItemCount") Is Nothing, 1, Session("VirtualItemCount"))
            ' Example: 250 rows at 50 per page gives PageSize 50 and five pages; 30 rows at 50 per
            ' page gives PageSize 30, page index 0 and a single page; zero rows keeps the previous
            ' PageSize.
            If grdReviewer.VirtualItemCount > CInt(ddRows.SelectedValue) Then
                grdReviewer.PageSize = CInt(ddRows.SelectedValue)
            Else
                If grdReviewer.VirtualItemCount <> 0 Then
                    grdReviewer.PageSize = grdReviewer.VirtualItemCount
                End If
                grdReviewer.CurrentPageIndex = 0
            End If

            'Sort filtered datatable for Sorting
            dvView = Nothing
            dvView = f_DT.DefaultView
            ' Newest first unless a sort field is set. fb_Toggle flips on every call that has a
            ' sort field, whichever field it is, so with fb_Toggle False the first call sorts ASC
            ' and the next one DESC.
            dvView.Sort = "dDate DESC "
            If fs_sortField <> "" Then
                dvView.Sort = ""
                If fb_Toggle Then
                    dvView.Sort = fs_sortField & " DESC "
                Else
                    dvView.Sort = fs_sortField & " ASC "
                End If
                fb_Toggle = Not fb_Toggle
            End If

            grdReviewer.DataSource = Nothing
            f_DT = Nothing
            ' ToTable materialises the sorted order, so row i of f_DT matches grid item i for the
            ' image binders below.
            f_DT = dvView.ToTable
            BindGrid(grdReviewer, f_DT)
            ' The page index is set after binding, so PageNumber wins over the reset done in the
            ' page-size branch.
            If PageNumber = 0 Then
                grdReviewer.CurrentPageIndex = 0
            Else
                grdReviewer.CurrentPageIndex = PageNumber
            End If
            ' The image binders read both f_DT and the bound grid items, so they must run after
            ' BindGrid.
            gp_BindSubmitImages(f_DT, grdReviewer, True)
            fp_BindTypeImages()
            fp_Bind_VendorBillImage()
            fp_Bind_LinkFileImage()
            ' Footer totals show only when the current page is the last one.
            fp_AssignTotals(grdReviewer.PageCount, grdReviewer.CurrentPageIndex)
        Catch ex As Exception
            ' Any failure goes to the page's exception handler, which may leave the grid partly
            ' bound.
            gp_ExceptionHandler(ex, False, "") 'Send Exception message
        End Try
    End Sub
    ''' <summary>
    ''' Chooses the SQL from the read flags and the two checkboxes: both or neither checked gives a
    ''' UNION ALL of time and expense queries. columnlist, passed ByRef, returns the column names
    ''' that go with the chosen query, and it is left untouched in the single-permission branches.
    ''' </summary>
    Private Function fp_GetReviewerQuery(Optional ByVal pGetSearchQuery As Boolean = False,
                                             Optional ByRef columnlist() As String = Nothing) As String
        'This Function generate sql statement to bind the datagrid.
        Dim ls_TempSql As String = String.Empty
        ' An invalid date in either box resets the period selector to its first entry and the
        ' range to the session start date through 31/12/2099.
        If IsDate(txtDateFrom.Text) = False Then
            cmbPeriod.SelectedIndex = 0
            txtDateFrom.Text = CStr(CDate(HttpContext.Current.Session("gd_FromDate")))
            txtDateTo.Text = mdlGProc.gf_ConvertDateToString("31", "12", "2099")
        End If
        If IsDate(txtDateTo.Text) = False Then
            cmbPeriod.SelectedIndex = 0
            txtDateFrom.Text = CStr(CDate(HttpContext.Current.Session("gd_FromDate")))
            txtDateTo.Text = mdlGProc.gf_ConvertDateToString("31", "12", "2099")
        End If
        ls_TempSql = String.Empty
        If Session("TEAllowRead") = True And Session("ELAllowRead") = True Then      'user can access both TE and Expense log info.
            If Chck_ShowTEntryOnly.Checked = True And Chck_ShowExpenseEntryOnly.Checked = False Then
                columnlist = {"TimeEntry.ProjectID", "TimeEntry.ActivityID", "TimeEntry.TEDescription"}
                ls_TempSql = ff_getTEQuery(False)
            ElseIf Chck_ShowExpenseEntryOnly.Checked = True And Chck_ShowTEntryOnly.Checked = False Then
                columnlist = {"ExpenseLog.ProjectID", "ExpenseLog.ExpID", "ExpenseLog.ELDescription"}
                ls_TempSql = ff_getELQuery(False)
            Else
                If pGetSearchQuery = True Then
                    columnlist = {"TEEL.ProjectID", "TEEL.EmployeeID", "TEEL.ItemID", "TEEL.Description"}
                    ' The search form of the union uses the TEEL-prefixed column names and passes
                    ' True to both query builders.
                    ls_TempSql = ff_getTEQuery(True) + " UNION ALL " + ff_getELQuery(True)
                Else
                    columnlist = {"TimeEntry.ProjectID", "TimeEntry.ActivityID", "TimeEntry.TEDescription", "TimeEntry.ProjectID", "TimeEntry.ActivityID", "TimeEntry.TEDescription"}
                    ls_TempSql = ff_getTEQuery(False) + " UNION ALL " + ff_getELQuery(False)
                End If
            End If

        ElseIf Session("TEAllowRead") = False Then      'user cannot access TE info
            ' Without TE access, expense rows are queried only when the time-only box is
            ' unchecked; otherwise the result stays empty.
            If Chck_ShowTEntryOnly.Checked = False And Session("ELAllowRead") = True Then
                ls_TempSql = ff_getELQuery(False) 'only show el data
            End If
        ElseIf Session("ELAllowRead") = False Then      'user cannot access Expense log info.
            If Chck_ShowExpenseEntryOnly.Checked = False Then
                ls_TempSql = ff_getTEQuery(False) 'only show te data
            End If
        End If

        ' An empty string here tells fp_PopulateTEReviewerGrid there is nothing to show.
        fp_GetReviewerQuery = ls_TempSql
    End Function
    ''' <summary>
    ''' Writes the total labels found in the row second from the end of the grid's child table,
    ''' showing them only on the last page (e.g. five pages, index 4). The empty Catch means a
    ''' missing label silently stops the remaining updates.
    ''' </summary>
    Private Sub fp_AssignTotals(ByVal pPageCount As Integer, ByVal pCurrentPageIndex As Integer)
        Dim lLbl As Label
        Try
            lLbl = grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("lblTotHrs")
            If Not IsNothing(lLbl) Then
                lLbl.Text = "Hrs.=" & ViewState("dblsumHrs")
            End If
            If pPageCount - 1 = pCurrentPageIndex Then
                lLbl.Visible = True
            Else
                lLbl.Visible = False
            End If
            lLbl = grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotUnits")
            If Not IsNothing(lLbl) Then
                ' Units are formatted with the decimal places set for units.
                lLbl.Text = "Units=" + FormatNumber(ViewState("dblsumUnits"), CInt(gs_DecimalPlacesForUnits))
            End If
            If pPageCount - 1 = pCurrentPageIndex Then
                lLbl.Visible = True
            Else
                lLbl.Visible = False
            End If
            ' The cost total is written only when time amounts may be shown.
            If ViewState("gi_TEShowAmount").ToString = True Then
                lLbl = grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotCostAmount")
                If Not IsNothing(lLbl) Then
                    lLbl.Text = FormatCurrency(ViewState("dblsumCostAmount"), CInt(gs_DecimalPlacesForAmounts))
                End If
            End If
            If pPageCount - 1 = pCurrentPageIndex Then
                lLbl.Visible = True
            Else
                lLbl.Visible = False
            End If
            ' The charge label can be written up to three times and the last matching block wins:
            ' with both flags True it shows expense plus time charges, e.g. 100 + 250 = 350.
            If ViewState("gi_ELShowChargeAmount").ToString = True Then
                lLbl = grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotChrgAmount")
                If Not IsNothing(lLbl) Then
                    lLbl.Text = FormatCurrency(ViewState("dblsumChargeAmount"), CInt(gs_DecimalPlacesForAmounts))
                End If
            End If
            If ViewState("gi_TEShowAmount").ToString = True Then
                lLbl = grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotChrgAmount")
                If Not IsNothing(lLbl) Then
                    lLbl.Text = FormatCurrency(ViewState("dblSumChargeAmountTime"), CInt(gs_DecimalPlacesForAmounts))
                End If
            End If
            If ViewState("gi_ELShowChargeAmount").ToString = True AndAlso ViewState("gi_TEShowAmount").ToString = True Then
                lLbl = grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotChrgAmount")
                If Not IsNothing(lLbl) Then
                    lLbl.Text = FormatCurrency(ViewState("dblsumChargeAmount") + ViewState("dblSumChargeAmountTime"), CInt(gs_DecimalPlacesForAmounts))
                End If
            End If
            If pPageCount - 1 = pCurrentPageIndex Then
                lLbl.Visible = True
            Else
                lLbl.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sums come from the full table, so they cover all pages, not just the one shown. Compute is
    ''' guarded by Select because a SUM over no matching rows yields DBNull, which cannot go into a
    ''' Double, so 0 is used instead. Hours are the Units of Time rows, and units are the Units of
    ''' Expense rows.
    ''' </summary>
    Private Sub fp_calculateTotals(ByVal dt As DataTable)
        Dim ldbl_sumHrs, ldbl_sumUnits, ldbl_CostAmount, ldbl_ChrgAmount, ldbl_ChrgAmountTime As Double
        ldbl_sumHrs = IIf(dt.Select("TYPE='Time' AND Units IS NOT NULL").Length > 0, dt.Compute("SUM(Units)", "TYPE='Time' AND Units IS NOT NULL"), 0)
        ldbl_sumUnits = IIf(dt.Select("TYPE='Expense' AND Units IS NOT NULL").Length > 0, dt.Compute("SUM(Units)", "TYPE='Expense' AND Units IS NOT NULL"), 0)
        ldbl_CostAmount = IIf(dt.Select("TYPE='Time' AND CAmount IS NOT NULL").Length > 0, dt.Compute("SUM(CAmount)", "TYPE='Time' AND CAmount IS NOT NULL"), 0)
        ldbl_ChrgAmountTime = IIf(dt.Select("TYPE='Time' AND ChgAmount IS NOT NULL").Length > 0, dt.Compute("SUM(ChgAmount)", "TYPE='Time' AND ChgAmount IS NOT NULL"), 0)
        ldbl_ChrgAmount = IIf(dt.Select("TYPE='Expense' AND ChgAmount IS NOT NULL").Length > 0, dt.Compute("SUM(ChgAmount)", "TYPE='Expense' AND ChgAmount IS NOT NULL"), 0)
        ' Stored in ViewState so that postbacks that only fetch one page still have the totals.
        ViewState("dblsumHrs") = ldbl_sumHrs
        ViewState("dblsumUnits") = ldbl_sumUnits
        ViewState("dblsumCostAmount") = ldbl_CostAmount
        ViewState("dblsumChargeAmount") = ldbl_ChrgAmount
        ViewState("dblSumChargeAmountTime") = ldbl_ChrgAmountTime
    End Sub


    ''' <summary>
    ''' Pairs each f_DT row with the grid item at the same index. A row with a VendorBillID gets an
    ''' icon whose double-click opens the vendor bill screen in a new window, passing the bill ID
    ''' and the text of the fourth cell; other rows hide the image.
    ''' </summary>
    Public Sub fp_Bind_VendorBillImage()
        Dim dgItem As DataGridItem = Nothing
        Dim li_itemIndex As Integer
        Dim lsImg As Image
        Dim s As String = ""
        For li_itemIndex = 0 To f_DT.Rows.Count - 1
            ' Stops when the grid has fewer items than f_DT has rows.
            If grdReviewer.Items.Count = li_itemIndex Then
                Exit For
            End If
            lsImg = DirectCast(grdReviewer.Items(li_itemIndex).FindControl("imgVendorBill"), Image)
            If IsDBNull(f_DT.Rows(li_itemIndex).Item("VendorBillID")) = False Then
                If Not lsImg Is Nothing Then
                    lsImg.ImageUrl = "~/Theme/CustomImages/vendorlink_14x14.png"
                    lsImg.ToolTip = "Double click to open the " & Session("gs_VendorCusLabels_0") & " Bill"
                    lsImg.Attributes.Add("ondblclick", String.Concat("javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=", f_DT.Rows(li_itemIndex).Item("VendorBillID").ToString, "&teVendorID=", DirectCast(grdReviewer.Items(li_itemIndex).Cells(3), System.Web.UI.WebControls.TableCell).Text.Trim, "&VBcaldFrm=TEEL');Nwnd.focus(); return false;"))
                    lsImg.Attributes.Add("onmouseover", "this.style.cursor='hand'")
                End If
            Else
                If Not lsImg Is Nothing Then
                    DirectCast(grdReviewer.Items(li_itemIndex).FindControl("imgVendorBill"), Image).Visible = False
                End If
            End If

        Next
    End Sub

End Class
