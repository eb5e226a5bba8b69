' Prepares the project edit page for display: it resets the form for entering a new project, and
' on every pre-render it wires client-side script onto controls, restores keyboard focus and
' shows, hides or enables controls by session permission, global setting and phase status. Session
' values are the shared state: cnGlobal supplies the database connection, permission flags gate
' links, and ProjectMode is written by fp_ClickNew and lnkHelp_Click and read in pre-render to
' pick the focused field. The two fields must be ready before Page_PreRender runs, because it
' branches on the phase flag and calls the custom-field object without a null check. fp_IsPhase
' and fp_HasPhases answer phase questions by counting rows in the Project table for the requested
' ProjectID.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports BQTimeLock2015Netx64
Partial Public Class Project_ProjectEdit
    Inherits BasePage

    ''' <summary>
    ''' Custom-field handler for the project; Page_PreRender calls CreateCustomList(False) and
    ''' RenderCustomFields("") on it every time, so it must be assigned by then.
    ''' </summary>
    Private objCustomUIProject As clsCustomFields
    ''' <summary>
    ''' True when the current project has child phases; pre-render then attaches handlers that
    ''' propagate address, interest, status and invoice-number changes to the phases. It stays False
    ''' unless set elsewhere in the class.
    ''' </summary>
    Private fb_HasProjectPhases As Boolean

#Region "New Project Creation"

    ''' <summary>
    ''' Puts the form into new-project entry by cancelling the current state, showing the code and
    ''' phase inputs, hiding existing-project labels and loading per-project defaults from global
    ''' settings.
    ''' </summary>
    Private Sub fp_ClickNew()
        fp_CancelCP()
        ' Light yellow marks code, phase, client, manager and name as the inputs to fill for a new
        ' project.
        txtCode.BackColor = Drawing.Color.LightYellow
        txtPhase.BackColor = Drawing.Color.LightYellow
        txtClientAjax.BackColor = Drawing.Color.LightYellow
        txtMangr.BackColor = Drawing.Color.LightYellow
        txtName.BackColor = Drawing.Color.LightYellow
        ' No project is selected yet, so the labels showing an existing project's identity are
        ' hidden.
        lblSelectedProject.Visible = False
        lblID.Visible = False
        lblProject.Visible = False
        btnCreatePhase.Visible = False

        lblProjCode.Visible = True
        txtPhase.Visible = True
        lblProjPhase.Visible = True
        txtCode.Visible = True
        ' ProjectMode is read here before it is overwritten with "New" below, so the attach-files
        ' link shows only if the form was in Edit mode before this call.
        If Session("ProjectMode") = "Edit" Then
            lnkAttachFiles.Visible = True
        Else
            lnkAttachFiles.Visible = False
        End If

        ' The session value is assigned straight to Enabled, so Save works only when add-new
        ' permission for projects is granted and the value converts to Boolean.
        lnkSave.Enabled = Session("AllowAddNew_Proj")
        fp_ProcessControlData(True, False, "")
        Session("ProjectMode") = "New"
        txtCode.Enabled = True
        txtCode.Focus()
        lnkProjHistory.Enabled = Session("Show_Proj_History")
        ' Both branches leave the button enabled only when the permission is True; any other value
        ' disables it.
        If Session("AllowAddNew_ClientProjScreen") = True Then
            cmdAddNewClient.Enabled = Session("AllowAddNew_ClientProjScreen")
        Else
            cmdAddNewClient.Enabled = False
        End If

        ' Defaults come from global settings with "0" as fallback, so a missing setting leaves the
        ' box unchecked; CBool needs the stored value to be numeric or "True"/"False".
        chkMSTExcServiceTax.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MSTEXCLUDESERVICETAX", "0", False, ""))
        chkMETExcExpenseTax.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "METEXCLUDEEXPENSESTAX", "0", False, ""))
        chkACRateSwitch.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_USE_RATES_IN_ACTIVITY_CODES", "0", False, ""))

        ' New projects show the editable contract amount box and hide the alternate one.
        txtContractAmt.Visible = True
        txtContAmtHide.Visible = False

        ' Attachment-linking defaults come from billing-review settings with the same "0"
        ' fallback.
        chkTElnkInv.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_LINK_TEATTACHMENTS", "0", False, ""))
        chkELlnkInv.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_LINK_ELATTACHMENTS", "0", False, ""))

    End Sub

#End Region

#Region " Page Events "

    ''' <summary>
    ''' Clearing ProjectMode means the pre-render focus branch for value 2 focuses nothing, and
    ''' fp_ClickNew no longer sees Edit mode.
    ''' </summary>
    Private Sub lnkHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
        Session("ProjectMode") = ""
    End Sub

    ''' <summary>
    ''' Runs on every request after event handlers, so the script wiring and visibility chosen here
    ''' reflect the mode, permissions and phase flag as they stand after any postback.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Template browse buttons pass their target textbox id to openInvoiceTemplate; the
        ' statement browser instead opens the folder list directly, limited to rpt files under
        ' Reports.
        cmdBrowseInv.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtInvFile');")
        cmdBrowseJoint.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtJointFile');")
        cmdBrowseStat.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../FolderList.aspx?frm=Statements&txtBox=txtStatFile&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseMI.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtMIFile');")

        ' The filter checkbox only changes the flts flag passed to the pop-up and inline pick
        ' lists for client and manager; both branches are otherwise identical.
        If chkFilters.Checked = True Then
            lnklistClient.Attributes.Add("href", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=&reqtextbxName=txtClientAjax&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            imgLstClient.Attributes.Add("onClick", "javascript:GetFullList('txtBx=5&ReqObj=&reqtextbxName=txtClientAjax&flts=True','divFullList','txtClientAjax');")

            listlinkMgr.Attributes.Add("href", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtMangr&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            imgList.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtMangr&flts=True','divFullList','txtMangr'); ")
        Else
            lnklistClient.Attributes.Add("href", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=&reqtextbxName=txtClientAjax&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            imgLstClient.Attributes.Add("onClick", "javascript:GetFullList('txtBx=5&ReqObj=&reqtextbxName=txtClientAjax&flts=false','divFullList','txtClientAjax');")

            listlinkMgr.Attributes.Add("href", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtMangr&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            imgList.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtMangr&flts=false','divFullList','txtMangr'); ")
        End If
        ' Typing in the manager box clears it if it contains '[', queries Proj_Engine for
        ' ManagerData, sets skipWarning and stores 4 in hdnSetFocus so focus moves to contract
        ' type after a postback.
        txtMangr.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','ManagerData',false);skipWarning=true;document.getElementById('hdnSetFocus').value =4;")
        txtMangr.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtMangr');document.getElementById('cmbContractType').focus();")
        txtMangr.Attributes.Add("autocomplete", "off")

        ' Client lookup works like the manager one but stores 3, so focus moves to the manager box
        ' next.
        txtClientAjax.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','ClientData',true);skipWarning=true;document.getElementById('hdnSetFocus').value =3;")
        txtClientAjax.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtClientAjax')")
        txtClientAjax.Attributes.Add("autocomplete", "off")
        ' The client value on entry is saved in hdnOldClient so trackProjectchange can compare it
        ' against the new value.
        txtClientAjax.Attributes.Add("onfocus", "javascript:document.getElementById('hdnOldClient').value =document.getElementById('txtClientAjax').value;")
        txtClientAjax.Attributes.Add("onchange", "javascript:trackProjectchange('Client')")

        txtProjPhase.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','ProjPhaseData',true);")
        txtProjPhase.Attributes.Add("autocomplete", "off")
        txtProjPhase.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjPhase');")
        ' The phase pick list carries the session skip-employee flag in its query string.
        lstProject.Attributes.Add("href", "javascript:GetFullList('txtBx=17&ReqObj=&reqtextbxName=txtProjPhase&flts=False&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "','divFullList','txtProjPhase');")

        'add new client
        cmdAddNewClient.Attributes.Add("onclick", "javascript:skipWarning=true;var Nwnd= window.open('../Project/ProjectAddNewClient.aspx','ProjectAddNewClient','status=0,top=300,left=200,toolbar=0,height=450,scrollbars=0,resizable=1, width=450');Nwnd.focus();return false;")

        '---billing schedule
        imgBillingSchedule.Attributes.Add("onclick", "javascript:skipWaring=true;var Nwnd=window.open('../Billing/BillingSchedule.aspx?FromProjects=true&ProjectID=" & Server.UrlEncode(Request.Params("ProjectID")) & "','BillingScheduleLink','status=0,top=220,left=180,toolbar=0,height=670,scrollbars=0,resizable=0, width=950');Nwnd.focus();return false;")

        ' The history link opens ProjectHistory with the trimmed ID and name URL-encoded; without
        ' permission the handler is also removed so an onclick added on an earlier render cannot
        ' fire.
        If Session("Show_Proj_History") = True Then
            lnkProjHistory.Enabled = True
            lnkProjHistory.Attributes.Add("onclick", "javascript:openProjectHistory('ProjectHistory.aspx?ProjectHistoryID=" & Server.UrlEncode(lblID.Text.Trim) & "&ProjectName=" & Server.UrlEncode(txtName.Text.Trim) & "');return false;")
        Else
            lnkProjHistory.Enabled = False
            lnkProjHistory.Attributes.Remove("onclick")
        End If

        ' The setting is read for the current user; only the exact string "0" hides the assign
        ' link, and any other value makes it navigate to ProjectControl.
        If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_PROJECT_ASSIGN_TAB", "0", True, Session("gs_UserID")) = "0" Then
            lnkAssign.Attributes.Remove("onclick")
            lnkAssign.Visible = False
        Else
            lnkAssign.Attributes.Add("onclick", "Javascript:window.location='../Project/ProjectControl.aspx?pSViewBY=pPC&pReturnFrom=pProject';return false;")
        End If
        ' Numeric keystroke checks; the retainage box passes its own name instead of this.
        txtRetainage.Attributes.Add("onkeyup", "javascript:IsNumeric2(txtRetainage)")
        txtRetainageMaxAmt.Attributes.Add("onkeyup", "javascript:IsNumeric2(this)")
        txtFixedFee.Attributes.Add("onkeyup", "javascript:IsNumeric2(this)")
        ' On leaving fixed fee, RatesEdited formats it using the rate decimal-place count.
        txtFixedFee.Attributes.Add("onblur", "javascript:RatesEdited('txtFixedFee','" & gs_DecimalPlacesForRates & "');")
        txtFixedFeePercentage.Attributes.Add("onkeyup", "javascript:IsNumeric2(this)")
        ' With phases, each address and interest field asks whether the change applies to all
        ' phases, passing chkProAddrsss a per-field index: 0 to 5 for address parts, 11 and 12 for
        ' interest.
        If fb_HasProjectPhases Then

            txtStreet.Attributes.Add("onchange", "javascript:return chkProAddrsss(this,0,'Would you like to change in Address to be applied to all the phases of this project?'); ")
            txtStreet2.Attributes.Add("onchange", "javascript:return chkProAddrsss(this,1,'Would you like to change in Address to be applied to all the phases of this project?')")
            txtCity.Attributes.Add("onchange", "javascript:return chkProAddrsss(this,2,'Would you like to change in Address to be applied to all the phases of this project?')")
            txtState.Attributes.Add("onchange", "javascript:return chkProAddrsss(this,3,'Would you like to change in Address to be applied to all the phases of this project?')")
            txtZip.Attributes.Add("onchange", "javascript:return chkProAddrsss(this,4,'Would you like to change in Address to be applied to all the phases of this project?')")
            txtCountry.Attributes.Add("onchange", "javascript:return chkProAddrsss(this,5,'Would you like to change in Address to be applied to all the phases of this project?')")

            txtInterestMonthly.Attributes.Add("onchange", "javascript:return chkProAddrsss(this,11,'Would you like to change in Interest rate to be applied to all the phases of this project')")
            txtInterestDays.Attributes.Add("onchange", "javascript:return chkProAddrsss(this,12,'Would you like to change in Interest rate to be applied to all the phases of this project')")

        End If

        ' Each template file box runs chkAutoChk against its matching type dropdown on focus and
        ' on blur.
        txtMIFile.Attributes.Add("onfocus", "javascript:chkAutoChk(this,ddMIType)")
        txtMIFile.Attributes.Add("onblur", "javascript:chkAutoChk(this,ddMIType)")
        txtStatFile.Attributes.Add("onfocus", "javascript:chkAutoChk(this,ddStatType)")
        txtStatFile.Attributes.Add("onblur", "javascript:chkAutoChk(this,ddStatType)")
        txtJointFile.Attributes.Add("onfocus", "javascript:chkAutoChk(this,ddJointType)")
        txtJointFile.Attributes.Add("onblur", "javascript:chkAutoChk(this,ddJointType)")
        txtInvFile.Attributes.Add("onfocus", "javascript:chkAutoChk(this,ddInvType)")
        txtInvFile.Attributes.Add("onblur", "javascript:chkAutoChk(this,ddInvType)")

        ' Restores focus after a postback from the value set by the client-side handlers: after
        ' typing a client the value is 3 and focus goes to manager; 4 goes to contract type; 2
        ' picks code or name by mode. CDbl needs the hidden field to hold numeric text.
        If CDbl(hdnSetFocus.Value) = 3 Then
            txtMangr.Focus()
        ElseIf CDbl(hdnSetFocus.Value) = 4 Then
            cmbContractType.Focus()
        ElseIf CDbl(hdnSetFocus.Value) = 2 Then
            If Session("ProjectMode") = "New" Then
                txtCode.Focus()
            ElseIf Session("ProjectMode") = "Edit" Then
                txtName.Focus()
            End If
        End If
        ' Reset to 1, which matches no branch, so each focus request is honoured only once.
        hdnSetFocus.Value = 1

        ' Default group gets the same autocomplete and full-list lookup as the other pick fields,
        ' using ProjGroupData.
        txtDefaultGroup.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','ProjGroupData',true);")
        txtDefaultGroup.Attributes.Add("autocomplete", "off")
        txtDefaultGroup.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtDefaultGroup');")
        lstGpID.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=9&ReqObj=0&reqtextbxName=txtDefaultGroup&flts=True','divFullList','txtDefaultGroup');")

        ' Every keystroke in the group filter box posts the page back with txtProjGrp as event
        ' target.
        txtProjGrp.Attributes.Add("onkeyup", "javascript: __doPostBack('txtProjGrp','');")

        ' Validation to change project phase status with main project status

        If fb_HasProjectPhases Then
            ' With phases, the status box records the previous status on focus and pushes a
            ' changed status to the phases.
            cmbStatus.Attributes.Add("onchange", "javascript:fillProPhaseStatus(this);")
            cmbStatus.Attributes.Add("onfocus", "javascript:fp_getPrvPrjPhaseStatus(this);")

            ' Invoice-number settings also propagate to phases, and Save first runs
            ' chkProPhaseStatus.
            chkCustInvoiceNo.Attributes.Add("onclick", "javascript:fillProPhaseStatus(this);")
            txtLastInvNo.Attributes.Add("onchange", "javascript:fillProPhaseStatus(this);")
            txtLastInvNoPrefix.Attributes.Add("onchange", "javascript:fillProPhaseStatus(this);")
            txtLastInvNoSuffix.Attributes.Add("onchange", "javascript:fillProPhaseStatus(this);")
            lnkSave.Attributes.Add("onclick", "javascript:chkProPhaseStatus(); ")


            ' Contract amount changes run contractAmt and then propagate to phases.
            txtContractAmt.Attributes.Add("onchange", "javascript:contractAmt();fillProPhaseStatus(this);")

        Else
            ' Without phases the phase handlers are removed so none persist from an earlier
            ' render, and Save runs DoConfirm with the phase, percent and contract-type ids
            ' followed by confirmPOClientUpdate.
            chkCustInvoiceNo.Attributes.Remove("onclick")
            txtLastInvNo.Attributes.Remove("onchange")
            txtLastInvNoPrefix.Attributes.Remove("onchange")
            txtLastInvNoSuffix.Attributes.Remove("onchange")
            lnkSave.Attributes.Remove("onclick")
            lnkSave.Attributes.Add("onclick", "javascript:DoConfirm('chkProjectIsPhase','txtPhasePercent','cmbContractType');confirmPOClientUpdate();")
            txtContractAmt.Attributes.Remove("onchange")
            txtContractAmt.Attributes.Add("onchange", "javascript:contractAmt();") 'UWA-635
        End If

        ' Group controls change only when the permission key exists in session; when it is absent
        ' they keep their previous state.
        If Session("AllowGroupUpdate_Proj") IsNot Nothing Then
            If Session("AllowGroupUpdate_Proj") = True Then
                txtDefaultGroup.Enabled = True
                lstGpID.Enabled = True
                txtProjGrp.Enabled = True
                lstGroups.Enabled = True
                ' The groups image clears the filter text and then toggles the project-groups
                ' panel by its server id.
                imgGroups.Attributes.Add("onclick", "javascript:document.getElementById('txtProjGrp').value='';gf_showHidePannel('" & PnlProjectGroups.ID & "','200','92')")
            Else
                txtDefaultGroup.Enabled = False
                lstGpID.Enabled = False
                txtProjGrp.Enabled = False
                lstGroups.Enabled = False
                imgGroups.Attributes.Remove("onclick")
                lstGpID.Attributes.Remove("onclick")
            End If
        End If

        'Custom UI for Project
        objCustomUIProject.CreateCustomList(False)
        ' Custom fields are rebuilt and rendered on every pre-render so they match the current
        ' project.
        objCustomUIProject.RenderCustomFields("")

        ' The journal pop-up gets the requested ProjectID URL-encoded in its query string.
        lnkViewjournal.Attributes.Add("onClick", "javascript:var Nwnd=window.open('../Project/ProjectJournal.aspx?jProjectID=" & Server.UrlEncode(Request.Params("ProjectID")) & "&ViewBy=4','ProjectJournal','status=0,top=50,left=50,toolbar=0,width=980,height=650,scrollbars=0,resizable=0');  Nwnd.focus(); return false;")

        ' ProjectID is JavaScript-string-encoded because it sits inside single quotes in the
        ' script, so a quote in the ID cannot end the string.
        lnkBudget.Attributes.Add("onclick", "javascript:projectToBuget('" & System.Web.HttpUtility.JavaScriptStringEncode(Request.Params("ProjectID")) & "'); return false;")
        lnkEstimate.Attributes.Add("onclick", "javascript:projectToEstimate('" & System.Web.HttpUtility.JavaScriptStringEncode(Request.Params("ProjectID")) & "'); return false;")

        ' A project whose status text is "Main" shows only the cumulative budget and estimate
        ' links, which reuse the same functions; any other status shows the per-project links and
        ' lists instead.
        If cmbStatus.Text = "Main" Then
            lnkBudget.Visible = False
            lnkEstimate.Visible = False
            cmbBudget.Visible = False
            ddlEstimate.Visible = False
            lnkViewCumulativeBudget.Visible = True
            lnkViewCumulativeEstimate.Visible = True
            lnkViewCumulativeBudget.Attributes.Add("onclick", "javascript:projectToBuget('" & System.Web.HttpUtility.JavaScriptStringEncode(Request.Params("ProjectID")) & "'); return false;")
            lnkViewCumulativeEstimate.Attributes.Add("onclick", "javascript:projectToEstimate('" & System.Web.HttpUtility.JavaScriptStringEncode(Request.Params("ProjectID")) & "'); return false;")
        Else
            lnkBudget.Visible = True
            lnkEstimate.Visible = True
            cmbBudget.Visible = True
            ddlEstimate.Visible = True
            lnkViewCumulativeBudget.Visible = False
            lnkViewCumulativeEstimate.Visible = False
        End If

    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' Counts rows whose ProjectID equals the request parameter and whose ProjectIsPhase is -1,
    ''' returning True when the count exceeds 0; single quotes are doubled for the SQL literal, so
    ''' O'Neil becomes O''Neil.
    ''' </summary>
    Private Function fp_IsPhase() As Boolean
        Dim ls_SQLString As String = String.Empty
        Dim lsValue As String = String.Empty

        If Not Request.Params("ProjectID") Is Nothing Then
            ls_SQLString = "SELECT Count(ProjectID) FROM Project WHERE ProjectID = '" & _
                            Request.Params("ProjectID").ToString.Trim().Replace("'", "''") & "' AND ProjectIsPhase = -1;"

            lsValue = gf_ExecuteQueryScalar(ls_SQLString, CType(Session("cnGlobal"), OleDbConnection))
        Else
            ' With no ProjectID in the request the project is treated as not being a phase.
            lsValue = "0"
        End If

        ' An empty scalar result is read as 0 so CInt does not fail on an empty string.
        If lsValue = String.Empty Then lsValue = "0"

        If CInt(lsValue) > 0 Then
            fp_IsPhase = True
        Else
            fp_IsPhase = False
        End If
    End Function

    ''' <summary>
    ''' Counts phase rows whose ParentProjectID is the requested ProjectID; three child phases give
    ''' "3", so the result is True. A missing ID or empty result gives False.
    ''' </summary>
    Private Function fp_HasPhases() As Boolean
        Dim ls_SQLString As String = String.Empty
        Dim lsValue As String = String.Empty

        If Not Request.Params("ProjectID") Is Nothing Then
            ls_SQLString = "SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" & _
                            Request.Params("ProjectID").ToString.Trim().Replace("'", "''") & "' AND ProjectIsPhase = -1;"

            lsValue = gf_ExecuteQueryScalar(ls_SQLString, CType(Session("cnGlobal"), OleDbConnection))
        Else
            lsValue = "0"
        End If

        If lsValue = String.Empty Then lsValue = "0"

        If CInt(lsValue) > 0 Then
            fp_HasPhases = True
        Else
            fp_HasPhases = False
        End If
    End Function

#End Region

    ''' <summary>
    ''' Page controls that pre-render and fp_ClickNew configure; WithEvents lets their events be
    ''' bound to handlers such as lnkHelp_Click.
    ''' </summary>
    Protected WithEvents lnkViewjournal As LinkButton
    Protected WithEvents lnkSave As LinkButton
    Protected WithEvents lnkAttachFiles As LinkButton
    Protected WithEvents chkFilters As CheckBox
    Protected WithEvents lnkAssign As LinkButton
    Protected WithEvents lnkProjHistory As LinkButton
    Protected WithEvents imgList As Image
    Protected WithEvents imgLstClient As Image
    Protected WithEvents listlinkMgr As LinkButton
    Protected WithEvents imgBillingSchedule As ImageButton
    Protected WithEvents txtContAmtHide As TextBox
    Protected WithEvents txtFixedFee As TextBox
    Protected WithEvents txtFixedFeePercentage As TextBox
    Protected WithEvents lblSelectedProject As Label
End Class
