' Attaches client-side JavaScript behaviour to the project edit page's controls and handles its
' close, new and cancel actions. fp_ControlAttributes adds onclick, onblur, onfocus and keypress
' handlers, and gates the tab, task, clone and phase-creation links on Session permission flags, a
' security check and the project level. The close and new handlers update Session keys such as
' ProjectID and ProjectMode before redirecting, so the next page load reads that state.
' fp_CancelCP puts the page back into a neutral state: tabs shown, clone disabled, highlighted
' fields and placeholder summary labels.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing

Partial Public Class Project_ProjectEdit
    Inherits BasePage

#Region " Dataset Associated With Project Datagrid "
    ''' <summary>
    ''' Page-level table; fp_NavigateToHome sets it to Nothing.
    ''' </summary>
    Dim dt As DataTable
    ''' <summary>
    ''' Compared with 4 in fp_ControlAttributes together with the ProjectLevel query parameter. An
    ''' Integer field starts at 0, so unless it is set earlier, the below-4 branch applies.
    ''' </summary>
    Dim fs_projectLevel As Integer
#End Region

    ' The following fix is necessary to overcome the conflict between the declarations
    ' ins "Designer" section and Declatations required for Skin trigger reference.
    '*********************************************

    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkTasks As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' These tab "buttons" are Panels, so their onclick attribute lands on the rendered element.
    ''' Each script ends with return false to stop any default action.
    ''' </summary>
    Protected WithEvents btnGeneral As System.Web.UI.WebControls.Panel
    Protected WithEvents btnBilling As System.Web.UI.WebControls.Panel
    Protected WithEvents btnOptions As System.Web.UI.WebControls.Panel
    Protected WithEvents btnDefaults As System.Web.UI.WebControls.Panel
    Protected WithEvents btnTemplates As System.Web.UI.WebControls.Panel
    Protected WithEvents btnAccount As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlGeneralTab As System.Web.UI.WebControls.Panel
    Protected WithEvents txtMangr As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtClientAjax As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtStreet2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPhase As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmbContractType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbStatus As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtContractAmt As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Declared as a TextBox. The General tab script tests whether an element with id lblID exists
    ''' and uses that to choose whether txtName or txtCode receives focus.
    ''' </summary>
    Protected WithEvents lblID As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCountry As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCity As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtZip As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMemo As System.Web.UI.WebControls.TextBox

    '*********************************************

    Private Sub fp_ControlAttributes()
        ' Sets attributes to the controls
        btnGeneral.Attributes.Add("onclick", "javascript: if(document.getElementById('lblID') != null)showPanel('pnlGeneralTab', 'btnGeneral', 'txtName');else showPanel('pnlGeneralTab', 'btnGeneral', 'txtCode');setTextValue('1');return false;")

        ' Without the permission flag, the onclick is removed, so clicking the tab runs no client
        ' script. The number passed to setTextValue identifies the tab: 2 billing, 3 account, 4
        ' options, 5 templates, 7 defaults, 1 general.
        If Session("AllowSetBillingInfo_Proj") = True Then

            btnBilling.Attributes.Add("onclick", "javascript: showPanel('pnlBillingTab','btnBilling','mskRecurring');setTextValue('2');return false;")
        Else
            btnBilling.Attributes.Remove("onclick")
        End If
        If Session("AccessToAccTab_Proj") = True Then
            btnAccount.Attributes.Add("onclick", "javascript: showPanel('pnlAccountTab','btnAccount');setTextValue('3');return false;")
        Else
            btnAccount.Attributes.Remove("onclick")
        End If
        If Session("AccessToDetailTab_Proj") = True Then
            btnOptions.Attributes.Add("onclick", "javascript: showPanel('pnlOptionTab','btnOptions','txtProjPhase');setTextValue('4');return false;")
        Else
            btnOptions.Attributes.Remove("onclick")
        End If
        btnTemplates.Attributes.Add("onclick", "javascript: showPanel('pnlTemplates','btnTemplates');setTextValue('5');return false;")
        btnDefaults.Attributes.Add("onclick", "javascript: showPanel('pnlDefaults','btnDefaults');setTextValue('7');return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Project_Details.htm',false); return false;")
        ' Full-control access to to-do tasks opens TasksNew in a popup, passing the Projects entry
        ' type and the URL-encoded current ProjectID. Without that access, the link shows an alert
        ' instead.
        If mdlGProc.gf_GetSingleSecuritySetting(SecurityModuleID.ToDoTasks, AccessLevel.AccessFullControl) = True Then
            lnkTasks.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../ToDo/TasksNew.aspx?EntryType=" & mdlGProc.enTables.Projects & "&pLinkedrecordID=" & Server.UrlEncode(Session("ProjectID")) & "&pCalledFrom=Project','TasksNew','status=0,top=50,left=212,toolbar=0,height=650,scrollbars=0,resizable=0, width=825'); Nwnd.focus();  return false;")

        Else
            lnkTasks.Attributes.Add("onclick", "JavaScript:BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','You need a higher level of permissions to access this feature.'); return false;")
        End If
        If Session("AllowAddNew_Proj") = True Then
            ' Adding the same attribute key again replaces its value, so the 530 by 530 popup is
            ' the one that renders.
            lnkClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/ProjectClone.aspx','ProjectClone','status=0,top=300,left=200,toolbar=0,height=550,scrollbars=0,resizable=0, width=550');Nwnd.focus();return false;")
            lnkClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/ProjectClone.aspx','ProjectClone','status=0,top=300,left=200,toolbar=0,height=530,scrollbars=0,resizable=0, width=530');Nwnd.focus();return false;")

        ElseIf Session("AllowAddNew_Proj") = False Then
            lnkClone.Attributes.Remove("onclick")
        End If
        'CR#31
        Session("Pro_Zip") = gf_chkMask("Project", "Zip")
        ' If no mask could be applied for the project zip field, the keypress filter checkPhoneFax
        ' is attached instead. The mask value is stored in Session("Pro_Zip") before use.
        If Not gf_SetMaskAttributes(txtZip, Session("Pro_Zip")) Then
            txtZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        txtProjectSettelementAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtProjectSettelementAmt.Attributes.Add("onblur", "javascript:SettelementAmt();")
        ' Changing the contract type sets the client flag skipWarning. The txtName blur script
        ' below sets the same flag after cleaning the text, using a comma expression.
        cmbContractType.Attributes.Add("onchange", "javascript:skipWarning=true;")

        txtContractAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtLaborAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtExpAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtLaborAmt.Attributes.Add("onblur", "javascript:laborAmt();")
        txtExpAmt.Attributes.Add("onblur", "javascript:expenseAmt();")
        ' Code and phase get both a keypress filter and a blur cleaner. CleanString on blur also
        ' covers text that arrives without keypresses, such as pasted text.
        txtCode.Attributes.Add("onblur", "javascript:CleanString(this);")
        txtCode.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event);")
        txtPhase.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtPhase.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtName.Attributes.Add("onblur", "javascript:CleanString(this),skipWarning=true;")
        txtStreet.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtStreet2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCity.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtState.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCountry.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther1.Attributes.Add("onblur", "javascript:CleanString(this); ")
        txtOther2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther3.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther4.Attributes.Add("onblur", "javascript:CleanString(this)")
        ' The memo uses its own cleaner, CleanStringMemoNotes, not CleanString.
        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtProfileCode.Attributes.Add("onblur", "javascript:CleanString(this)")

        ' The rate and amount fields share one pattern: Focused(this) on focus and an edit handler
        ' on blur. RatesEdited receives the control's id as a string, so each id here must match
        ' the rendered id.
        mskRetainerAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        mskRetainerAmt.Attributes.Add("onblur", "javascript:ValidRetainer(this)")
        mskRecurring.Attributes.Add("onfocus", "javascript:Focused(this)")
        mskRecurring.Attributes.Add("onblur", "javascript:RatesEdited('mskRecurring')")
        ' Maximum retainage and minimum retainer are rounded on blur to the global number of
        ' decimals for amounts.
        txtRetainageMaxAmt.Attributes.Add("onblur", "javascript:EnforceNumberOfGlobalDecimals(this,'Amount',true);")
        txtMinRetainer.Attributes.Add("onblur", "javascript:EnforceNumberOfGlobalDecimals(this,'Amount',true);")

        txtInterestDays.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtInterestDays.Attributes.Add("onblur", "javascript:RatesEdited('txtInterestDays')")
        txtInterestMonthly.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtInterestMonthly.Attributes.Add("onblur", "javascript:RatesEdited('txtInterestMonthly')")
        MainServiceTax.Attributes.Add("onfocus", "javascript:Focused(this)")
        MainServiceTax.Attributes.Add("onblur", "javascript:RatesEdited('MainServiceTax')")
        MainExpenseTax.Attributes.Add("onfocus", "javascript:Focused(this)")
        MainExpenseTax.Attributes.Add("onblur", "javascript:RatesEdited('MainExpenseTax')")
        txtPhasePercent.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtPhasePercent.Attributes.Add("onblur", "javascript:RatesEdited('txtPhasePercent')")

        txtPhaseDescription.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtOther5.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther6.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther7.Attributes.Add("onblur", "javascript:CleanString(this)")
        ' Last invoice number is filtered on keyup rather than keypress.
        txtLastInvNo.Attributes.Add("onKeyup", "javascript:NoOnly(this)")

        txtProjPercentComplete.Attributes.Add("onblur", "javascript:RatesEdited('txtProjPercentComplete');")


        ' These dropdowns show a tooltip built by gf_SetDDLToolTip on mouseover.
        cmbBudget.Attributes.Add("onmouseover", "javascript:gf_SetDDLToolTip(this)")
        ddlEstimate.Attributes.Add("onmouseover", "javascript:gf_SetDDLToolTip(this)")
        cmbDFS2.Attributes.Add("onmouseover", "javascript:gf_SetDDLToolTip(this)")
        cmbFS2.Attributes.Add("onmouseover", "javascript:gf_SetDDLToolTip(this)")
        cmbFSExp2.Attributes.Add("onmouseover", "javascript:gf_SetDDLToolTip(this)")
        ddlTriggerType.Attributes.Add("onmouseover", "javascript:gf_SetDDLToolTip(this)")

        ' The timestamp button inserts the current time into txtMemo, formatted with the session's
        ' ShortDateTimePattern.
        memoTimeStamp.Attributes.Add("onclick", "javascript:insertTimeStamp('" & "txtMemo" & "','" & Session("ShortDateTimePattern") & "');")
        ' Or rather than OrElse, so both sides are always evaluated. An empty ProjectLevel
        ' compares equal to Nothing and is skipped. For example, ProjectLevel=4 takes this branch;
        ' ProjectLevel=2 takes the next one; no parameter with fs_projectLevel 0 also takes the
        ' next one; ProjectLevel=5 with fs_projectLevel 5 takes neither, and the phase controls
        ' keep their current state.
        If (Request.Params("ProjectLevel") <> Nothing AndAlso Request.Params("ProjectLevel") = "4") Or fs_projectLevel = 4 Then
            ' At level 4, phase creation is replaced by an alert, and the phase checkbox, phase
            ' text and project list are disabled. The list's href is also removed.
            btnCreatePhase.Attributes.Remove("onclick")
            btnCreatePhase.Attributes.Add("onclick", "javascript:BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','Creating Phase for this project is not allowed.');return false;")
            chkProjectIsPhase.Enabled = False
            txtProjPhase.Enabled = False
            lstProject.Enabled = False
            lstProject.Attributes.Remove("href")

        ElseIf (Request.Params("ProjectLevel") <> Nothing AndAlso CInt(Request.Params("ProjectLevel")) < 4) Or fs_projectLevel < 4 Then
            ' The onclick is cleared first and then re-added only with the add-new permission.
            ' Without that permission, the button is left with no client handler.
            btnCreatePhase.Attributes.Remove("onclick")
            If Session("AllowAddNew_Proj") = True Then
                btnCreatePhase.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/frmProjectPhase.aspx','ProjectPhase','status=0,top=230,left=250,toolbar=0,scrollbars=0,resizable=0,width=661,Height=500'); Nwnd.focus();return false;")
            End If

            chkProjectIsPhase.Enabled = True
            txtProjPhase.Enabled = True
            lstProject.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Clears the current project's Session keys and returns to the project list, passing the saved
    ''' page number, status text and a row index one below the stored value. For example, a stored 5
    ''' sends rowIndex=4, and an empty value gives CInt 0, so -1 is sent.
    ''' </summary>
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Session("ProjectID") = ""
        Session("ProjectName") = ""
        Session("ViewBYAssign") = "" 'reset view by assignment  session.
        Session("TempTableProjectID") = Nothing
        Response.Redirect("Project.aspx" & "?CurrentPageNo=" & ViewState("CurrentPageNo") & "&rowIndex=" & (CInt(ViewState("RowIndexForSelection")) - 1) & "&Status=" & cmbStatus.SelectedItem.Text.Trim)
    End Sub

    ''' <summary>
    ''' On Error Resume Next lets every remaining step run even if an earlier one throws. The script
    ''' block is registered under a fixed type and key, so within one request it is emitted only
    ''' once.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        ' Used to return to the login page(home page)
        On Error Resume Next
        dt = Nothing
        Page.Title = "Project"
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    ''' <summary>
    ''' Shows all four main tabs again, disables cloning and removes its click script. It also sets
    ''' lnkNew's enabled state from the add-new permission before resetting the control data and
    ''' clearing ProjectMode.
    ''' </summary>
    Public Sub fp_CancelCP()

        btnGeneral.Visible = True
        btnBilling.Visible = True
        btnAccount.Visible = True
        btnOptions.Visible = True
        lnkClone.Enabled = False
        lnkClone.Attributes.Remove("onclick")
        lnkNew.Enabled = Session("AllowAddNew_Proj")

        fp_ProcessControlData(True, False, "")
        Session("ProjectMode") = ""

        ' The key identifying fields are given a light yellow background.
        txtCode.BackColor = Color.LightYellow
        txtPhase.BackColor = Color.LightYellow
        txtClientAjax.BackColor = Color.LightYellow
        txtMangr.BackColor = Color.LightYellow
        txtName.BackColor = Color.LightYellow
        ' The summary labels show the text "Refresh" instead of holding previously computed
        ' totals.
        lblNetLaborCost.Text = "Refresh"
        lblExtraLaborCost.Text = "Refresh"
        lblTotLbrCostAmt.Text = "Refresh"
        lblNetLaborBillAmt.Text = "Refresh"
        lblExtraLaborAmt.Text = "Refresh"
        lblTotLbrBillAmt.Text = "Refresh"
        lblNonReimbExpCost.Text = "Refresh"
        lblReimbExpCost.Text = "Refresh"
        lblTotExpCostAmt.Text = "Refresh"

        lblTotalCost.Text = "Refresh"
        lblTotExpBillAmt.Text = "Refresh"
        lblTotAmtBillable.Text = "Refresh"
        lblTotAmtBilled.Text = "Refresh"
        LblTotalAHours.Text = "Refresh"
        LblTotalBHours.Text = "Refresh"
        lblTotAmtPaid.Text = "Refresh"
        lblRetainerPaid.Text = "Refresh"
        lblTotalAmtOwed.Text = "Refresh"
        lblCliRetainerAvl.Text = "Refresh"
        lblProjRetainerAvl.Text = "Refresh"
        lblRetUsed.Text = "Refresh"
        lblEarnedValue.Text = "Refresh"
        lblEarnedValuePercent.Text = "Refresh"
        lblServiceAmtBilledToDt.Text = "Refresh"
        lblExpenseAmtBilledToDt.Text = "Refresh"
        lblBillAmt.Text = "Refresh"
        lblGrossBilled.Text = "Refresh"
        lblServicesUnBilled.Text = "Refresh"
        lblExtraServicesUnBilled.Text = "Refresh"
        lblTotalServicesUnBilled.Text = "Refresh"
        lblExpUnBilled.Text = "Refresh"
        lblExtraExpUnBilled.Text = "Refresh"
        lblTotalExpUnBilled.Text = "Refresh"
        lblTotalUnBilled.Text = "Refresh"
        ' Sets txtpnl to 1, the same number the General tab passes to setTextValue.
        txtpnl.Text = 1
        ' Removes any onchange script from the contract amount.
        txtContractAmt.Attributes.Remove("onchange")
    End Sub


    ''' <summary>
    ''' Session carries the New mode across the redirect. The ViewState copy and
    ''' fp_EnableDisableControls apply only to this request, because Response.Redirect starts a
    ''' fresh page load.
    ''' </summary>
    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        Session("ProjectMode") = "New"
        ViewState("ProjectOPMode") = Session("ProjectMode")
        fp_EnableDisableControls()
        Response.Redirect("ProjectEdit.aspx")

    End Sub
End Class
