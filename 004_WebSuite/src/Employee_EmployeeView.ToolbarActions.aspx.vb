' Handles the toolbar and page-level events of the employee view screen: closing, starting a new
' record, saving, printing the performance report and setting up controls just before rendering.
' Most state moves through Session keys named after form controls. "EmpMode" and the enabled state
' of txtEmpID together decide whether a save inserts or updates. The Allow* session flags decide
' which links and fields the user may use. ViewState carries the list page and row so Close can
' return the user to the same place in Employee.aspx.
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports BusinessRulesLayer

Partial Public Class Employee_EmployeeView
    Inherits BasePage

#Region "Control Events"

    ''' <summary>
    ''' Goes back to the employee list and passes the paging position and status filter saved for
    ''' this view.
    ''' </summary>
    Public Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click


        ' Clears the assignment view flag so the list page does not reopen in that view.
        Session("ViewBYAssign") = ""
        ' Subtraction binds tighter than &, so the row index is computed before it is joined into
        ' the string. A stored row of 5 gives rowIndex=4. An empty ViewState value converts to 0
        ' and gives -1.
        Response.Redirect("Employee.aspx?CurrentPageNo=" & Me.ViewState("CurrentPageNo") & "&rowIndex=" & CInt(Me.ViewState("RowIndexForSelection")) - 1 & "&Status=" & ddEmpStatus.SelectedItem.Text.Trim())

    End Sub
    ''' <summary>
    ''' On Error Resume Next lets the logout script still be registered if clearing the data or the
    ''' session fails. Scroll restoring is turned off so the client-side LogoutNavigator call runs
    ''' on a fresh page position.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next
        dt = Nothing

        fp_KillSessionVariables()

        Me.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    ''' <summary>
    ''' Drops every per-form value cached in Session, including custom label texts, so the next new
    ''' or edit cycle does not pick up stale fields. Removing a key that is not present does
    ''' nothing, so this can run at any time.
    ''' </summary>
    Private Sub fp_KillSessionVariables()
        Session.Remove("txtEmpID")

        Session.Remove("IsVendor")
        Session.Remove("txtEmpSS")
        Session.Remove("ddEmpSalute")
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

    End Sub
    ''' <summary>
    ''' PanelToShow 1 selects the general panel on the client, the same value PreRender's script
    ''' uses. The form is reset before controls are shown or hidden so visibility matches the new
    ''' mode. New is then disabled so the reset cannot run again while a record is being entered.
    ''' </summary>
    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        PanelToShow.Text = 1
        fp_ClickNew()
        fp_HideShowControls()
        lnkNew.Enabled = False
    End Sub

    '''---------------------------------------------------------------------------------------
    ''' <summary>
    ''' Prepares the screen to add a new employee record.
    ''' </summary>
    '''---------------------------------------------------------------------------------------
    Private Sub fp_ClickNew()
        lblSelectedEmployee.Visible = False
        lnkClone.Enabled = False
        lnkClone.Attributes.Remove("onclick")
        fsLastNSS = ""
        ' Save is only usable for new records if the user holds the add right.
        lnkSave.Enabled = CType(Session("AllowAddNew_Emp"), Boolean)

        fp_ProcessSessionVariables(True, False, "")

        ' "New" here sends fp_SaveData down the insert branch. The empty ID clears the previously
        ' selected employee.
        Session("EmpMode") = "New"
        Session("txtEmpID") = ""

        ' Keeps the mode in ViewState so it survives postbacks independently of Session.
        Me.ViewState("EmpOPMode") = Session("EmpMode")
        ' An enabled ID box is what fp_Save treats as "not yet inserted", and the yellow
        ' background marks it as editable.
        txtEmpID.Enabled = True
        txtEmpID.BackColor = Color.LightYellow
        fp_chkMask()
        fp_chkMaskMob()

        ' Standard weekly and daily hours come from global settings, with "0" used when no setting
        ' exists.
        txtEmpPerWeek.Text = gf_GetSettings(Session("cnGlobal"), "FRMEMP_STDWEEKHRS", "0", False, "")
        txtEmpPerDay.Text = gf_GetSettings(Session("cnGlobal"), "FRMEMP_STDDAYHRS", "0", False, "")

        lnkAssign.Enabled = False
        lnkAssign.Attributes.Remove("onclick")
        fp_FillReminderForDD()
        Call fp_SetDefaultCulture()

    End Sub

    '''---------------------------------------------------------------------------------------
    ''' <summary>
    ''' Checks with reference integrity before deleting a vendor/employee.
    ''' </summary>
    ''' <param name="strID"></param>
    '''---------------------------------------------------------------------------------------
    Private Function lf_IsEmpManager(ByVal strID As String) As Boolean
        ' Returns True only when the ID is referenced by neither the Client nor the Project table.
        ' Otherwise it shows one alert and returns False. The text of strSQLMatchString also
        ' records which references were found.
        Dim strSQLMatchString As String = Nothing
        Dim strSQL As String = Nothing
        Dim strDBValue As String

        ' Single quotes are doubled, so an ID such as O'Neil is queried as 'O''Neil'.
        strSQL = "SELECT EmployeeID FROM Client WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        strDBValue = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
        ' An empty scalar result means no client row uses this employee.
        If strDBValue <> "" Then
            strSQLMatchString = "The " & Session("gs_Employee_CusLabels_0") & " is assigned as a " & Session("Client_CustomLabel") & " manager." & _
                                                                       "Before deleting the " & Session("gs_Employee_CusLabels_0") & ",you should first assign a different " & Session("Client_CustomLabel") & " manager."
        End If

        strSQL = "SELECT EmployeeID FROM Project WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        strDBValue = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
        If strDBValue <> "" Then

            ' If a client reference was already found, the message is replaced with one covering
            ' both roles, so only one alert is shown.
            If strSQLMatchString IsNot Nothing Then
                strSQLMatchString = "The " & Session("gs_Employee_CusLabels_0") & " is assigned as a " & Session("gs_Project_CusLabels_0") & " manager and " & Session("Client_CustomLabel") & " manager." & _
                                                                       "Before deleting the " & Session("gs_Employee_CusLabels_0") & ",you should first assign a different " & Session("gs_Project_CusLabels_0") & " manager " & " and " & Session("Client_CustomLabel") & " manager."
            Else
                strSQLMatchString = "The " & Session("gs_Employee_CusLabels_0") & " is assigned as a " & Session("gs_Project_CusLabels_0") & " manager." & _
                                                                   "Before deleting the " & Session("gs_Employee_CusLabels_0") & ",you should first assign a different " & Session("gs_Project_CusLabels_0") & " manager."
            End If
        End If
        If strSQLMatchString IsNot Nothing Then
            Call Alert.Show(strSQLMatchString, "", False, "", Me.Page.Title)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Print runs the performance report for the employee currently in the ID box.
    ''' </summary>
    Private Sub LinkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkPrint.Click
        fp_PrintPerformanceTabReport()
    End Sub

    Private Sub fp_PrintPerformanceTabReport()
        Dim strReportPath As String
        Dim intNumCopies As Short
        Dim astrParamNames() As String
        Dim astrParamValues() As String
        Dim strSelectionFormula As String = ""
        Dim strPrinters As String
        Dim strPrinters2 As String
        Dim strSTimer As String = "{?PARAM"
        strReportPath = ""

        strPrinters = ""
        strPrinters2 = ""
        intNumCopies = 0
        ' Limits the report to the current employee and uses the same quote doubling as the SQL
        ' queries.
        strSelectionFormula = "({Employee.EmployeeID} = '" & Replace(txtEmpID.Text, "'", "''") & "')"

        Try
        ' Any shortcut other than "ALL DATES" adds an inclusive TEDate range. Each date is
        ' formatted as "yyyy,MM,dd" so it fits the report's Date(y,m,d) syntax. A start date that
        ' cannot be parsed makes CDate throw, and the catch below handles it.
        If cmbDateShortCuts.SelectedItem.Text.ToUpper <> "ALL DATES" Then
            strSelectionFormula = strSelectionFormula & " AND ({TimeEntry.TEDate} >=Date(" & Format(CDate(txtStartDate.Text.Trim), "yyyy,MM,dd") & ") "
            strSelectionFormula = strSelectionFormula & " AND {TimeEntry.TEDate} <=Date(" & Format(CDate(txtEndDate.Text.Trim), "yyyy,MM,dd") & ") )"
        End If

            ' The report file path is built under the configured reports folder, inside the
            ' Employee subfolder.
            strReportPath = Session("ReportsPath") & "\Employee" & "\" & "Employee Performance Tab.rpt"

            Call gp_PrintReportNET("PV", strReportPath, strSelectionFormula, intNumCopies, _
                                        astrParamNames, astrParamValues, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")

        Catch ex As Exception
            ' Any failure, including bad dates or report errors, goes to the shared exception
            ' handler instead of ending the request.
            Call gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' The two hidden fields are set on the client. When the multi-entry flag is "true" and the
    ''' confirmation is "false", the save is skipped entirely.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        If Me.hdnConfirmStatus.Value = "false" And Me.hdnFSDirectMulti.Value = "true" Then
            Exit Sub
        End If
        fp_SaveData()
    End Sub


    ''' <summary>
    ''' Uses txtEmpID.Enabled to tell an unsaved new record from one already inserted. After
    ''' fp_SaveRecord succeeds the box is disabled, so the next save goes to fp_Update instead of
    ''' inserting again.
    ''' </summary>
    Private Sub fp_Save()
        If txtEmpID.Enabled = True Then
            Session("txtEmpID") = txtEmpID.Text.Trim()
            If fp_SaveRecord() Then
                txtEmpID.Enabled = False
            End If
            ' New is re-enabled after a save attempt, subject to the add right.
            lnkNew.Enabled = CType(Session("AllowAddNew_Emp"), Boolean)
        Else
            fp_Update()
        End If
    End Sub
    ''' <summary>
    ''' Edit mode always updates. Any other mode, including "New", goes through fp_Save, which
    ''' decides between insert and update.
    ''' </summary>
    Private Sub fp_SaveData()
        If Session("EmpMode") = "Edit" Then
            Session("txtEmpID") = txtEmpID.Text.Trim()
            Call fp_GeneralUpdate()
            fp_HideShowControls()
            ' After an update the ID is locked and greyed, and Save follows the update right
            ' instead of the add right.
            txtEmpID.Enabled = False
            txtEmpID.BackColor = Color.LightGray
            lnkSave.Enabled = CType(Session("AllowUpdate_Emp"), Boolean)

        Else
            Session("txtEmpID") = txtEmpID.Text.Trim()
            Call fp_Save()
            fp_HideShowControls()
            If txtEmpID.Text.Trim <> "" AndAlso Not txtEmpID.Enabled Then
                txtEmpID.Enabled = False
            End If

            lnkNew.Enabled = CType(Session("AllowAddNew_Emp"), Boolean)
        End If


    End Sub


    '''---------------------------------------------------------------------------------------
    ''' <summary>
    ''' Updates the employee record in the database.
    ''' </summary>
    '''---------------------------------------------------------------------------------------
    Protected Sub fp_Update()
        ' Stores the trimmed ID in Session before the shared update routine runs, which writes the
        ' record.
        Session("txtEmpID") = txtEmpID.Text.Trim()
        Call fp_GeneralUpdate()
        txtEmpID.Enabled = False
        txtEmpID.BackColor = Color.LightGray

    End Sub
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The flts value tells the manager lookup list whether to apply the filter option the user
        ' checked.
        If chkFilters.Checked = True Then
            lstcmbEmpMgr.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=0&reqtextbxName=txtMangr&flts=True','divFullList','txtMangr');")
        Else
            lstcmbEmpMgr.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=0&reqtextbxName=txtMangr&flts=False','divFullList','txtMangr');")
        End If

        lnkPrint.Enabled = CType(Session("AllowToUse_Emp"), Boolean)
        ' Typing clears any text containing '[' and then asks EmpVen_Engine.aspx for matching
        ' managers. Turning off browser autocomplete stops its suggestions from covering this
        ' list.
        txtMangr.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','EmpManagerData',false)")
        txtMangr.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtMangr')")
        txtMangr.Attributes.Add("autocomplete", "off")

        ' Custom fields are rebuilt on every render so they reflect the current record.
        objCustomUIEmployee.CreateCustomList(False)
        objCustomUIEmployee.RenderCustomFields("")

        ' Disabled links still carry client onclick handlers, so these are removed to stop the
        ' scripts from running.
        If lnkTasks.Enabled = False Then
            lnkTasks.Attributes.Remove("onclick")
        End If
        If lnkClone.Enabled = False Then
            lnkClone.Attributes.Remove("onclick")
        End If
        ' Rate limits apply only when security is on, the user is not SUPERVISOR and the read-rate
        ' right is missing.
        If Session("AllowReadRate_Emp") = False AndAlso Session("gb_SecurityOn") = True AndAlso Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ' For a new record the rate panel stays reachable and the four rate fields stay
            ' editable so initial rates can be entered.
            If Session("EmpMode") = "New" Then
                btnEmpRate.Attributes.Add("onclick", "javascript: showRateAllowancePanel();document.getElementById('PanelToShow').value=2;return false;")
                txtEmpBR.Enabled = True
                txtEmpBROT.Enabled = True
                txtEmpCR.Enabled = True
                txtEmpCROT.Enabled = True
            Else
                If Session("AllowReadRate_Emp").ToString Then
                    btnEmpRate.Attributes.Add("onclick", "javascript: showRateAllowancePanel();document.getElementById('PanelToShow').value=2;return false;")
                Else
                    btnEmpRate.Attributes.Remove("onclick")
                    ' When rates cannot be opened, a startup script switches the client back to
                    ' the general panel and records panel 1.
                    Page.ClientScript.RegisterStartupScript(GetType(Employee_EmployeeView), "ShowGenTab", "<script language=Javascript>showGeneralPanel();document.getElementById('PanelToShow').value=1; </script>")
                End If
            End If
        End If
        ' In HOST mode these checks apply only to the owner account, which the session marks with
        ' "-1".
        If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
            If System.Web.HttpContext.Current.Session("IsOwner") = "-1" Then
                If Trim(Session("txtEmpID")) = Trim(Session("gs_UserID")) Then
                    'The owner user (trial/demo) should not change his own security role.
                    imgEditSecurity.Enabled = False
                    ddEmpSecurity.Enabled = False
                Else
                    imgEditSecurity.Enabled = True
                    ddEmpSecurity.Enabled = True
                End If
            End If
        End If

        ' Without the notes right the journal link loses its handler. Otherwise it opens the
        ' project journal in a popup, filtered to this employee (ViewBy=2), with the request's
        ' EmployeeID URL-encoded.
        If Session("AllowAcsessEmployeeNotes") = False AndAlso Session("gb_SecurityOn") = True AndAlso Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            lnkViewjournal.Attributes.Remove("onclick")
        Else
            lnkViewjournal.Attributes.Add("onClick", "javascript:var Nwnd=window.open('../Project/ProjectJournal.aspx?jEmployeeID=" & _
        Server.UrlEncode(Request.Params("EmployeeID")) & "&ViewBy=2','EmployeeJournal','status=0,top=50,left=50,toolbar=0,width=980,height=650,scrollbars=0,resizable=0');  Nwnd.focus(); return false;")
        End If
    End Sub

#End Region

End Class
