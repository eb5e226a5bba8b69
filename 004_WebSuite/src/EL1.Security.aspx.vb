#Region " Imports "

Imports System.Data.OleDb
Imports System.IO
Imports System.Security.Principal
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports TimeLock.clsSoftwareUpdate

#End Region

Partial Class EL1
    Inherits BasePage

    Implements System.Web.UI.ICallbackEventHandler

#Region " Webform Designer Generated Code "

    Protected WithEvents lblClassification As System.Web.UI.WebControls.Label
    Protected WithEvents lblExpenseAccount As System.Web.UI.WebControls.Label
    Protected WithEvents lblIncomeAcount As System.Web.UI.WebControls.Label

#End Region

#Region " Web Form Designer Generated Code "

    '''<summary>
    '''LinkButton lnkPrint control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkButton lnkSubmit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkSubmit As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''TextBox txtIncomeAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtIncomeAccount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Image lstIncomeAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstIncomeAccount As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''TextBox txtExpenseAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtExpenseAccount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Image lstExpenseAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstExpenseAccount As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Image lstClassification control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstClassification As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Label LblExpnsOthr1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LblExpnsOthr1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label LblExpnsOthr2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LblExpnsOthr2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label LblExpnsOthr3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LblExpnsOthr3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label LblExpnsOthr4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LblExpnsOthr4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label LblExpnsOthr5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LblExpnsOthr5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label LblExpnsOthr6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LblExpnsOthr6 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''HiddenField hdn_gi_ELShowCostAmount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdn_gi_ELShowCostAmount As Global.System.Web.UI.WebControls.HiddenField

#End Region

#Region " Page Load & Init "

    ''' <summary>
    ''' Loads the expense-module permissions into Session and ViewState flags. The function result
    ''' is False on every path, so it does not report whether access was granted. A user without
    ''' access is stopped by Response.End instead.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean
        '-------------------------------------------------
        ' PURPOSE: GET SECURITY AND USER PREFERENCES
        ' NOTES:
        '-------------------------------------------------
        fp_GetExpenseLogUserSecurity = False    'USER DOES NOT HAVE SECURITY ACCESS TO THE PAGE

        'INIT SESSIONS TO THEIR DEFAULT FEATURE SETTINGS
        Session.Item("giAllowToUseEL") = True
        Session.Item("giELAllowUpdate") = True
        Session.Item("giELAllowDelete") = True
        Session.Item("giELReadAllEmpData") = True
        Session.Item("giELAccesTopEval") = True
        Session.Item("giELAllowPrint") = True
        Session.Item("giELAccesBillCol") = True
        Session.Item("giELAllowChange") = True
        Session.Item("giELAllowRemb") = True
        Session.Item("giELAllowMarkPaid") = True
        Session.Item("giELAllowPost") = True
        Session.Item("giELAllowMemo") = True
        Session.Item("gi_ELAllowBilledEdit") = True
        Session.Item("gi_ELAllowPostedEdit") = True
        Session.Item("giELAllowAddNew") = True
        ' These defaults are what SUPERVISOR and users with security off get. Only date adjusting,
        ' posting when the employee is a manager, self-editing only, account hiding and
        ' project-manager-only editing start False.
        Session.Item("giELAllowAdjustDate") = False
        Session.Item("giELPostWhenEmpIsMgr") = False
        Session.Item("gi_ELAllowDescriptionEdit") = True
        Session.Item("gi_ELAllow_RUD_EmpMNGR") = True
        Session.Item("gi_ELShowSubmitoptionswhensubmitingExpense") = True
        Session.Item("gi_ELAllowApproveMyExpenseEntries") = True
        Session.Item("gi_ELAllowApproveOwnTime") = True
        Session.Item("giEL_SkipEmployeeControl") = True
        Session.Item("gi_ELShowMarkup") = True
        Session.Item("gi_ELShowChargeAmount") = True
        Session.Item("gi_ELShowCostAmount") = True
        Session.Item("gi_ELShowCost") = True
        Session.Item("gi_ELShowClassification") = True
        Session.Item("gi_ELShowCustom_1") = True
        Session.Item("gi_ELShowCustom_2") = True
        Session.Item("gi_ELShowCustom_3") = True
        Session.Item("Module_AllowToUse_EL_Only") = True
        ' Flags kept in ViewState, here and for the account-hiding pair below, hold only across
        ' postbacks of this page, while the Session flags carry across pages.
        ViewState("gi_AllowToUse_SEL_Only") = True
        ViewState("gi_ELEditCurrencyMultiplier") = True
        Session.Item("giEL_ApplyPConEC") = True
        Session.Item("giEL_SelfEditingOnly") = False
        ViewState("giEL_HideIncomeAccount") = False
        ViewState("giEL_HideExpenseAccount") = False
        Session.Item("gi_ELAllow_RUD_ProjMgrOnly") = False
        Session.Item("gi_ELShowCustom_4") = True
        Session.Item("gi_ELShowCustom_5") = True
        Session.Item("gi_ELShowCustom_6") = True
        Session.Item("gi_TEAllowMarkExpenseAsXtra") = True
        Session.Item("giAllowClassificationEL") = True
        Session.Item("gi_AllowEditSubmittedEL") = True


        ' SUPERVISOR keeps every default above and skips the database read. The user ID must be in
        ' Session, because ToUpper is called on it. The comparison ignores case.
        If Session.Item("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Function

        'FILL USER SECURITY ARRAY
        Dim lboolArry(44) As Byte
        Dim li_Count As Int16
        ' Every position starts at 1 (allowed or shown), so positions the database string does not
        ' reach keep that value. The string "1" converts to Byte 1.
        For li_Count = 0 To lboolArry.Length - 1
            lboolArry(li_Count) = "1"
        Next

        'GET SECURITY FROM DB
        Dim li_UserSecurity As Int16 = 10
        Dim ls_UserSecurity As String = ""
        ' The parsing below expects the returned string to hold single-character values separated
        ' by "|", one per position.
        ls_UserSecurity = gf_GetSecuritySettings(li_UserSecurity, UID, Session.Item("cnGlobal"), True, False)

        'ensure positional (null) values in security default to 1
        ls_UserSecurity = ls_UserSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' Each Replace pass fills only every other empty slot in a run, because matches do not
        ' overlap. For example, "0|||1" becomes "0|1||1" after one pass and "0|1|1|1" after two.
        ' Three passes fill runs of up to seven empty positions. A longer run would leave a "||"
        ' and push every later value onto an odd index, which the loop below never reads.
        Dim li_LblIdx As Int16
        Dim li_AryIdx As Int16
        ' Reads one character at every even index, so each position must be a single character
        ' followed by one "|". Values beyond position 44 fall outside the array and are dropped by
        ' the first Catch.
        For li_LblIdx = 0 To Len(Trim(ls_UserSecurity)) - 1 Step 2
            Try
                ' Resetting the position to 1 first means a character that cannot convert to Byte,
                ' such as "|" or a letter, leaves the position allowed. The second assignment then
                ' throws, and its Catch swallows the error.
                lboolArry(li_AryIdx) = "1"
            Catch ex As Exception
            End Try
            Try
                lboolArry(li_AryIdx) = ls_UserSecurity.Substring(li_LblIdx, 1)
            Catch ex As Exception
            End Try
            li_AryIdx += 1
        Next

        ' When security is off, this whole block is skipped. Every default above stays in place
        ' and the hidden cost-amount field is not set.
        If Session.Item("gb_SecurityOn") = True Then
            ' Positions 0 to 22 only switch a default off when they hold 0. Positions 23 to 42 set
            ' the flag from "= 1" instead. So a value such as 2 allows in the first group but
            ' hides or denies in the second.
            If lboolArry(0) = 0 Then Session.Item("giAllowToUseEL") = False                        'y/n - if EL is NOT used then don't show the tab
            If lboolArry(1) = 0 Then Session.Item("giELAllowUpdate") = False                       'ALLOW USER TO CHANGE RECORDS (EXPENSE ENTRY)
            If lboolArry(2) = 0 Then Session.Item("giELAllowDelete") = False
            If lboolArry(3) = 0 Then Session.Item("giELAllowAddNew") = False                       'ALLOW USER TO ADD A NEW EXPENSE
            If lboolArry(4) = 0 Then Session.Item("giELReadAllEmpData") = False                    'TRUE = SHOW ALL EMPLOYEES
            If lboolArry(5) = 0 Then Session.Item("giELPostWhenEmpIsMgr") = False
            If lboolArry(6) = 0 Then Session.Item("giELAllowPost") = False                         'AllowApproveRecords
            If lboolArry(7) = 0 Then Session.Item("giELAccesBillCol") = False                      'CAN USER MARK AS BILLED
            If lboolArry(8) = 0 Then Session.Item("giELAllowChange") = False                       'CAN USER CHANGE EMPLOYEE WHOSE INFO THEY SEE
            If lboolArry(9) = 0 Then Session.Item("giELAllowRemb") = False                         'REIMBURSE
            If lboolArry(10) = 0 Then Session.Item("giELAllowMarkPaid") = False                    'Paid
            If lboolArry(12) = 0 Then Session.Item("giELAccesTopEval") = False                     'USER CAN CHANGE ANY ENTRY, EVEN IF THEY ARE NOT ON THE LIST OF MANAGERS TO EDIT
            ' Position 13 is set both ways because its default is False. A 1 here is the only way
            ' this flag becomes True.
            If lboolArry(13) = 0 Then
                Session.Item("giELAllowAdjustDate") = False                         'IF TRUE, USER CAN CHANGE EXPENSE DATE TO ANY DATE
            Else
                Session.Item("giELAllowAdjustDate") = True
            End If
            If lboolArry(14) = 0 Then Session.Item("gi_ELAllowBilledEdit") = False                 'CAN USER UPDATE BILLED STATUS
            If lboolArry(15) = 0 Then Session.Item("gi_ELAllowPostedEdit") = False                 'CAN USER UPDATE POSTED STATUS
            If lboolArry(16) = 0 Then Session.Item("giELAllowMemo") = False
            If lboolArry(17) = 0 Then Session.Item("giELAllowPrint") = False
            If lboolArry(18) = 0 Then Session.Item("gi_ELAllowDescriptionEdit") = False
            If lboolArry(19) = 0 Then Session.Item("gi_ELAllow_RUD_EmpMNGR") = False
            If lboolArry(20) = 0 Then Session.Item("gi_ELShowSubmitoptionswhensubmitingExpense") = False
            If lboolArry(21) = 0 Then
                Session.Item("gi_ELAllowApproveMyExpenseEntries") = False
            End If
            ' The own-time approval flag always ends equal to the own-expense approval flag, so
            ' its default above is overridden here.
            Session.Item("gi_ELAllowApproveOwnTime") = Session.Item("gi_ELAllowApproveMyExpenseEntries")
            If lboolArry(23) = 1 Then Session.Item("gi_ELShowMarkup") = True Else Session.Item("gi_ELShowMarkup") = False
            If lboolArry(24) = 1 Then Session.Item("gi_ELShowChargeAmount") = True Else Session.Item("gi_ELShowChargeAmount") = False
            If lboolArry(25) = 1 Then
                Session.Item("gi_ELShowCostAmount") = True
                ' Mirrors the cost-amount flag into a hidden field so the browser receives it as
                ' the text True or False. This happens only while security is on and the user is
                ' not SUPERVISOR.
                hdn_gi_ELShowCostAmount.Value = True
            Else
                Session.Item("gi_ELShowCostAmount") = False
                hdn_gi_ELShowCostAmount.Value = False
            End If
            If lboolArry(26) = 1 Then Session.Item("gi_ELShowCost") = True Else Session.Item("gi_ELShowCost") = False
            If lboolArry(27) = 1 Then Session.Item("gi_ELShowClassification") = True Else Session.Item("gi_ELShowClassification") = False
            If lboolArry(28) = 1 Then Session.Item("gi_ELShowCustom_1") = True Else Session.Item("gi_ELShowCustom_1") = False
            If lboolArry(29) = 1 Then Session.Item("gi_ELShowCustom_2") = True Else Session.Item("gi_ELShowCustom_2") = False
            If lboolArry(30) = 1 Then Session.Item("gi_ELShowCustom_3") = True Else Session.Item("gi_ELShowCustom_3") = False
            If lboolArry(31) = 1 Then Session.Item("Module_AllowToUse_EL_Only") = True Else Session.Item("Module_AllowToUse_EL_Only") = False
            If lboolArry(32) = 1 Then Session.Item("Module_AllowToUse_SEL_Only") = True Else Session.Item("Module_AllowToUse_SEL_Only") = False
            If lboolArry(33) = 1 Then ViewState("gi_ELEditCurrencyMultiplier") = True Else ViewState("gi_ELEditCurrencyMultiplier") = False
            If lboolArry(34) = 1 Then Session.Item("giEL_ApplyPConEC") = True Else Session.Item("giEL_ApplyPConEC") = False
            If lboolArry(35) = 1 Then Session.Item("giEL_SelfEditingOnly") = True Else Session.Item("giEL_SelfEditingOnly") = False
            If lboolArry(36) = 1 Then ViewState("giEL_HideIncomeAccount") = True Else ViewState("giEL_HideIncomeAccount") = False
            If lboolArry(37) = 1 Then ViewState("giEL_HideExpenseAccount") = True Else ViewState("giEL_HideExpenseAccount") = False
            If lboolArry(38) = 1 Then Session.Item("gi_ELAllow_RUD_ProjMgrOnly") = True Else Session.Item("gi_ELAllow_RUD_ProjMgrOnly") = False
            If lboolArry(39) = 1 Then Session.Item("gi_ELShowCustom_4") = True Else Session.Item("gi_ELShowCustom_4") = False
            If lboolArry(40) = 1 Then Session.Item("gi_ELShowCustom_5") = True Else Session.Item("gi_ELShowCustom_5") = False
            If lboolArry(41) = 1 Then Session.Item("gi_ELShowCustom_6") = True Else Session.Item("gi_ELShowCustom_6") = False
            If lboolArry(42) = 1 Then Session.Item("gi_TEAllowMarkExpenseAsXtra") = True Else Session.Item("gi_TEAllowMarkExpenseAsXtra") = False

            ' BAS and LITE always keep employee control skipped, whatever position 22 holds.
            If gs_ProdFlavor = "BAS" Or gs_ProdFlavor = "LITE" Then       'TURN OFF ALL SECURITY CONTROl FOR BAS USER
                Session.Item("giEL_SkipEmployeeControl") = True
            Else
                If lboolArry(22) = 0 Then
                    Session.Item("giEL_SkipEmployeeControl") = False  'BREAK OFF EMPLOYEE AND PROJECT COMBO BOX BUT STILL APPLY WHERE CLAUSE TO THE SQL SENT TO DB
                Else
                    Session.Item("giEL_SkipEmployeeControl") = True   'USE EMPLOYEE AND PROJECT COMBO BOX'S TO CRITERIA FOR SQL SENT TO DB TO FILL EXPENSE GRID
                End If
            End If
            If lboolArry(43) = 0 Then Session.Item("giAllowClassificationEL") = False
            If lboolArry(44) = 0 Then Session.Item("gi_AllowEditSubmittedEL") = False
            ' Response.End stops the request by throwing ThreadAbortException, so the caller's
            ' later code does not run for a user without access to the expense log.
            If Session.Item("giAllowToUseEL") = False Then
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
        End If
    End Function

    ''' <summary>
    ''' Applies the flags set by fp_GetExpenseLogUserSecurity to this page's controls. Each Else
    ''' branch turns the feature back on, so the result does not depend on the controls' previous
    ''' state.
    ''' </summary>
    Private Sub fp_SetSecurity()   'ALL BOOLEANS ARE ACCORDING TO WHAT THE SECURITY LOOKS LIKE IN THE DB, SO FALSE = DON'T ALLOW
        'ACCORDING TO THE BOOLEANS ABOVE, TURN OFF OR ON ALL THEN NECESSARY EL FEATURES

        If Session.Item("gb_SecurityOn") = True Then
            '1ST - ENABLE OR DISABLE MAIN MENU FIND AND DELETE via SESSIONS ONLY
            If Session.Item("MainSecurity_Find") = False Then lnkFind.Enabled = False Else lnkFind.Enabled = True                          'FIND:  IS ENABLED
            If Session.Item("giELAllowDelete") = False Then lnkDelete.Enabled = False Else lnkDelete.Enabled = True     'LNKDELETE: IS ENABLED

            'ENABLE OR DISABLE BOOLEAN FIELDS DURING PAGELOAD ONLY, DO NOT DISABLE THEN DURING RUNTIME
            Dim ls_EmployeeName As String
            ' Only view indexes 0, 1 and 2 assign a name. The comparison below calls ToUpper on
            ' it, so one of them must be selected.
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                ls_EmployeeName = txtEmpProj.Text
            ElseIf cmbViewBy.SelectedIndex = 1 Then
                ls_EmployeeName = txtEmpProj2.Text
            End If

            ' Or and And do not short-circuit here, so the name comparison runs even when posting
            ' is denied. Approval is blocked when posting is denied. It is also blocked when the
            ' selected employee is the signed-in user (compared case-insensitively) and
            ' self-approval is off.
            If Session.Item("giELAllowPost") = False Or (Session.Item("gs_UserID").ToUpper = ls_EmployeeName.ToUpper And Session.Item("gi_ELAllowApproveMyExpenseEntries") = False) Then  'DISABLE THEN APPROVE CHECKBOX AND APPROVE LINK BUTTON
                chkApproved.Enabled = False
                lnkApprove.Enabled = False
            Else
                If Session.Item("giELAllowPost") = True Then
                    chkApproved.Enabled = True
                    lnkApprove.Enabled = True
                Else
                    chkApproved.Enabled = False
                    lnkApprove.Enabled = False
                End If
            End If

            If Session.Item("giELAccesBillCol") = False Then
                chkBillable.Enabled = False
            Else
                chkBillable.Enabled = True
            End If

            If Session.Item("giELAllowPrint") = False Then                           'DISABLE THEN PRINT LINK BUTTONS AND REMOVE EVENTS
                lnkPrint.Enabled = False
                ' Removing onclick as well keeps the client handler from running when the link is
                ' clicked. lnkPrintEL2 loses only its onclick and keeps its Enabled state. The
                ' Else branch restores neither handler.
                lnkPrint.Attributes.Remove("onclick")
                lnkPrintEL2.Attributes.Remove("onclick")
            Else
                lnkPrint.Enabled = True
            End If

            If Session.Item("giELAllowMemo") = False Then                            'DISABLE OR ENABLE THE INTERNAL MEMO TEXTBOX
                txtELMemo.Enabled = False
            Else
                txtELMemo.Enabled = True
            End If

            If Session.Item("giELAllowAddNew") = False Then                          'DISABLE OR ENABLE THE NEW LINK BUTTON
                lnkNew.Enabled = False
            Else
                lnkNew.Enabled = True
            End If

            If Session.Item("giELAllowRemb") = False Then                            'DISABLE OR ENABLE THE REIMB CHECK BOX
                chkReimb.Enabled = False
            Else
                chkReimb.Enabled = True
            End If

            If Session.Item("giELAllowMarkPaid") = False Then                        'DISABLE OR ENABLE THE PAID CHECK BOX
                chkPaid.Enabled = False
            Else
                chkPaid.Enabled = True
            End If

            If Session.Item("gi_ELAllowDescriptionEdit") = False Then
                txtELDescription.ReadOnly = True
            Else
                txtELDescription.ReadOnly = False
            End If


            If Session.Item("gi_ELShowMarkup") = False Then
                lblmu.Visible = False
                ' CSS hiding keeps the textbox in the markup and its value in the postback.
                ' Visible = False on the label leaves the label out of the output entirely.
                txtMU.Style.Add("display", "none")
                txtMU.Style.Add("visibility", "hidden")
            Else
                lblmu.Visible = True
                txtMU.Style.Add("display", "block")
                txtMU.Style.Add("visibility", "visible")
            End If

            If Session.Item("gi_ELShowChargeAmount") = False Then
                lblchgAmt.Visible = False
                lblForeignAmount.Visible = False
                txtchgAmt.Style.Add("display", "none")
                txtchgAmt.Style.Add("visibility", "hidden")
                txtForeignAmount.Style.Add("display", "none")
                txtForeignAmount.Style.Add("visibility", "hidden")
                ' Column 10 is found by position, so reordering the grid's columns changes which
                ' column this hides. The foreign amount column is found by its bound name instead.
                gridEL.Columns(10).Visible = False
                gridEL.Columns(GetDataGridBoundColumnIndexByName(gridEL, "ForeignAmount")).Visible = False
            Else
                lblchgAmt.Visible = True

                txtchgAmt.Style.Add("display", "block")
                txtchgAmt.Style.Add("visibility", "visible")

                ' The foreign amount appears only when ShowForeignAmount is True. Otherwise this
                ' branch leaves it as the markup or earlier code set it.
                If ViewState("ShowForeignAmount") = True Then
                    lblForeignAmount.Visible = True
                    txtForeignAmount.Style.Add("display", "block")
                    txtForeignAmount.Style.Add("visibility", "visible")
                End If

                gridEL.Columns(10).Visible = True
                gridEL.Columns(GetDataGridBoundColumnIndexByName(gridEL, "ForeignAmount")).Visible = True
            End If

            If Session.Item("gi_ELShowCost") = False Then
                ' Column 9 is also addressed by position, so it depends on the grid's column
                ' order.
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


            If Session.Item("gi_ELShowClassification") = False Then
                txtClassification.Style.Add("display", "none")
                txtClassification.Style.Add("visibility", "hidden")
                lblClassification.Style.Add("display", "none")
                lstClassification.Style.Add("display", "none")
            Else
                txtClassification.Style.Add("display", "block")
                txtClassification.Style.Add("visibility", "visible")
                lblClassification.Style.Add("display", "block")
                lstClassification.Style.Add("display", "block")
            End If

            ' Editing the classification is controlled separately from showing it. A user can
            ' therefore see the field as read-only with its picker image hidden.
            If Session.Item("giAllowClassificationEL") = False Then
                txtClassification.ReadOnly = True
                SetVisibilityCssStyle(lstClassification, False)
            Else
                txtClassification.ReadOnly = False
                SetVisibilityCssStyle(lstClassification, True)
            End If

            If Session.Item("gi_ELShowCustom_1") = False Then
                TxtCstm1.Visible = False
                LblExpnsOthr1.Visible = False
            Else
                ' The security flag can only hide a custom field. When it allows the field, the
                ' user preference in ViewState decides. A missing preference converts to False and
                ' hides both the field and its title.
                TxtCstm1.Visible = ViewState.Item("ShowCustomEL_1_UserPref")
                LblExpnsOthr1.Visible = ViewState.Item("ShowCustomEL_1_UserPref") 'UNCOMMENTED TO FIX ISSUE OF THE TITLES APPEARING HERE EVEN WHEN THEY ARE SET TO NOT SHOW IN THE SETUP TABLE
            End If

            If Session.Item("gi_ELShowCustom_2") = False Then
                TxtCstm2.Visible = False
                LblExpnsOthr2.Visible = False
            Else
                TxtCstm2.Visible = ViewState.Item("ShowCustomEL_2_UserPref")
                LblExpnsOthr2.Visible = ViewState.Item("ShowCustomEL_2_UserPref") 'UNCOMMENTED TO FIX ISSUE OF THE TITLES APPEARING HERE EVEN WHEN THEY ARE SET TO NOT SHOW IN THE SETUP TABLE
            End If

            If Session.Item("gi_ELShowCustom_3") = False Then
                TxtCstm3.Visible = False
                LblExpnsOthr3.Visible = False
            Else
                TxtCstm3.Visible = ViewState.Item("ShowCustomEL_3_UserPref")
                LblExpnsOthr3.Visible = ViewState.Item("ShowCustomEL_3_UserPref") 'UNCOMMENTED TO FIX ISSUE OF THE TITLES APPEARING HERE EVEN WHEN THEY ARE SET TO NOT SHOW IN THE SETUP TABLE
            End If

            If Session.Item("gi_ELShowCustom_4") = False Then
                TxtCstm4.Visible = False
                LblExpnsOthr4.Visible = False
            Else
                TxtCstm4.Visible = ViewState.Item("ShowCustomEL_4_UserPref")
                LblExpnsOthr4.Visible = ViewState.Item("ShowCustomEL_4_UserPref") 'UNCOMMENTED TO FIX ISSUE OF THE TITLES APPEARING HERE EVEN WHEN THEY ARE SET TO NOT SHOW IN THE SETUP TABLE
            End If

            If Session.Item("gi_ELShowCustom_5") = False Then
                TxtCstm5.Visible = False
                LblExpnsOthr5.Visible = False
            Else
                TxtCstm5.Visible = ViewState.Item("ShowCustomEL_5_UserPref")
                LblExpnsOthr5.Visible = ViewState.Item("ShowCustomEL_5_UserPref") 'UNCOMMENTED TO FIX ISSUE OF THE TITLES APPEARING HERE EVEN WHEN THEY ARE SET TO NOT SHOW IN THE SETUP TABLE
            End If

            If Session.Item("gi_ELShowCustom_6") = False Then
                TxtCstm6.Visible = False
                LblExpnsOthr6.Visible = False
            Else
                TxtCstm6.Visible = ViewState.Item("ShowCustomEL_6_UserPref")
                LblExpnsOthr6.Visible = ViewState.Item("ShowCustomEL_6_UserPref") 'UNCOMMENTED TO FIX ISSUE OF THE TITLES APPEARING HERE EVEN WHEN THEY ARE SET TO NOT SHOW IN THE SETUP TABLE
            End If

            ' ReadOnly leaves the multiplier shown but not editable, unlike the hidden fields
            ' above.
            If ViewState("gi_ELEditCurrencyMultiplier") = False Then
                txtCurrencyMultiplier.ReadOnly = True
            Else
                txtCurrencyMultiplier.ReadOnly = False
            End If

            ' Both account-hiding flags are read from ViewState. They reflect the values set in
            ' fp_GetExpenseLogUserSecurity during this request or an earlier postback of this
            ' page.
            If ViewState("giEL_HideIncomeAccount") = True Then
                txtIncomeAccount.Style.Add("display", "none")
                txtIncomeAccount.Style.Add("visibility", "hidden")
                lblIncomeAcount.Style.Add("display", "none")
                lstIncomeAccount.Style.Add("display", "none")
            Else
                txtIncomeAccount.Style.Add("display", "block")
                txtIncomeAccount.Style.Add("visibility", "visible")
                lblIncomeAcount.Style.Add("display", "block")
                lstIncomeAccount.Style.Add("display", "block")
            End If

            If Session.Item("gi_TEAllowMarkExpenseAsXtra") = False Then
                chkELXtra.Enabled = False
            Else
                chkELXtra.Enabled = True
            End If

            If ViewState("giEL_HideExpenseAccount") = True Then
                txtExpenseAccount.Style.Add("display", "none")
                txtExpenseAccount.Style.Add("visibility", "hidden")
                lblExpenseAccount.Style.Add("display", "none")
                lstExpenseAccount.Style.Add("display", "none")
            Else
                txtExpenseAccount.Style.Add("display", "block")
                txtExpenseAccount.Style.Add("visibility", "visible")
                lblExpenseAccount.Style.Add("display", "block")
                lstExpenseAccount.Style.Add("display", "block")
            End If

            If Session.Item("giELAllowChange") = False Then
                lnkChange.Enabled = False
            Else
                lnkChange.Enabled = True
            End If
        Else
            ' If gb_SecurityOn is false then enable the Print linkbutton, Submit linkbutton and Approved checkbox
            lnkPrint.Enabled = True
            lnkSubmit.Enabled = True
            chkApproved.Enabled = True
        End If
    End Sub

#End Region

End Class
