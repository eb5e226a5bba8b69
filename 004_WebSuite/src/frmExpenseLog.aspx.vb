' Prepares the expense log page on every render, after postback events have run, so that controls
' reflect the latest session and view-state settings. The "view by" selector drives everything.
' Index 0 and 2 put the employee or vendor in txtEmpProj and the project in txtEmpProj2, while
' index 1 swaps them. From that mapping the handler locks the current user's box, builds the query
' strings that the lookup popups send, and looks up whether the selected project marks expenses as
' part of a contract. It then applies the show/hide options for markup, cost and totals. Last, it
' enables or disables editing according to the DCAA, self-editing and linked-to-AP flags, so those
' checks override earlier visibility choices.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.Configuration

Partial Public Class EL1
    Inherits BasePage
    Implements System.Web.UI.ICallbackEventHandler

#Region "Page Events"

#Region " Page Pre Render "
    ''' <summary>
    ''' Runs late in the page cycle, so anything changed by TextChanged or click handlers during
    ''' this postback is already in the controls when the popup URLs and flags below are built.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Index 1 is the project-first view, so txtEmpProj holds a project ID here. The
        ' project-control flag is refreshed into session only in that case; in other views the
        ' value from an earlier request stays in session.
        If cmbViewBy.SelectedIndex = 1 AndAlso txtEmpProj.Text <> "" Then
            Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
        End If
        '<----- make sure that initially employee is readonly ------>
        ' Nov 6 2014 - no need to restrict employee name and compare with text. 
        If Session("gs_UserID") <> "" And Not (Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") Then
            ' These restrictions apply only to users without read-all rights. A user with the
            ' employee-manager right falls into the empty branch and keeps both boxes editable.
            If Session("giELReadAllEmpData") = False Then
                If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                ElseIf cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                    ' The user's own ID is forced in, then cleared when the user type does not
                    ' match the view. Index 0 keeps it only for non-vendors and index 2 only for
                    ' vendors. The box stays read-only either way, so an unmatched user is left
                    ' with an empty locked box.
                    txtEmpProj.Text = Session("gs_UserID")
                    If cmbViewBy.SelectedIndex = 0 And Session("gs_IsLoggedInUserVendor") = True Then
                        txtEmpProj.Text = ""
                    ElseIf cmbViewBy.SelectedIndex = 2 And Session("gs_IsLoggedInUserVendor") = False Then
                        txtEmpProj.Text = ""
                    End If
                    txtEmpProj.ReadOnly = True
                    lstcmbEmp1.Visible = False
                    txtEmpProj2.ReadOnly = False
                    lstcmbEmp2.Visible = True
                Else
                    ' In project-first view the second box is the person box, so the user ID and
                    ' the read-only lock move there and the first box becomes the free one.
                    txtEmpProj2.Text = Session("gs_UserID")
                    txtEmpProj2.ReadOnly = True
                    lstcmbEmp2.Visible = False
                    txtEmpProj.ReadOnly = False
                    lstcmbEmp1.Visible = True
                End If
            End If
            ' Re-runs the first box's change handler so dependent data follows the project-control
            ' rules. This runs only for logged-in, non-supervisor users whose session flag is
            ' true.
            If Not Session("UseProjectCtrl") Is Nothing AndAlso Session("UseProjectCtrl") = True Then
                txtEmpProj_TextChanged(txtEmpProj, Nothing)
            End If
        End If
        ' CEmpID and CProjectID are resolved from whichever box holds each role in the current
        ' view. Every popup below sends them as cEID and cPID.
        Dim CEmpID As String = String.Empty
        Dim CProjectID As String = String.Empty
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            CEmpID = txtEmpProj.Text
            CProjectID = txtEmpProj2.Text
        Else
            CEmpID = txtEmpProj2.Text
            CProjectID = txtEmpProj.Text
        End If
        If cmbViewBy.SelectedIndex = 0 Then
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            ' Each popup call carries the view index, the permission flags and the current IDs as
            ' a query string. Session booleans concatenate as "True" or "False". The IDs are
            ' URL-encoded so characters such as & or spaces cannot split the query. Across the
            ' three views, SkipEmployeeControl is sent only from the box that holds the project.
            lstcmbEmp1.Attributes.Add("onclick", "javascript:SwapListMatch(this);GetFullList('frm=el&txtBx=1&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & HttpUtility.UrlEncode(CEmpID) & "&CRul=True&cPID=" & HttpUtility.UrlEncode(CProjectID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "&ProjMngr=" & Session("gi_ELAllow_RUD_ProjMgrOnly") & "','divFullList','txtEmpProj')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:SwapListMatch(this);GetFullList('frm=el&txtBx=2&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & HttpUtility.UrlEncode(CEmpID) & "&CRul=True&cPID=" & HttpUtility.UrlEncode(CProjectID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "&ProjMngr=" & Session("gi_ELAllow_RUD_ProjMgrOnly") & "','divFullList','txtEmpProj2');")
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            lblEmpProj.Text = Session("gs_Project_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"
            lstcmbEmp1.Attributes.Add("onclick", "javascript:SwapListMatch(this);GetFullList('frm=el&txtBx=1&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & HttpUtility.UrlEncode(CEmpID) & "&CRul=True&cPID=" & HttpUtility.UrlEncode(CProjectID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "&ProjMngr=" & Session("gi_ELAllow_RUD_ProjMgrOnly") & "','divFullList','txtEmpProj')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:SwapListMatch(this);GetFullList('frm=el&txtBx=2&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & HttpUtility.UrlEncode(CEmpID) & "&CRul=True&cPID=" & HttpUtility.UrlEncode(CProjectID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & chkFilters.Checked & "&ProjMngr=" & Session("gi_ELAllow_RUD_ProjMgrOnly") & "','divFullList','txtEmpProj2');")
        ElseIf cmbViewBy.SelectedIndex = 2 Then
            lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            lstcmbEmp1.Attributes.Add("onclick", "javascript:SwapListMatch(this);GetFullList('frm=el&txtBx=1&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & HttpUtility.UrlEncode(CEmpID) & "&CRul=True&cPID=" & HttpUtility.UrlEncode(CProjectID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "&ProjMngr=" & Session("gi_ELAllow_RUD_ProjMgrOnly") & "','divFullList','txtEmpProj')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:SwapListMatch(this);GetFullList('frm=el&txtBx=2&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & HttpUtility.UrlEncode(CEmpID) & "&CRul=True&cPID=" & HttpUtility.UrlEncode(CProjectID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "&ProjMngr=" & Session("gi_ELAllow_RUD_ProjMgrOnly") & "','divFullList','txtEmpProj2');")
        End If
        'inhibit the employee popup if the ELLinkedtoAP flag is set to DCAA compliant.
        If Me.ViewState("ELLinkedToAP") = True Or hdnisBilledSelected.Value = "True" Then
            lstcmbEmp2.Attributes.Remove("onclick")
            'DCAA

        End If
        ' The expense-code popup uses txtBx=4 and also sends the PConEcSecurity flag along with
        ' the same employee and project context.
        lstExpense.Attributes.Add("onclick", "javascript:skipWarning=true;SwapListMatch(this);GetFullList('frm=el&txtBx=4&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & HttpUtility.UrlEncode(CEmpID) & "&cPID=" & HttpUtility.UrlEncode(CProjectID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtExpense&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "&PConEcSecurity=" & Session("giEL_ApplyPConEC") & "','divFullList','txtExpense');")

        'inhibit the expense popup if the ELLinkedtoAP flag is set to DCAA compliant
        If Me.ViewState("ELLinkedToAP") = True Or hdnisBilledSelected.Value = "True" Then
            lstExpense.Attributes.Remove("onclick")
        End If

        'money account popup
        lstIncomeAccount.Attributes.Add("onclick", "javascript:skipWarning=true;SwapListMatch(this);GetFullList('frm=el&txtBx=TEELIncomeExpenseAccountID&ReqObj=0&reqtextbxName=txtIncomeAccount&flts=false&checkAccountDisplayType=true','divFullList','txtIncomeAccount');")
        lstExpenseAccount.Attributes.Add("onclick", "javascript:skipWarning=true;SwapListMatch(this);GetFullList('frm=el&txtBx=TEELIncomeExpenseAccountID&ReqObj=0&reqtextbxName=txtExpenseAccount&flts=false&checkAccountDisplayType=true','divFullList','txtExpenseAccount');")

        'class popup
        lstClass.Attributes.Add("onclick", "javascript:SwapListMatch(this);GetFullList('frm=tc1&txtBx=TEELClass&ReqObj=0&reqtextbxName=txtClass&flts=false','divFullList','txtClass',false,'hdnClassID',1);")

        'inhibit the class popup if the ELLinkedtoAP flag is set to DCAA compliant
        If Me.ViewState("ELLinkedToAP") = True Or hdnisBilledSelected.Value = "True" Then
            ' Same AP/billed lock as the other popups, applied to the class lookup.
            lstClass.Attributes.Remove("onclick")
        End If

        ' calcAmount receives cost, markup, units and tax rate as string literals taken from the
        ' server-side text at render time, so they show the values from the last postback, not
        ' live edits. JavaScriptStringEncode keeps a quote in a value from ending the literal
        ' early.
        txtUnits.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);CheckOverFlow(this);calcAmount(this,'" & HttpUtility.JavaScriptStringEncode(txtCost.Text) & "','" & HttpUtility.JavaScriptStringEncode(txtMU.Text) & "','" & HttpUtility.JavaScriptStringEncode(txtUnits.Text) & "','" & HttpUtility.JavaScriptStringEncode(txtELPurchaseTaxRate.Text) & "',1,false);javascript:getControlUnitsSummary(this);CalculateELForeignAmount('False');")
        ' The Tab-out handlers chain focus Units → ForeignCost → MU → chgAmt.
        txtUnits.Attributes.Add("onkeydown", "javascript:FocusOnTabOut('txtForeignCost',event);")
        txtUnits.Attributes.Add("onfocus", "javascript:document.getElementById('txtUnits').select();")
        txtForeignCost.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);CheckOverFlow(this);javascript:calcAmount(this,'" & HttpUtility.JavaScriptStringEncode(txtCost.Text) & "','" & HttpUtility.JavaScriptStringEncode(txtMU.Text) & "','" & HttpUtility.JavaScriptStringEncode(txtUnits.Text) & "','" & HttpUtility.JavaScriptStringEncode(txtELPurchaseTaxRate.Text) & "',1,false);CalculateELForeignAmount('False');")
        txtForeignCost.Attributes.Add("onkeydown", "javascript:FocusOnTabOut('txtMU',event);")
        ' Selection is delayed by 50 ms, and the actual cost is restored from hdnActualForeignCost
        ' when the field gains focus.
        txtForeignCost.Attributes.Add("onfocus", "javascript: window.setTimeout(function() {document.getElementById('txtForeignCost').select();},50);ShowActualCostOnFocus(this,true,'hdnActualForeignCost');")
        txtMU.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtMU.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);calcAmount(this,'" & HttpUtility.JavaScriptStringEncode(txtCost.Text) & "','" & HttpUtility.JavaScriptStringEncode(txtMU.Text) & "','" & HttpUtility.JavaScriptStringEncode(txtUnits.Text) & "','" & HttpUtility.JavaScriptStringEncode(txtELPurchaseTaxRate.Text) & "',1,false);")
        txtMU.Attributes.Add("onkeydown", "javascript:FocusOnTabOut('txtchgAmt',event);")
        txtMU.Attributes.Add("onfocus", "javascript:document.getElementById('txtMU').select();")
        txtELPurchaseTaxRate.Attributes.Add("onkeypress", "javascript:return NumericWithCurrencySymbol(event);")
        txtELPurchaseTaxRate.Attributes.Add("onfocus", "javascript:Focused(this);")
        txtELPurchaseTaxRate.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);CheckOverFlow(this);calcAmount(this,'" & HttpUtility.JavaScriptStringEncode(txtCost.Text) & "','" & HttpUtility.JavaScriptStringEncode(txtMU.Text) & "','" & HttpUtility.JavaScriptStringEncode(txtUnits.Text) & "','" & HttpUtility.JavaScriptStringEncode(txtELPurchaseTaxRate.Text) & "',1,false);CalculateELForeignAmount('False');")
        ' The currency multiplier passes zeros instead of rendered values, so recalculation relies
        ' on the values already in the form.
        txtCurrencyMultiplier.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);calcAmount(this,0, 0, 0, 0, 1,false);CalculateELForeignAmount('False');")
        txtCurrencyMultiplier.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        'Check and Show Markup 
        If (Session("gi_ELShowMarkup") = False) Then
            ' The label is removed from the output entirely, but txtMU is only hidden with CSS, so
            ' it is still rendered and posted back.
            lblmu.Visible = False
            txtMU.Style.Add("display", "none")
            txtMU.Style.Add("visibility", "hidden")
        Else
            lblmu.Visible = True
            txtMU.Style.Add("display", "block")
            txtMU.Style.Add("visibility", "visible")
        End If

        'Check and Show Cost
        If (Session("gi_ELShowCost") = False) Then
            ' Grid column 9 is tied to the cost option. In the visible branch, txtCost's style is
            ' left as it was and only txtForeignCost is restyled.
            gridEL.Columns(9).Visible = False
            lblCost.Visible = False
            txtCost.Style.Add("display", "none")
            txtCost.Style.Add("visibility", "hidden")

            txtForeignCost.Style.Add("display", "none")
            txtForeignCost.Style.Add("visibility", "hidden")
        Else
            gridEL.Columns(9).Visible = True
            lblCost.Visible = True
            txtForeignCost.Style.Add("display", "block")
            txtForeignCost.Style.Add("visibility", "visible")
        End If

        Dim CurrentCEmpID As String = ""
        Select Case cmbViewBy.SelectedIndex
            Case 0
                ' Picks the value of whichever box holds the project in the current view: the
                ' second box for index 0 and 2, the first for index 1. It is queried below as a
                ' ProjectID.
                CurrentCEmpID = txtEmpProj2.Text.Trim
            Case 1
                CurrentCEmpID = txtEmpProj.Text.Trim
            Case 2
                CurrentCEmpID = txtEmpProj2.Text.Trim
        End Select

        'BT-799: YT-1300
        'Check if control is part of contract

        Session("ExpPartofContract") = False
        ' With no project selected, the query is skipped and the session flag stays False.
        If CurrentCEmpID <> "" Then
            Dim sqlQuery As String
            Dim IsPartOfContract As String

            ' Doubling single quotes keeps an ID such as O'Neil inside the SQL string literal.
            sqlQuery = "SELECT ExpPartofContract FROM Project WHERE ProjectID='" & CurrentCEmpID.Replace("'", "''") & "';"
            IsPartOfContract = gf_ExecuteQueryScalar(sqlQuery, Session("CnGlobal"))

            ' Only the exact scalar text "-1" sets the flag. Any other result, including no
            ' matching row, leaves ExpPartofContract False.
            If IsPartOfContract = "-1" Then
                Session("ExpPartofContract") = True
            Else
                Session("ExpPartofContract") = False
            End If
        End If

        'BT-799: YT:1219-Not show Total 
        'Always show Total for Employee and Project Manager and Vendor view.
        'DoNotShowTotalsSys(which is nothing but the System option 'Don't show totals') value will by
        'System type ( set value in the System table from website is Ok but if any value directly set in the back end then it should be set with System type.
        If Not IsNothing(Session("DoNotShowTotalsSys")) Then
            ' The system option overrides the user: the checkbox is unchecked and disabled, so the
            ' totals panel stays hidden whatever was chosen before.
            If Session("DoNotShowTotalsSys") = True Then
                chkShowTotals.Enabled = False
                chkShowTotals.Checked = False
                pnlTotal.Style.Item("visibility") = "hidden"
                pnlTotal.Style.Item("display") = "none"
            Else
                If chkShowTotals.Checked Then
                    pnlTotal.Style.Item("visibility") = "visible"
                    pnlTotal.Style.Item("display") = "block"
                Else
                    ' Only display is set here, so any visibility value set earlier on the panel
                    ' is left unchanged.
                    pnlTotal.Style.Item("display") = "none"
                End If
            End If
        Else
            If chkShowTotals.Checked Then
                pnlTotal.Style.Item("visibility") = "visible"
                pnlTotal.Style.Item("display") = "block"
            Else
                pnlTotal.Style.Item("display") = "none"
            End If
        End If
        ' Runs after the totals logic on purpose: a hidden grid hides the totals panel and the
        ' link area even when totals were switched on above.
        If gridEL.Visible = False Then
            pnlTotal.Style.Item("visibility") = "hidden"
            divLink.Style.Item("visibility") = "hidden"
        Else
            divLink.Style.Item("visibility") = "visible"
        End If

        ' Custom fields are rebuilt and rendered on every request, not only on first load.
        objCustomUIExpenseLog.CreateCustomList(False)
        objCustomUIExpenseLog.RenderCustomFields("")

        ' The five print links follow the enabled state of lnkPrint.
        lnkPrintEL1.Enabled = lnkPrint.Enabled
        lnkPrintEL2.Enabled = lnkPrint.Enabled
        lnkPrintEL3.Enabled = lnkPrint.Enabled
        lnkPrintEL4.Enabled = lnkPrint.Enabled
        lnkPrintEL5.Enabled = lnkPrint.Enabled
        'BT-1184
        If txtELID.Text <> "" Then
            ' The ID is URL-encoded, JavaScript-escaped, then URL-encoded again. The outer layer
            ' is decoded by the browser when it runs the javascript: href, which leaves a valid JS
            ' string holding a URL-encoded query value.
            lnkWorkFlow.Attributes.Add("href", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & HttpUtility.UrlEncode(HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(txtELID.Text))) & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
        End If

        ' Under DCAA or self-editing rules, entry is editable when the resolved employee is the
        ' logged-in user, or in project-first view when no employee is chosen yet. For example, in
        ' view 0 with an empty employee box, neither of the first two tests passes and index 0 is
        ' not 1, so controls are disabled. Another employee in view 0 or 2 also hides grid column
        ' 19.
        If Me.ViewState("DCAA_Compliant") = True OrElse Session("giEL_SelfEditingOnly") = True Then
            If Session("gs_UserID") = CEmpID AndAlso CEmpID <> "" Then
                EnableControlsDCAA()
            ElseIf cmbViewBy.SelectedIndex <> 1 AndAlso CEmpID <> "" AndAlso Session("gs_UserID") <> CEmpID Then
                DisableControlsDCAA()
                If gridEL.Visible Then
                    gridEL.Columns(19).Visible = False
                End If
            ElseIf cmbViewBy.SelectedIndex = 1 AndAlso CEmpID = "" Then
                EnableControlsDCAA()

            Else
                DisableControlsDCAA()

            End If
        End If

        ' DisableIfLinkedToAP is called only when the flag is present and true. Otherwise cost,
        ' expense and units are set back to enabled, so a disabled state from an earlier render
        ' does not carry over.
        If Me.ViewState("ELLinkedToAP") IsNot Nothing AndAlso Me.ViewState("ELLinkedToAP") = True Then
            DisableIfLinkedToAP()
        Else
            txtForeignCost.Enabled = True
            txtExpense.Enabled = True
            txtUnits.Enabled = True
        End If

    End Sub
#End Region

#End Region


End Class
