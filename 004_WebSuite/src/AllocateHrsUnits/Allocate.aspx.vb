Imports System.Data.OleDb
Imports BQCurrency2015 = WebSuite.Accounting.Currency
Imports WebSuite.TimeLockFB
Namespace AllocateHrsUnits
Partial Public Class Project_AllocateHrsUnits
    Inherits System.Web.UI.Page

#Region " Methods Themselves... "

    ''' <summary>
    ''' Changing the view mode resets the screen for that mode. The dropdown text is compared with
    ''' the employee and project captions held in Session. If it matches neither, nothing changes.
    ''' In employee view lblEmployeeID shows the project caption and lblProjectID the employee
    ''' caption; in project view each label shows its own caption.
    ''' </summary>
    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged


        If ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then

            ' The text-changed handler is called with Nothing for both arguments, so it must not
            ' rely on sender or e.
            Call txtEmployee_TextChanged(Nothing, Nothing)
            txtProject.Text = ""
            txtActivity.Text = ""
            lblEmployeeID.Text = Session("gs_Project_CusLabels_0") & " ID:"
            lblProjectID.Text = Session("gs_Employee_CusLabels_0") & " ID:"
            lnkCopyFromBudget.Visible = False


        ElseIf ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            Call txtProject_TextChanged(Nothing, Nothing)
            txtEmployee.Text = ""
            txtActivity.Text = ""
            lblEmployeeID.Text = Session("gs_Employee_CusLabels_0") & " ID:"
            lblProjectID.Text = Session("gs_Project_CusLabels_0") & " ID:"
            lnkCopyFromBudget.Visible = True

        End If

    End Sub

    ''' <summary>
    ''' Refreshes the employee/vendor list kept in Session("ProjCtrl2EV") and saves the checkbox
    ''' state for this user, so the choice persists beyond the current page.
    ''' </summary>
    Protected Sub chk_Vendor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Vendor.CheckedChanged

        Dim lo_DT As AJAXEngine.GetDataTables = Nothing
        If (Session("gs_DataProvider").ToUpper = "JET") Then
            lo_DT = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            lo_DT = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If

        Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
        If chk_Vendor.Checked = True Then
            ' The setting value is "1" when checked and "0" otherwise, and the user ID is
            ' upper-cased before being passed as the setting's owner.
            gf_WriteSettings(Session("cnGlobal"), "CHECK_SHOW_VENDOR_ALLOCATE", "1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(Session("cnGlobal"), "CHECK_SHOW_VENDOR_ALLOCATE", "0", True, UCase(Session("gs_UserID")))
        End If

    End Sub

    ''' <summary>
    ''' The three print links differ only in the report name handed to fp_PrintReport.
    ''' </summary>
    Protected Sub lnkPrintAllocation1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintAllocation1.Click
        Call fp_PrintReport("AllocationUnitsSummary")
    End Sub

    Protected Sub lnkPrintAllocation2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintAllocation2.Click
        Call fp_PrintReport("AllocationCalendar")
    End Sub

    Protected Sub lnkPrintAllocation3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintAllocation3.Click
        Call fp_PrintReport("AllocationCalSummarized")
    End Sub

    ''' <summary>
    ''' Runs on every request after the postback event handlers. It therefore sees the view mode and
    ''' textbox values those handlers left, and from them it rebinds the allocation grid and
    ''' rebuilds every client-side script attribute.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        Call fp_ImplementUpdateSecurities()

        ' The project-control flag in Session is only refreshed when a project ID is entered; with
        ' an empty box the earlier session value is kept.
        If (txtProject.Text <> "") Then
            Session("UseProjectCtrl") = gf_IsProjectControlON(txtProject.Text.Trim, Session("cnGlobal"))
        End If

        txtEmployee.Attributes.Add("onkeyup", "javascript:SwapListMatch(this);GetItemsPC(this,event,2)")
        txtEmployee.Attributes.Add("autocomplete", "off")

        txtProject.Attributes.Add("onkeyup", "javascript:SwapListMatch(this);GetItemsPC(this,event,2)")
        txtProject.Attributes.Add("autocomplete", "off")

        txtActivity.Attributes.Add("onkeyup", "javascript:SwapListMatch(this);GetItemsPC(this,event,8)")
        txtActivity.Attributes.Add("autocomplete", "off")

        ' The units box is checked on each keystroke and reformatted on blur, using
        ' gs_DecimalPlacesForUnits as the number of decimals.
        txtControlUnits.Attributes.Add("onkeyup", "javascript:return IsNumeric2(this)")
        txtControlUnits.Attributes.Add("onblur", "javascript:RatesEdited('txtControlUnits','" & gs_DecimalPlacesForUnits & "');")
        txtDelay.Attributes.Add("onblur", "javascript:return IsNumeric2(this)")
        txtPercentComplete.Attributes.Add("onblur", "javascript:return IsNumeric2(this)")

        Dim lo_Data As DataTable
        Dim ls_SortString As String

        ' A "JET" provider, in any letter case, selects the Access flavour of the data object; any
        ' other provider selects SQL. The object is rebuilt on every render.
        If (Session("gs_DataProvider").ToUpper = "JET") Then
            Obj_ProjCtrl2 = New BQWS_EmployeeProjectData.EmployeeProjectData(Session.Item("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            Obj_ProjCtrl2 = New BQWS_EmployeeProjectData.EmployeeProjectData(Session.Item("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If

        ' In project view the rows are filtered by the typed project ID. Users without the
        ' all-employee right also get an extra AND clause that keeps only their own rows. Single
        ' quotes in the user ID are doubled so the ID stays inside the SQL string literal.
        If (ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString()) Then
            Obj_ProjCtrl2.ProjectID() = txtProject.Text
            ' The ViewState key contains a space before "All_Emp"; any code that sets it must use
            ' exactly the same spelling.
            If (ViewState("Allocate_Allow_Access_To_ All_Emp") = False) Then
                Obj_ProjCtrl2.CheckSecurityAccessToAllEmp("AND EmployeeProjectData.EmployeeID='" & Session("gs_UserID").ToString().Replace("'", "''") & "';")
            End If
        ElseIf (ddViewBy.Text = Session("gs_Employee_CusLabels_0").ToString()) Then
            ' In employee view without the all-employee right, the typed ID must equal the user's
            ' own ID. String.Equals is case-sensitive, so a user "ABC" typing "abc" gets the
            ' "WHERE 1=2" clause, which matches no row and leaves the grid empty.
            If (ViewState("Allocate_Allow_Access_To_ All_Emp") = False) Then
                If (String.Equals(Session("gs_UserID").ToString(), txtEmployee.Text)) Then
                    Obj_ProjCtrl2.CheckSecurityAccessToAllEmp("WHERE EmployeeProjectData.EmployeeID='" & Session("gs_UserID").ToString().Replace("'", "''") & "';")
                Else
                    Obj_ProjCtrl2.CheckSecurityAccessToAllEmp("WHERE 1=2")
                End If
            Else
                ' Only users with the all-employee right filter by whatever employee ID is typed.
                Obj_ProjCtrl2.EmployeeID() = txtEmployee.Text

            End If
        End If

        lo_Data = Obj_ProjCtrl2.GetEmployeeProjectData

        ' PageSize is set to the row count so every row fits on one page. It is left unchanged for
        ' zero rows, because a GridView page size must be at least 1.
        If lo_Data.Rows.Count <> 0 Then
            gridEmpControlData.PageSize = lo_Data.Rows.Count
        End If

        ' On the first render the grid sorts by employee ID ascending. The chosen order then
        ' travels between postbacks in ViewState.
        If ViewState("orderby") = Nothing Then
            ViewState("orderby") = "EmployeeID  ASC"
        End If

        Obj_ProjCtrl2.SortString() = ViewState("orderby")
        ls_SortString = Obj_ProjCtrl2.SortString()
        Try
            ' Sorting happens in memory on a DataView over the fetched table, so the query itself
            ' needs no ORDER BY.
            Dim view As DataView = New DataView(lo_Data)
            view.Sort = Obj_ProjCtrl2.SortString
            gridEmpControlData.DataSource = view
            gridEmpControlData.DataBind()
        Catch ex As Exception

        End Try


        ' This project-picker script is only the default. The same attribute key is overwritten in
        ' every branch of the project and employee views below, so it survives only when the view
        ' text matches neither caption.
        imgList.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtProject&EmpMNGR=True&status=1&CRul=False&flts=False','divFullList','txtProject');swapDivFullList('#txtProject');")
        ' When the hidden field holds 1, focusing the project box forces a postback for
        ' txtProject.
        txtProject.Attributes.Add("onfocus", "if(document.getElementById('hdn_doPostBackProject').value==1) __doPostBack('txtProject','');")


        ' Vendor mode asks the full-list popup for list 2 with ReqObj=1. Otherwise it asks for
        ' list 1 with ReqObj=0 and consultants shown. Both read the current project and PC value
        ' on the client when clicked.
        If (chk_Vendor.Checked = "True") Then
            imglstEmp.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtEmployee&CRul=True&flts=False&FromPC=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'divFullList','txtEmployee');swapDivFullList('#txtEmployee');")
        ElseIf (chk_Vendor.Checked = "False") Then
            imglstEmp.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=0&reqtextbxName=txtEmployee&CRul=True&flts=False&showConsultants=True&FromPC=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'divFullList','txtEmployee');swapDivFullList('#txtEmployee');")
        End If

        ' In project view the pickers depend on the user. "SUPERVISOR", in any case, skips
        ' employee control and passes the typed employee. When Session("Allocate_EmployeeControl")
        ' is the string "False", employee control is applied and the user's ID is sent as cEID.
        ' Everyone else skips employee control. Session values are baked into the script text at
        ' render time.
        If ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString() Then

            If (Session("gs_UserID").ToUpper = "SUPERVISOR") Then
                imgLstAct.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=Items&ReqObj=&CRul=False&flts=False&FromPC=False&PC='+returnPCVal() + '&SkipEmployeeControl=True&cEID='+ returnValue('txtEmployee')+ '&cPID='+returnValue('txtProject') + '&IsGroup=hdnActivity&Index=8','divFullList','txtActivity',false,'hdnActivity',8);swapDivFullList('#txtActivity');")
                imgList.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=False&PC='+returnPCVal()+ '&cPID='+returnValue('txtProject'),'divFullList','txtProject');swapDivFullList('#txtProject');")
            ElseIf Session("Allocate_EmployeeControl") = "False" Then
                imgLstAct.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=Items&ReqObj=&CRul=False&flts=False&FromPC=True&FromPC=True&SkipEmployeeControl=False&cPID='+ returnValue('txtProject') + '&PC='+ returnPCVal() + '&IsGroup=hdnActivity&Index=8','divFullList','txtActivity',false,'hdnActivity',8);swapDivFullList('#txtActivity');")
                imgList.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=False&SkipEmployeeControl=False&PC=False&cEID=" & Session("gs_UserID") & "&ProjMngr=" & Session("Allocate_AllowViewAllProjects") & "','divFullList','txtProject');swapDivFullList('#txtProject');")

            Else
                imgLstAct.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=Items&ReqObj=&CRul=False&flts=False&FromPC=True&FromPC=True&SkipEmployeeControl=True&cPID='+ returnValue('txtProject') + '&PC='+returnPCVal() + '&IsGroup=hdnActivity&Index=8','divFullList','txtActivity',false,'hdnActivity',8);swapDivFullList('#txtActivity');")
                imgList.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=False&SkipEmployeeControl=True&PC=False&cEID=" & Session("gs_UserID") & "&ProjMngr=" & Session("Allocate_AllowViewAllProjects") & "','divFullList','txtProject');swapDivFullList('#txtProject');")
            End If
        ElseIf (ddViewBy.Text = Session("gs_Employee_CusLabels_0").ToString()) Then

            ' In employee view the supervisor's project list carries no user or manager filter.
            ' Other users pass the employee-control session value straight through as
            ' SkipEmployeeControl.
            If (Session("gs_UserID").ToUpper = "SUPERVISOR") Then
                imgLstAct.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=Items&ReqObj=&CRul=False&flts=False&FromPC=False&PC='+returnPCVal() + '&SkipEmployeeControl=True&cEID='+ returnValue('txtEmployee')+ '&cPID='+returnValue('txtProject') + '&IsGroup=hdnActivity&Index=8','divFullList','txtActivity',false,'hdnActivity',8);swapDivFullList('#txtActivity');")
                imgList.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=False&PC=False','divFullList','txtProject');swapDivFullList('#txtProject');")

            Else
                imgLstAct.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=Items&ReqObj=&CRul=False&flts=False&FromPC=False&PC='+returnPCVal() + '&SkipEmployeeControl=" & Session("Allocate_EmployeeControl") & "&cEID='+ returnValue('txtEmployee')+ '&cPID='+returnValue('txtProject') + '&IsGroup=hdnActivity&Index=8','divFullList','txtActivity',false,'hdnActivity',8);swapDivFullList('#txtActivity');")
                imgList.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=True&SkipEmployeeControl=" & Session("Allocate_EmployeeControl") & "&cEID=" & Session("gs_UserID") & "&ProjMngr=" & Session("Allocate_AllowViewAllProjects") & "','divFullList','txtProject');swapDivFullList('#txtProject');")
            End If

            ' The delete confirmation is attached only while a row is selected, and is removed
            ' otherwise so an earlier prompt does not linger. This happens only in employee view.
            If gridEmpControlData.SelectedIndex <> -1 Then
                lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected record?');")
            Else
                lnkDelete.Attributes.Remove("onclick")
            End If

        End If
        ' The view-switch links post back explicitly under their own control IDs, which the click
        ' handlers below pick up.
        lnkAllocationView.Attributes.Add("onclick", "javascript:__doPostBack('lnkAllocationView','')")
        lnkCalView.Attributes.Add("onclick", "javascript:__doPostBack('lnkCalView','')")

    End Sub

    Private Sub ddViewByCalView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddViewByCalView.SelectedIndexChanged
        ' Rebuilds the calendar grid for the newly chosen grouping.
        fp_fillCalView()
    End Sub

    ''' <summary>
    ''' Switches to the calendar view. It shows the calendar panel and its toolbar, hides the
    ''' allocation panel, and resets the period to today. Then it fills the grid and greys out the
    ''' edit buttons, because those buttons act on allocation rows, not on the calendar.
    ''' </summary>
    Private Sub lnkCalView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCalView.Click
        DivCalendarView.Visible = True
        toolbar2.Visible = True
        DivAllocationView.Visible = False
        ' The date becomes text through the current culture. RowCreated later reads it back with
        ' IsDate, so both must use the same culture.
        txtPeriodIncluding.Text = Today.Date
        fp_fillCalView()
        fp_EnableDisableButtons(False)

        'check how to display help according to views 

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/allocate_-_calendar_view.htm','false')")

    End Sub
    ''' <summary>
    ''' The parameter is untyped and is used as a Boolean. Enabled and the CSS class are set
    ''' together so that a disabled button also looks disabled.
    ''' </summary>
    Private Sub fp_EnableDisableButtons(ByVal lb_Value)
        lnkDelete.Enabled = lb_Value
        lnkUpdate.Enabled = lb_Value
        lnkNew.Enabled = lb_Value
        lnkSave.Enabled = lb_Value

        If lb_Value Then
            lnkDelete.CssClass = "button light"
            lnkUpdate.CssClass = "button light"
            lnkNew.CssClass = "button light"
            lnkSave.CssClass = "button light"
        Else
            lnkDelete.CssClass = "button light adisabled"
            lnkUpdate.CssClass = "button light adisabled"
            lnkNew.CssClass = "button light adisabled"
            lnkSave.CssClass = "button light adisabled"
        End If
    End Sub
    ''' <summary>
    ''' Returns to the allocation view and re-enables the edit buttons that the calendar view turned
    ''' off.
    ''' </summary>
    Private Sub lnkAllocationView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAllocationView.Click
        DivAllocationView.Visible = True
        DivCalendarView.Visible = False
        toolbar2.Visible = False
        fp_EnableDisableButtons(True)
        'check how to display help according to views 
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Allocate.htm','false')")
    End Sub
    ''' <summary>
    ''' Adapts the calendar grid's columns to the grouping chosen. Each option's text is a Session
    ''' caption plus ", Hours" or ", Amounts". With a project caption "Job", choosing "Job, Hours"
    ''' gives the "Actual Hours" and "Scheduled Hours" headers. Text that matches no option leaves
    ''' the columns unchanged.
    ''' </summary>
    Private Sub gridCalview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridCalview.Load

        Select Case ddViewByCalView.SelectedItem.Text
            Case Session("gs_Project_CusLabels_0") & ", Hours" '"Project , Hours"
                ' Project groupings make column 1 the ID and the visible first column, and hide
                ' column 2 through the hiddenColumn class.
                gridCalview.Columns(5).HeaderText = "Actual Hours"
                gridCalview.Columns(6).HeaderText = "Scheduled Hours"
                gridCalview.Columns(1).ItemStyle.CssClass = "BQ-first-Col"
                gridCalview.Columns(1).HeaderStyle.CssClass = ""
                gridCalview.Columns(1).FooterStyle.CssClass = ""
                gridCalview.Columns(1).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
                gridCalview.Columns(2).HeaderStyle.CssClass = "hiddenColumn"
                gridCalview.Columns(2).FooterStyle.CssClass = "hiddenColumn"
                gridCalview.Columns(2).ItemStyle.CssClass = "hiddenColumn"
                gridCalview.Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " Name"

            Case Session("gs_Project_CusLabels_0") & ", Amounts" '"Project , Amounts"
                gridCalview.Columns(5).HeaderText = "Actual Amount"
                gridCalview.Columns(6).HeaderText = "Scheduled Amount"
                gridCalview.Columns(1).ItemStyle.CssClass = "BQ-first-Col"
                gridCalview.Columns(1).HeaderStyle.CssClass = ""
                gridCalview.Columns(1).FooterStyle.CssClass = ""
                gridCalview.Columns(1).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
                gridCalview.Columns(2).HeaderStyle.CssClass = "hiddenColumn"
                gridCalview.Columns(2).FooterStyle.CssClass = "hiddenColumn"
                gridCalview.Columns(2).ItemStyle.CssClass = "hiddenColumn"
                gridCalview.Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " Name"

            Case Session("gs_Employee_CusLabels_0") & ", Hours" ' "Employee , Hours"
                gridCalview.Columns(5).HeaderText = "Actual Hours"
                gridCalview.Columns(6).HeaderText = "Scheduled Hours"
                ' Employee groupings hide column 1 and make column 2, the name, the first visible
                ' column, with column 3 titled as the employee title.
                gridCalview.Columns(2).HeaderText = Session("gs_Employee_CusLabels_0") & " Name"
                gridCalview.Columns(3).HeaderText = Session("gs_Employee_CusLabels_0") & " Title"
                gridCalview.Columns(1).HeaderStyle.CssClass = "hiddenColumn"
                gridCalview.Columns(1).FooterStyle.CssClass = "hiddenColumn"
                gridCalview.Columns(1).ItemStyle.CssClass = "hiddenColumn"
                gridCalview.Columns(2).ItemStyle.CssClass = "BQ-first-Col"
                gridCalview.Columns(2).HeaderStyle.CssClass = ""
                gridCalview.Columns(2).FooterStyle.CssClass = ""
            Case Session("gs_Employee_CusLabels_0") & ", Amounts" ' "Employee , Amounts"
                gridCalview.Columns(5).HeaderText = "Actual Amount"
                gridCalview.Columns(6).HeaderText = "Scheduled Amount"
                gridCalview.Columns(2).HeaderText = Session("gs_Employee_CusLabels_0") & " Name"
                gridCalview.Columns(3).HeaderText = Session("gs_Employee_CusLabels_0") & " Title"
                gridCalview.Columns(1).HeaderStyle.CssClass = "hiddenColumn"
                gridCalview.Columns(1).FooterStyle.CssClass = "hiddenColumn"
                gridCalview.Columns(1).ItemStyle.CssClass = "hiddenColumn"
                gridCalview.Columns(2).ItemStyle.CssClass = "BQ-first-Col"
                gridCalview.Columns(2).HeaderStyle.CssClass = ""
                gridCalview.Columns(2).FooterStyle.CssClass = ""
        End Select

    End Sub

    Private Sub gridCalview_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridCalview.PreRender

    End Sub
#End Region

    Protected Sub gridCalview_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridCalview.RowCreated
        ' Only the header row is handled. It builds one date-range caption per interval column
        ' from the period box and the interval dropdown.
        If e.Row.RowType = DataControlRowType.Header Then
            Dim astr_TimeIncluded() As String
            Dim strIntervals As String
            Dim aDStr_DateFurtherThanPeriodEnd As Date
            Dim aDate_DateFurtherThanPeriodEnd As Date
            ' The array is sized 0..fi_NumberofIntervals, and the loops below use indexes
            ' 1..fi_NumberofIntervals, leaving slot 0 empty.
            ReDim astr_TimeIncluded(fi_NumberofIntervals)

            fs_FromDateString = txtPeriodIncluding.Text.Trim()

            ' fp_GetDefaults runs after the period text is read and before the range arrays are
            ' filled.
            fp_GetDefaults()

            ' The period-end date is only computed for non-empty text that parses as a date.
            ' Otherwise the variable keeps its default Date value when it is passed to
            ' fp_FillDateRangeArrays.
            If fs_FromDateString <> "" Then
                If IsDate(fs_FromDateString) Then
                    fp_GetDateFilter(fs_FromDateString, aDate_DateFurtherThanPeriodEnd, aDStr_DateFurtherThanPeriodEnd)
                End If
            End If

            strIntervals = ddInterval.SelectedItem.Text
            Dim adate_DateRangeStart(fi_NumberofIntervals) As String
            Dim adate_DateRangeEnd(fi_NumberofIntervals) As String
            Call fp_FillDateRangeArrays(adate_DateRangeStart, adate_DateRangeEnd, aDate_DateFurtherThanPeriodEnd, strIntervals)


            For li_Loop As Integer = 1 To fi_NumberofIntervals Step 1
                ' Each caption is the start year, an HTML line break, then start month/day " - "
                ' end month/day, joined with gs_DateSeparator. Month and Day return plain
                ' integers, so there are no leading zeros. With "/" as the separator a caption
                ' reads "Y</br>M/D - M/D". Only the start year is shown.
                astr_TimeIncluded(li_Loop) = Year(adate_DateRangeStart(li_Loop)) & "</br>" & Month(adate_DateRangeStart(li_Loop)) & gs_DateSeparator & Day(adate_DateRangeStart(li_Loop)) & " - "

                astr_TimeIncluded(li_Loop) = astr_TimeIncluded(li_Loop) & Month(adate_DateRangeEnd(li_Loop)) & gs_DateSeparator & Day(adate_DateRangeEnd(li_Loop))

            Next

            ' The map from column names to indexes is built once and then reused, so the interval
            ' cells are found by name ("WEEK1", "WEEK2", …) rather than by position.
            If colCalViewGrid Is Nothing OrElse colCalViewGrid.Count <= 0 Then
                colCalViewGrid = mdlWebUI.gf_fillColumnIndexFromGrid(gridCalview)
            End If

            'assign header title to each interval  
            Dim li_Col As Integer = 6
            For li_Loop As Integer = 1 To fi_NumberofIntervals Step 1

                ' The caption is set as raw cell text, so its "</br>" renders as a line break in
                ' the header.
                e.Row.Cells(colCalViewGrid("WEEK" & CStr(li_Loop))).Text = astr_TimeIncluded(li_Loop)
                li_Col = li_Col + 1
            Next

        End If
    End Sub
End Class
End Namespace
