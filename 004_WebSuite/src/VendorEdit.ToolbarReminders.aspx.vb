' Code-behind for the vendor edit page's toolbar, printing, reminder-list and housekeeping
' handlers. The New button runs fp_ClickNew, which calls fp_CancelCP to reset the toolbar and then
' refills defaults, the reminder grid and the zeroed summary labels. Page_PreRender rewires
' client-side onclick and onkeyup handlers on every render, and removes them from links that are
' disabled or not permitted. The methods share Session keys such as EmpMode, txtEmpID, cnGlobal,
' gs_DataProvider and the Allow* permission flags. fp_BuildRemindersFor_DataTable and
' fp_FillReminderForDD both bind gridVendor, one with an existing record's selections and one with
' nothing selected.
Imports System.Web.UI.WebControls
Imports System.Net.Mail
Imports System.Math
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Drawing
Partial Class Vendor_VendorEdit
    Inherits BasePage
#Region "Button Events"
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' Returns to the vendor list, passing the stored page number, the selection index minus
        ' one, and the status text. For example, a stored RowIndexForSelection of 5 sends
        ' rowIndex=4; if the ViewState entry is missing, CInt gives 0 and the link carries -1.
        Response.Redirect("Vendor.aspx?CurrentPageNo=" & ViewState("CurrentPageNo") & "&rowIndex=" & (CInt(ViewState("RowIndexForSelection")) - 1) & "&Status=" & ddEmpStatus.SelectedItem.Text.Trim)
    End Sub
    Private Sub fp_NavigateToHome()

        ' Errors are ignored from here on, so a failure while clearing the session still lets the
        ' logout script be registered.
        On Error Resume Next

        Dim dt As DataSet = Nothing
        fp_KillSessionVariables()
        Me.MaintainScrollPositionOnPostBack = False

        ' LogoutNavigator is a client-side function; it runs only when the page renders this
        ' script block.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Private Sub fp_KillSessionVariables()

        ' Session.Remove does nothing for a key that is not present, so this list can be cleared
        ' at any time. Besides the per-field form keys, it also clears EmpMode, the twelve custom
        ' label keys and the AllowReadUpdateDeleteAll_Emp flag.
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
    Public Sub fp_CancelCP()
        'Showing the canceled record
        lnkClone.Enabled = False
        lnkClone.Attributes.Remove("onclick")
        ' Save and New follow the AllowAddNew_Vendor permission; the Session object is converted
        ' implicitly to Boolean.
        lnkSave.Enabled = Session("AllowAddNew_Vendor")
        lnkNew.Enabled = Session("AllowAddNew_Vendor")
        fp_ProcessSessionVariables(True, False, "", False)
        Session("EmpMode") = "New"
        Session("txtEmpID") = ""
        ' The manager lookup box sets hdnVenEditFocus on keyup (see Page_PreRender). Focus moves
        ' to the ID box only when the posted value is not 1.
        If Request.Form("hdnVenEditFocus") <> 1 Then
            txtEmpID.Focus()
        End If

        txtEmpID.BackColor = Color.LightYellow
        ' Convert-to-employee depends on a different permission, AllowAddNew_Emp, than the vendor
        ' Save and New buttons.
        lnkCovertToEmp.Enabled = Session("AllowAddNew_Emp")
    End Sub
    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ' PanelToShow holds the current panel marker; the history link's script sets it to 5, and
        ' New sets it to 1 before controls are shown or hidden.
        PanelToShow.Text = 1
        fp_ClickNew()
        fp_HideShowControls()
        ' fp_ClickNew, through fp_CancelCP, re-enables New, so it must be disabled after that call
        ' and not before it.
        lnkNew.Enabled = False
        txtEmpID.Focus()
    End Sub
    Private Sub fp_ClickNew()

        lblSelectedVendor.Visible = False
        ' fp_CancelCP runs first and sets EmpMode, the empty ID and the permission-based buttons.
        ' The lines below then override parts of that state, so this order matters.
        fp_CancelCP()
        lnkSave.Enabled = Session("AllowAddNew_Vendor")
        ' The session variables are processed a second time, now with the last flag True;
        ' fp_CancelCP used False.
        fp_ProcessSessionVariables(True, False, "", True)
        Session("EmpMode") = "New"
        Session("txtEmpID") = ""
        txtEmpID.Enabled = True
        txtEmpID.Focus()
        txtEmpID.BackColor = Color.LightYellow
        ' Overrides the permission-based setting made in fp_CancelCP: a record that has not been
        ' saved cannot be converted yet.
        lnkCovertToEmp.Enabled = False
        ' The standard week and day hours come from stored settings, with "0" passed as the
        ' default value.
        txtEmpPerWeek.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_STDWEEKHRS", "0", False, "")
        txtEmpPerDay.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_STDDAYHRS", "0", False, "")
        fp_FillReminderForDD()
        fp_SetDefaultCulture()
        fp_EnableDisableControls()

    End Sub
#End Region

#Region "Function"
    ''' <summary>
    ''' Blocks deletion when the ID is referenced as a Client or Project manager. It shows a modal
    ''' alert and returns False on the first match; it returns True only when neither table matches.
    ''' A non-empty scalar result counts as a match.
    ''' </summary>
    Private Function lf_IsEmpManager(ByVal strID As String) As Boolean
        Dim strSQLString As String

        'Check Client
        strSQLString = "SELECT EmployeeID FROM Client WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        If gf_ExecuteQueryScalar(strSQLString, Session("cnGlobal")) <> "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','The Employee is currently assigned as Client Manager :" & "It is recommended that you make this employee as Inactive instead of deleting the record.'); </script>")
            Return False
        End If

        'Check Projects
        strSQLString = "SELECT EmployeeID FROM Project WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        If gf_ExecuteQueryScalar(strSQLString, Session("cnGlobal")) <> "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','The Employee is currently assigned as Project Manager :" & "It is recommended that you make this employee as Inactive instead of deleting the record.'); </script>")
            Return False
        End If

        Return True
    End Function
#End Region

#Region "Print"
    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click

        Dim strReportName As String
        Dim arrSelFormulas() As String
        Dim arrFormulas() As String
        Dim nCnt As Short
        Dim strUserID As String
        Dim strDateFormat As String

        ' Both formula arrays are sized to one empty element before they are passed to the report
        ' routine.
        ReDim arrSelFormulas(0)
        ReDim arrFormulas(0)

        nCnt = 0

        Dim strCommandText As String
        Dim rptOutputType As String
        strCommandText = ""
        strReportName = ""

        Try
            ' The report file path is built from the session's report folder, i.e.
            ' <ReportsPath>\Employee\Vendor.rpt.
            strReportName = Session("ReportsPath") & "\Employee\Vendor.rpt"
            Call mdlReports.gp_PrintReportNET("PV", strReportName, rptOutputType, nCnt, arrFormulas, arrSelFormulas, "", False, "", False, Nothing, "", False, False, "", Nothing, "", "")

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub
#End Region

#Region "Print Performance Tab"

    '-------------------------------------------------------------------------------------------'
    ' Procedure Name             : LinkPrint_Click                                            '
    ' Procedure Type             : Event Procedure                                            '
    ' Return Type                : Nothing                                                    '
    ' Input Parameters           : sender - Control firing the Event                          '
    '                            : e - Event Arguments                                        '
    '                                                                                         '
    ' Objects Made On Events     : None                                                       '
    ' Events Created             : None                                                       '
    ' Purpose                    : To print the View tab                                      '
    ' Known Bugs                 : None                                                       '
    '===========================================================================================
    Private Sub LinkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkPrint.Click
        ' The button handler only delegates, so the report logic can be called from elsewhere.
        fp_PrintPerformanceTabReport()
    End Sub 'LinkPrint_Click

    '-------------------------------------------------------------------------------------------'
    ' Procedure Name             : fp_PrintPerformanceTabReport                               '
    ' Procedure Type             : sub Procedure                                              '
    ' Purpose                    : To print the View tab                                      '
    ' Called From                : LinkPrint_Click                                            '
    '===========================================================================================
    Private Sub fp_PrintPerformanceTabReport()
        Dim strReportName As String
        Dim I As Short
        Dim arrSelFormulas() As String = Nothing
        Dim arrFormulas() As String = Nothing
        Dim strDateFormat As String
        Dim strWhereClause As String = ""

        Dim strApplicationPath As String
        Dim strSelFormula As String
        Dim strParam As String
        Dim strParamValue As String

        strReportName = ""
        strSelFormula = "{?PARAM"
        strApplicationPath = ""
        strParam = ""
        I = 0

        ' Builds the report selection formula. The employee filter is always applied, and the date
        ' range below is added only when a range other than All Dates is chosen.
        strWhereClause = "({Employee.EmployeeID} = '" + Replace(txtEmpID.Text, "'", "''") + "')"

        strParamValue = cmbDateShortCuts.SelectedItem.Text
        Try
        ' The comparison ignores case because the text is uppercased. The date clause opens a
        ' parenthesis that the next line closes, which gives (ID = 'x') AND (TEDate >= Date(..)
        ' AND TEDate <= Date(..) ).
        If strParamValue.ToUpper <> "ALL DATES" Then
            ' The date text is parsed with CDate, so it depends on the current culture. It is
            ' written as yyyy,MM,dd to fill the formula's Date(year,month,day). This parsing
            ' happens inside the Try, so its errors are handled by the catch below.
            strWhereClause = strWhereClause + " AND ({TimeExpense.TEDate} >=Date(" + Format(CDate(txtStartDate.Text.Trim), "yyyy,MM,dd") + ") "
            strWhereClause = strWhereClause + " AND {TimeExpense.TEDate} <=Date(" + Format(CDate(txtEndDate.Text.Trim), "yyyy,MM,dd") + ") )"
        End If

            strReportName = Session("ReportsPath") & "\Employee" & "\" & "Vendor Account Tab.rpt"

            ' Unlike lnkPrint_Click, this call passes the built filter string in the third
            ' argument and True in the eighth.
            Call mdlReports.gp_PrintReportNET("PV", strReportName, strWhereClause, I, arrFormulas, arrSelFormulas, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")

        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False, "")
        Finally
        End Try
    End Sub 'fp_PrintPerformanceTabReport 
#End Region

#Region "Navigation Links"
    Private Sub lnkHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
        ' Clears the edit mode so that the next load does not treat the page as in the middle of
        ' New or Edit.
        Session("EmpMode") = ""
    End Sub
#End Region

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)

        If chkFilters.Checked = True Then
            ' The flts query flag copies the state of the filter checkbox, so the full manager
            ' list opens filtered or unfiltered to match it.
            lstcmbEmpMgr.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtMangr&flts=True','divFullList','txtMangr');")
        Else
            lstcmbEmpMgr.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtMangr&flts=False','divFullList','txtMangr');")
        End If

        ' Typing in the manager box starts the lookup and sets hdnVenEditFocus to 2; fp_CancelCP
        ' reads this field to decide whether to focus the ID box.
        txtMangr.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','VenManagerData',false);document.getElementById('hdnVenEditFocus').value=2;")
        txtMangr.Attributes.Add("autocomplete", "off")
        txtMangr.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpID')")

        ' The history popup is wired only for users with history permission; otherwise the link
        ' keeps no client handler.
        If Session("AllowToReadHistoryVendor") = True Then
            lnkProjHistory.Attributes.Add("onclick", "JavaScript:openVendorHistory('frmVendorHistory.aspx');document.getElementById('PanelToShow').value=5;return false;")
        End If

        objCustomUIVendor.CreateCustomList(False)
        objCustomUIVendor.RenderCustomFields("")

        ' Disabled links lose their onclick so their client scripts cannot run even though the
        ' server control is disabled.
        If lnkTasks.Enabled = False Then
            lnkTasks.Attributes.Remove("onclick")
        End If

        If lnkClone.Enabled = False Then
            lnkClone.Attributes.Remove("onclick")
        End If


        ' Journal access is removed only when all three hold: notes access is False, security is
        ' on, and the user is not SUPERVISOR (checked in any case). In every other case the popup
        ' opens with the EmployeeID from the request, URL-encoded.
        If Session("AllowAcsessVendorNotes") = False AndAlso Session("gb_SecurityOn") = True AndAlso Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            lnkViewjournal.Attributes.Remove("onclick")

        Else
            lnkViewjournal.Attributes.Add("onClick", "javascript:var Nwnd=window.open('../Project/ProjectJournal.aspx?jVendorID=" & Server.UrlEncode(Request.Params("EmployeeID")) & "&ViewBy=6','VendorJournal','status=0,top=50,left=50,toolbar=0,width=980,height=650,scrollbars=0,resizable=0');  Nwnd.focus(); return false;")

        End If

    End Sub

    ''' <summary>
    ''' Loads the reminder grid for an existing record. It reads the record's ReminderFor text, then
    ''' lists active employees and active vendor groups, and flags as Sel those whose delimited ID
    ''' appears in that text. It leaves early, without binding, when there is no EmployeeID
    ''' parameter or no matching Employee row.
    ''' </summary>
    Private Sub fp_BuildRemindersFor_DataTable()

        Dim dt As DataTable
        Dim drReader As IDataReader
        Dim strSQLstring As String

        Try


            ' Both the missing and the empty parameter end the method, and nothing is bound in
            ' either case.
            If Request.Params("EmployeeID") Is Nothing Then
                Exit Sub
            Else
                If Request.Params("EmployeeID") = "" Then
                    Exit Sub
                End If

            End If

            dt = New DataTable
            strSQLstring = ""

            drReader = Nothing

            'Preparing Employee related records
            strSQLstring = "SELECT ReminderFor FROM Employee " & _
                                        "WHERE EmployeeID='" & Replace(Request.Params("EmployeeID"), "'", "''") & "';"

            Try

                drReader = gf_ExecuteReader(strSQLstring, Session("cnGlobal"))
                If drReader.Read Then

                    ' The Jet SQL dialect has no CASE or CHARINDEX, so that branch uses IIF and
                    ' INSTR and yields True/False. The other branch yields -1/0. Both are tested
                    ' below with Sel <> False.
                    If UCase(Session("gs_DataProvider")) = "JET" Then

                        strSQLstring = "(SELECT EmployeeID, EmpLName, EmpFName, EmpTitle,IIF(IsSub = 0,'Employee', 'Vendor') as EmpVen," & _
                        "IIF(INSTR('" & Replace(drReader("ReminderFor") & "", "'", "''") & "','þ' +EmployeeID +'þ') > 0,True,False) AS Sel,0 AS IsGroup" & _
                        " FROM Employee WHERE (Status = 'Active' OR Status Is NULL ) ORDER BY EmployeeID) "

                        strSQLstring = strSQLstring & "UNION "

                        'Reminders for Vendor Groups
                        strSQLstring = strSQLstring & "(SELECT EGID,EGNAME,'','',null,IIF(INSTR('" & Replace(drReader("ReminderFor") & "", "'", "''") & " ','þû' +EGID +'þ') > 0,True,False) AS Sel,1 AS IsGroup" & _
                                                   " FROM EmployeeGroup WHERE (IsVendorGroup <> 0 AND IsInActive=0) ORDER BY EGID) "

                        ' IsGroup is 0 for employees and 1 for groups, so employee rows come
                        ' before group rows.
                        strSQLstring = strSQLstring & "ORDER BY IsGroup;"


                    Else

                        ' Group IDs are searched with an extra prefix character after the leading
                        ' delimiter, so an employee and a group with the same ID are told apart.
                        strSQLstring = "(SELECT EmployeeID, EmpLName, EmpFName, EmpTitle,CASE IsSub WHEN 0 THEN 'Employee' ELSE 'Vendor' End as EmpVen," & _
                         " CASE WHEN CHARINDEX('þ' +EmployeeID +'þ','" & Replace(drReader("ReminderFor") & "", "'", "''") & "') > 0 THEN -1 ELSE 0 END AS Sel,0 AS IsGroup " & _
                        " FROM Employee WHERE (Status = 'Active' OR Status Is NULL )) "

                        strSQLstring = strSQLstring & "UNION "


                        'Reminders for Vendor Groups
                        strSQLstring = strSQLstring & "(SELECT EGID,EGNAME,'','',null,CASE WHEN CHARINDEX('þû' +EGID +'þ','" & Replace(drReader("ReminderFor") & "", "'", "''") & "') > 0 THEN -1 ELSE 0 END AS Sel,1 AS IsGroup" & _
                                           " FROM EmployeeGroup WHERE (IsVendorGroup <> 0 AND IsInActive=0)) "

                        strSQLstring = strSQLstring & "ORDER BY IsGroup;"

                    End If
                Else
                    ' Exit Sub inside Try still runs the Finally block, so the reader is closed on
                    ' this path too.
                    Exit Sub
                End If


                Call gp_CloseReader(drReader)

            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
                ' On a read error the query is not run and the grid keeps its previous binding.
                Exit Sub
            Finally
                Call gp_CloseReader(drReader)
            End Try

            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLstring, 1, 10, CInt(Session("MaximumRecords")), True)

            gridVendor.DataSource = dt
            ' Counts the flagged rows. For example, two selected employees and one selected group
            ' give "3 <label>/Groups(s) Selelcted" and set CountHiddenField to 3. When no rows are
            ' flagged, the text is "Not Set" and CountHiddenField is not assigned.
            If dt.Select("Sel <> False").Length = 0 Then
                txtRemindersFor.Text = "Not Set"
            Else
                txtRemindersFor.Text = dt.Select("Sel <> False").Length & " " & Session("VNDRCustonLabel") & "/Groups(s) Selelcted"
                CountHiddenField.Value = dt.Select("Sel <> False").Length
            End If

            gridVendor.DataBind()

        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the reminder grid for a new record: every row has IsGroup and SEL columns, and SEL is
    ''' 0 for all, so nothing starts selected.
    ''' </summary>
    Private Sub fp_FillReminderForDD()
        Dim strSelSql As String = ""
        Dim adap As OleDbDataAdapter = Nothing
        Dim ds As New DataSet

        Try
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSelSql = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,IIF(IsSub = 0,'Employee', 'Vendor') as EmpVen,0 AS IsGroup,0 AS SEL FROM Employee WHERE (Status = 'Active' OR Status Is NULL )"
                strSelSql = strSelSql & "  UNION"
                'Reminders for Vendor Groups
                strSelSql = strSelSql & "(SELECT EGID,EGNAME,'','',null,1 AS IsGroup,0 AS SEL FROM EmployeeGroup WHERE (IsVendorGroup <> 0 AND IsInActive=0))"
                strSelSql = strSelSql & " ORDER BY IsGroup;"
            Else
                ' Unlike the Jet query, this branch also keeps only employees whose IsSub is 0 or
                ' NULL.
                strSelSql = "SELECT EmployeeID,EmpLName,EmpFName,EmpTitle,CASE IsSub WHEN 0 THEN 'Employee' ELSE 'Vendor'  End as EmpVen,0 AS IsGroup,0 AS SEL FROM Employee WHERE (IsSub = 0  or IsSub Is NULL)  AND (Status = 'Active' OR Status Is NULL )"
                strSelSql = strSelSql & "  UNION"
                'Reminders for Vendor Groups
                strSelSql = strSelSql & "(SELECT EGID,EGNAME,'','',null,1 AS IsGroup,0 AS SEL FROM EmployeeGroup WHERE (IsVendorGroup <> 0 AND IsInActive=0))"
                strSelSql = strSelSql & " ORDER BY IsGroup;"
            End If

            adap = New OleDbDataAdapter(strSelSql, CType(Session("cnGlobal"), OleDbConnection))

            If Not ds.Tables("EmployeeMgr") Is Nothing Then
                ds.Tables("EmployeeMgr").Rows.Clear()
            End If

            adap.Fill(ds, "EmployeeMgr")
            ' The grid is rebound only when rows come back; an empty result leaves the earlier
            ' binding in place.
            If ds.Tables("EmployeeMgr").Rows.Count > 0 Then
                gridVendor.DataSource = ds.Tables("EmployeeMgr")
                gridVendor.DataBind()
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            adap.Dispose()
            ds.Dispose()
        End Try
    End Sub
    Private Sub fp_SetDefaultCulture()
        ' Resets the summary totals, averages and profit figures to zero displays for a new
        ' record; the profit percentage is left showing NA.
        txtTotalVendorProjects.Text = Format("0", "0")
        lblVBTime_Total.Text = Format("0", "Currency")
        lblVBExp_Total.Text = Format("0", "Currency")
        lblOtherTime_Total.Text = Format("0", "Currency")
        lblOtherExp_Total.Text = Format("0", "Currency")
        lblVBTime_Avg.Text = Format("0", "Currency")
        lblVBExp_Avg.Text = Format("0", "Currency")
        lblOtherTime_Avg.Text = Format("0", "Currency")
        lblOtherExp_Avg.Text = Format("0", "Currency")
        lblGrandTotal1.Text = Format("0", "Currency")
        lblGrandTotal2.Text = Format("0", "Currency")
        lblUnBilledAmt.Text = Format("0", "Currency")
        lblUnBilledAmt_Cost.Text = Format("0", "Currency")
        lblBilledAmt.Text = Format("0", "Currency")
        lblBilledCost.Text = Format("0", "Currency")
        lblProfit.Text = Format("0", "Currency")
        lblProfit_Percent.Text = Format("0", "Currency")
        lblProfit_Percent.Text = "NA"
        lblTotalPO.Text = Format("0", "0")
    End Sub
End Class
