' Adjusts the time-entry page's controls just before they render, using the View By choice,
' session flags and view state. The selected view (0 employee, 1 project, 2 vendor, per the code's
' own comments) decides which of the two entity boxes holds the main entity, which labels show,
' and what query string each lookup list passes to the client-side GetFullList call. Later steps
' hide or reset fields, handle a cancel-all, sync the save and print links, and apply restrictions
' through EnableControlsDCAA, DisableControlsDCAA and DisableIfLinkedToAP. Because PreRender runs
' after the postback's event handlers, the settings made here take effect over theirs for this
' render.
#Region "Imports"
Imports System
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Math
Imports System.Web.Security
Imports System.Collections.Generic
Imports BQS.Accounting.Utility.Data
Imports System.Web.Script.Serialization
Imports BQSBusinessLayer
#End Region
Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page


    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim strEntityID As String

        Dim strPConECEntityID As String  'IT does not need a default value of "" to Compile.


        ' In project view the project-control flag is refreshed from the typed project before the
        ' rest of the method reads Session("UseProjectCtrl"); the match-by-name checkbox shows
        ' only in the employee and vendor views.
        If cmbViewBy.SelectedIndex = 1 Then
            If txtEmpProj.Text <> "" Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim(), CType(Session("cnGlobal"), OleDbConnection))
            End If
            chkMatchByName.Visible = False
        Else
            chkMatchByName.Visible = True
        End If

        'set Employee Project controls readonly based on logins 
        If Session("gs_UserID") <> "" AndAlso Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then


            ' The lock below applies only to a signed-in user other than SUPERVISOR, and only when
            ' giTERUDNUrTEs is False and gi_TEAllow_RUD_EmpMNGR is not True.
            If Session("giTERUDNUrTEs") = False Then
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                Else
                    ' Such a user is pinned to their own ID: in the first box for the employee and
                    ' vendor views, or in the second box for project view, and that box becomes
                    ' read-only while the other stays editable.
                    If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then ' Employee is selected 
                        txtEmpProj.Text = Session("gs_UserID") 'set first Employee Ctrl to signed in user id 
                        'Bug04227
                        If cmbViewBy.SelectedIndex = 0 And Session("gs_IsLoggedInUserVendor") = True Then
                            ' A vendor login in employee view, or a non-vendor login in vendor
                            ' view, gets an empty first box instead of its own ID, but the box
                            ' still becomes read-only.
                            txtEmpProj.Text = ""
                        ElseIf cmbViewBy.SelectedIndex = 2 And Session("gs_IsLoggedInUserVendor") = False Then
                            txtEmpProj.Text = ""
                        End If
                        txtEmpProj.ReadOnly = True
                        txtEmpProj2.ReadOnly = False

                    Else 'Project seleted
                        txtEmpProj2.Text = Session("gs_UserID")
                        txtEmpProj2.ReadOnly = True
                        txtEmpProj.ReadOnly = False
                    End If
                End If
            End If
            ' The Nothing check avoids comparing a missing session value to True; when project
            ' control is on, fp_txtEmpProjTextChange runs against txtEmpProj.
            If Not Session("UseProjectCtrl") Is Nothing Then
                If Session("UseProjectCtrl") = True Then 'If the project control is setup then disable typing 
                    fp_txtEmpProjTextChange(txtEmpProj)
                End If
            End If
        End If
        'get entity id 
        strEntityID = String.Empty
        strPConECEntityID = String.Empty
        ' strEntityID is the main entity and strPConECEntityID the other box; both go into every
        ' lookup URL as cEID and cPID, and strEntityID also drives the DCAA check below. Example:
        ' in project view with txtEmpProj "P100" and txtEmpProj2 "E7", cEID is E7 and cPID is
        ' P100.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            'Employee or Vendor
            strEntityID = txtEmpProj.Text
            strPConECEntityID = txtEmpProj2.Text

        Else ' project selected
            strEntityID = txtEmpProj2.Text
            strPConECEntityID = txtEmpProj.Text
        End If


        ' set the customer labels and text box attributes for toggle 
        If cmbViewBy.SelectedIndex = 0 Then 'BY EMPLOYEE
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0")
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            'Bug06118
            lblQEProjectHeader.Text = Session("gs_Project_CusLabels_0")
            ' Each query string carries ReqObj (the view index), the session permission flags, the
            ' URL-encoded entity IDs and the target box name. Boolean flags are concatenated in
            ' their string form, such as True or False. In employee view only the second list adds
            ' SkipEmployeeControl, and the first list's call passes a trailing true argument that
            ' the other views omit.
            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=1&ReqObj=0" & "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & HttpUtility.UrlEncode(strEntityID) & "&CRul=True" & "&cPID=" & HttpUtility.UrlEncode(strPConECEntityID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj" & "&flts=" & chkFilters.Checked & "&ProjMngr=" & Session("gi_TEAllow_RUD_ProjMgrOnly") & "','divFullList','txtEmpProj',true)")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:SwapListMatch(this);" & "GetFullList('frm=tc1&txtBx=2&ReqObj=0" & "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & HttpUtility.UrlEncode(strEntityID) & "&CRul=True" & "&cPID=" & HttpUtility.UrlEncode(strPConECEntityID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2" & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "&ProjMngr=" & Session("gi_TEAllow_RUD_ProjMgrOnly") & "','divFullList','txtEmpProj2',true)")
        ElseIf cmbViewBy.SelectedIndex = 1 Then 'BY PROJECT
            lblEmpProj.Text = Session("gs_Project_CusLabels_0")
            ' The second label joins both custom labels with a slash, because in project view the
            ' second box can hold an employee or a vendor.
            lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"
            'Bug06118
            lblQEProjectHeader.Text = Session("gs_Employee_CusLabels_0")
            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=1&ReqObj=1" & "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & HttpUtility.UrlEncode(strEntityID) & "&CRul=True" & "&cPID=" & HttpUtility.UrlEncode(strPConECEntityID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj" & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "&ProjMngr=" & Session("gi_TEAllow_RUD_ProjMgrOnly") & "','divFullList','txtEmpProj')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:SwapListMatch(this);" & "GetFullList('frm=tc1&txtBx=2&ReqObj=1" & "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & HttpUtility.UrlEncode(strEntityID) & "&CRul=True" & "&cPID=" & HttpUtility.UrlEncode(strPConECEntityID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2" & "&flts=" & chkFilters.Checked & "&ProjMngr=" & Session("gi_TEAllow_RUD_ProjMgrOnly") & "','divFullList','txtEmpProj2')")
        ElseIf cmbViewBy.SelectedIndex = 2 Then 'BY VENDOR
            lblEmpProj.Text = Session("VNDRCustonLabel")
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            'Bug06118
            lblQEProjectHeader.Text = Session("gs_Project_CusLabels_0")
            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=1&ReqObj=2" & "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & HttpUtility.UrlEncode(strEntityID) & "&CRul=True" & "&cPID=" & HttpUtility.UrlEncode(strPConECEntityID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj" & "&flts=" & chkFilters.Checked & "&ProjMngr=" & Session("gi_TEAllow_RUD_ProjMgrOnly") & "' ,'divFullList','txtEmpProj')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:SwapListMatch(this);" & "GetFullList('frm=tc1&txtBx=2&ReqObj=2" & "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & HttpUtility.UrlEncode(strEntityID) & "&CRul=True" & "&cPID=" & HttpUtility.UrlEncode(strPConECEntityID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2" & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "&ProjMngr=" & Session("gi_TEAllow_RUD_ProjMgrOnly") & "','divFullList','txtEmpProj2')")
        End If

        ' When the entry is linked to AP or a billed entry is selected, the second list loses its
        ' click handler, so no value can be picked from it.
        If Me.ViewState("TELinkedToAP") = True Or hdnisBilledSelected.Value = "True" Then
            lstcmbEmp2.Attributes.Remove("onclick")
        End If
        ' The activity list uses the current view index directly as ReqObj and adds
        ' PConEcSecurity; skipWarning is set before the list opens.
        lstActivity.Attributes.Add("onclick", "javascript:skipWarning=true;SwapListMatch(this);" & "GetFullList('frm=tc1&txtBx=3" & "&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & HttpUtility.UrlEncode(strEntityID) & "&CRul=True" & "&cPID=" & HttpUtility.UrlEncode(strPConECEntityID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtActivity" & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "&PConEcSecurity=" & Session("giTE_ApplyPConEC") & "','divFullList','txtActivity');")
        If Me.ViewState("TELinkedToAP") = True Or hdnisBilledSelected.Value = "True" Then
            lstActivity.Attributes.Remove("onclick")
        End If
        ' Both account lists use ReqObj=0 and flts=false whatever the view. The income list is
        ' blocked only for billed entries, and the expense list only for AP-linked entries.
        lstIncomeAccount.Attributes.Add("onclick", "javascript:SwapListMatch(this);" & "GetFullList('frm=tc1&txtBx=TEELIncomeExpenseAccountID" & "&ReqObj=0" & "&reqtextbxName=txtIncomeAccount" & "&flts=" & "false" & "&checkAccountDisplayType=true" & "','divFullList','txtIncomeAccount');")
        If hdnisBilledSelected.Value = "True" Then
            lstIncomeAccount.Attributes.Remove("onclick")
        End If

        lstExpenseAccount.Attributes.Add("onclick", "javascript:SwapListMatch(this);" & "GetFullList('frm=tc1&txtBx=TEELIncomeExpenseAccountID" & "&ReqObj=0" & "&reqtextbxName=txtExpenseAccount" & "&flts=" & "false" & "&checkAccountDisplayType=true" & "','divFullList','txtExpenseAccount');")
        If Me.ViewState("TELinkedToAP") = True Then
            lstExpenseAccount.Attributes.Remove("onclick")
        End If


        ' The class list passes two extra GetFullList arguments, hdnClassID and 1, beyond those
        ' the other lists use.
        lstClass.Attributes.Add("onclick", "javascript:SwapListMatch(this);" & "GetFullList('frm=tc1&txtBx=TEELClass" & "&ReqObj=0" & "&reqtextbxName=txtClass" & "&flts=" & "false" & "','divFullList','txtClass',false,'hdnClassID',1);")
        If Me.ViewState("TELinkedToAP") = True Or hdnisBilledSelected.Value = "True" Then
            lstClass.Attributes.Remove("onclick")
        End If

        'check if start stop time is required then show controls in new entry 
        If Session("SHOW_START_STOP") = True Then
            ddStartTime.Visible = True
            ddStopTime.Visible = True
            Label1.Visible = True
            Label2.Visible = True
        Else
            ' When hidden, these controls go through SetVisibilityCssStyle rather than the Visible
            ' property that the show branch sets.
            SetVisibilityCssStyle(ddStartTime, False)
            SetVisibilityCssStyle(ddStopTime, False)
            SetVisibilityCssStyle(Label1, False)
            SetVisibilityCssStyle(Label2, False)
        End If
        'Hide the Hours value on click Add/Save
        If Session("ShowAHrs") = False Then
            ' Each hours box toggles through SetVisibilityCssStyle, while its label toggles
            ' through Visible.
            SetVisibilityCssStyle(txtaHours, False)
            lblaHours.Visible = False
        Else
            SetVisibilityCssStyle(txtaHours, True)
            lblaHours.Visible = True
        End If
        If Session("ShowBHrs") = False Then
            SetVisibilityCssStyle(txtTEHours, False)
            lblTEHours.Visible = False
        Else
            SetVisibilityCssStyle(txtTEHours, True)
            lblTEHours.Visible = True
        End If

        ' check if cancel clicked 

        If Not _RequestingControl Is Nothing Then
            ' The requesting control's ID is compared in upper case, so either the cancel-all
            ' button or the cancel-all link matches. Either one returns the page to new-entry mode
            ' by clearing the entry ID and the entry fields.
            If _RequestingControl.ID.ToString.ToUpper = "CMDCANCELALL" Or _RequestingControl.ID.ToString.ToUpper = "LNKCANCELALL" Then

                'reset start and stop time boxes 
                SetVisibilityCssStyle(Label1, False)
                SetVisibilityCssStyle(Label2, False)


                Session("NewEntry") = True
                txtQETEID.Value = String.Empty
                ' In every view the first box is kept and the second box is cleared; only the
                ' employee and vendor views also clear the project name.
                If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then ' employee selected 
                    txtProjectName.Text = String.Empty
                    txtEmpProj2.Text = String.Empty
                Else 'project selected 
                    txtEmpProj2.Text = String.Empty
                End If
                txtTEBillRate.Text = String.Empty
                txtTECostRate.Text = String.Empty
                txtTEDescription.Text = String.Empty
                txtTEMemo.Text = String.Empty
                txtTETax1.Text = String.Empty
                txtTETax2.Text = String.Empty
                txtTETax3.Text = String.Empty
                txtActivity.Text = String.Empty


            End If
        End If

        ' disable the save button in reside wts 

        If Me.lnkUpdate.Enabled = False Then
            ' A disabled save or update link is hidden rather than shown greyed out.
            Me.lnkUpdate.Visible = False
        Else
            Me.lnkUpdate.Visible = True
        End If
        If Me.lnkSave.Enabled = False Then
            Me.lnkSave.Visible = False
        Else
            Me.lnkSave.Visible = True
        End If

        'Bug6549
        objCustomUITimeEntry.CreateCustomList(False)
        objCustomUITimeEntry.RenderCustomFields("")

        ' match the print ctrl enabled property to the Print link buttons 
        lnkPrintSV1.Enabled = lnkPrint.Enabled
        lnkPrintSV2.Enabled = lnkPrint.Enabled
        lnkPrintSV3.Enabled = lnkPrint.Enabled
        lnkPrintSV4.Enabled = lnkPrint.Enabled
        lnkPrintSV5.Enabled = lnkPrint.Enabled
        lnkPrintSV6.Enabled = lnkPrint.Enabled
        lnkPrintSV7.Enabled = lnkPrint.Enabled
        lnkPrintSV8.Enabled = lnkPrint.Enabled
        lnkPrintSV9.Enabled = lnkPrint.Enabled
        lnkPrintSV10.Enabled = lnkPrint.Enabled

        ' Under DCAA compliance or self-editing-only mode, editing stays open only when the main
        ' entity is the signed-in user, or in project view when no entity is chosen. Example: user
        ' "JS" in employee view with strEntityID "AB" disables the controls and hides grid column
        ' 19. In project view, a non-empty entity that differs from the user reaches the final
        ' Else and is also disabled.
        If Me.ViewState("DCAA_Compliant") = True OrElse Session("giTE_SelfEditingOnly") = True Then
            If Session("gs_UserID") = strEntityID AndAlso strEntityID <> "" Then
                EnableControlsDCAA()
            ElseIf (cmbViewBy.SelectedIndex <> 1) AndAlso (strEntityID <> "") AndAlso (Session("gs_UserID") <> strEntityID) Then
                DisableControlsDCAA()
                If gridTE.Visible Then
                    gridTE.Columns(19).Visible = False
                End If
            Else
                If cmbViewBy.SelectedIndex = 1 AndAlso strEntityID = "" Then
                    EnableControlsDCAA()
                Else
                    DisableControlsDCAA()
                End If
            End If
        End If

        ' The AP-linked restriction runs after the DCAA step, so EnableControlsDCAA cannot undo it
        ' for the quick-entry fields.
        If Not Me.ViewState("TELinkedToAP") Is Nothing Then
            If Me.ViewState("TELinkedToAP") = True Then
                DisableIfLinkedToAP()
            End If
        End If

        If LnkPasteSpecial.Enabled = False Then
            LnkPasteSpecial.Attributes.Remove("Onclick")
        Else
            ' The popup URL carries the filters flag, the view index and the first box's ID. That
            ' ID is URL-encoded and then JavaScript-string-encoded because it sits inside a quoted
            ' script string, and return false stops the link from posting back.
            LnkPasteSpecial.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/Pastespecial.aspx?flts=" & chkFilters.Checked & "&viewby=" & cmbViewBy.SelectedIndex & "&CurEmpID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(txtEmpProj.Text)) & "','PastespecialDailogue','status=0,top=20,left=70,toolbar=0,width=630,height=400,scrollbars=1,resizable=0');Nwnd.focus();return false;") 'Bug #4021

        End If

    End Sub
    ''' <summary>
    ''' Only restricts controls: it disables the OT checkbox and makes the quick-entry entity,
    ''' activity and hours boxes read-only, and nothing here re-enables them.
    ''' </summary>
    Protected Sub DisableIfLinkedToAP()
        chkOT.Enabled = False
        txtQEEmpProj.ReadOnly = True
        txtQEActivity.ReadOnly = True
        txtQEAHrs.ReadOnly = True
    End Sub
    ''' <summary>
    ''' Re-opens the main panel, the attachment link and the timestamp memo, and shows grid column
    ''' 19 only when the grid is visible.
    ''' </summary>
    Protected Sub EnableControlsDCAA()
        pnlMain.Enabled = True
        lnkAttachFiles.Enabled = True
        memoTimeStamp.Disabled = False
        If gridTE.Visible Then
            gridTE.Columns(19).Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Closes the panel and the delete link but keeps attachments enabled, and gives the lookup
    ''' lists a click handler that returns false; this includes lstClassification, which the
    ''' pre-render code does not otherwise set.
    ''' </summary>
    Protected Sub DisableControlsDCAA()

        lnkDelete.Enabled = False
        lnkAttachFiles.Enabled = True 'Bug7368
        memoTimeStamp.Disabled = True
        lstcmbEmp2.Attributes.Add("onclick", "javascript:return false;")
        lstActivity.Attributes.Add("onclick", "javascript:return false;")
        lstClassification.Attributes.Add("onclick", "javascript:return false;")
        lstClass.Attributes.Add("onclick", "javascript:return false;")
        pnlMain.Enabled = False
    End Sub
End Class
