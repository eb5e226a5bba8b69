' Loads the Estimate page: it ends the response when the session ID no longer matches or the user
' lacks Estimate permission, and otherwise sets up the page on the first request or restores state
' on a postback. On the first load it builds grid sort clauses, computes permission flags into
' Session, and only then enables links from them. It also fills combos, applies custom captions
' and attaches client-side validation, then picks an estimate from the query string or Session.
' After an expired session, a postback rebuilds security and combos and copies saved values from
' ViewState back into Session. On other postbacks it handles file deletion and the popups and
' navigation left by estimate/budget conversions.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports Microsoft.VisualBasic
Imports System.Globalization
Imports System.IO
Imports System.DATA.SqlClient
Partial Public Class Estimate
    Inherits BasePage
#Region "Page Load"
    ''' <summary>
    ''' The checks run in a fixed order: session match, then permission. Each ends the response, so
    ''' no control setup happens for a stale or unauthorised user.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        gp_HandleSessionTimeout(ViewState)

        ' Response.End stops the handler, so nothing after this block runs when the stored ID
        ' differs from the current session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            'Display session time out message based on session variable.
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        '  IF USERS ENTRY IS NOT FOUND OR NOT VALID THEN STOP FURTHER EXECUTION
        If Session("MainSecurity_ESTIMATE") = False Then
            MaintainScrollPositionOnPostBack = False
            ' Under late binding a missing Session entry compares equal to False, so it also
            ' reaches this message.
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        txtDecPlaces.Value = Session("No_Decimals")           'txtDecPlaces is the hidden field on aspx page for get the Decimal Place in Java Script field
        gp_AddGlobalClientVar(Page)
        If Not IsPostBack Then
            GridExpense.Visible = False
            gridService.Visible = True
            lnkCancel.Enabled = False
            ' Each sort setting is stored as a complete clause, e.g. a stored field of ActivityID
            ' gives "ORDER BY ActivityID".
            Session("fs_EstExpOrderBy") = "ORDER BY " & gf_GetSettings(Session("cnGlobal"), "ESTEXP_GRID_SORTFLD", "ExpID", True, Session("gs_UserID").ToUpper)
            Session("fs_EstServOrderBy") = "ORDER BY " & gf_GetSettings(Session("cnGlobal"), "ESTSERV_GRID_SORTFLD", "ActivityID", True, Session("gs_UserID").ToUpper)

            ' fp_EstimateSecurity writes the Session flags that fp_SetEstimateSecurity reads, so
            ' this order must be kept.
            fp_EstimateSecurity(Session("gs_UserID").ToString)
            fp_SetEstimateSecurity()
            fp_GetSecurityForAssignModule(52, "ESTIMATE", Me.ViewState("AllowAssigntoProjects_Estimate"))
            ' Enabled from the same ViewState entry that was handed to the assign-module security
            ' call just above.
            lnkAssign.Enabled = Me.ViewState("AllowAssigntoProjects_Estimate")

            fp_FillCombos()
            HideControls("Hide Edit Panel")
            ' Gives client script the culture's short date pattern in lower case with a two-digit
            ' year, e.g. "M/d/yyyy" becomes "m/d/yy".
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            ddEstimateId.SelectedIndex = 1 'We start on record 1
            fp_SelectEstimateDetails()

            fp_EstimateCustomLabel()
            fp_JavascriptValadation()
            ' On a postback after session expiry this mode is taken back from ViewState instead.
            Session("EstimateMode") = "New Activity"
            'Check for parameter passed in from Budget form
            If Request.QueryString("NewEstimateIDCreatedFromBudget") <> "" Then
                ' The combos are filled again so the estimate created from the budget is in the
                ' dropdown before it is selected; assigning a SelectedValue that is not in the
                ' list fails.
                fp_FillCombos()

                ddEstimateId.SelectedValue = Request.QueryString("NewEstimateIDCreatedFromBudget")
                fp_SelectEstimateDetails()
            End If

            '******New enhancement Project to Estimate
            If Not Request.QueryString("ProjectToEstimate") Is Nothing Then
                ' For "Main", sorting and the dropdowns are disabled and details load by
                ' estProjectID; for "NonMain", the estimate in estimateVal is selected.
                ' fp_VisibleColumns runs whenever ProjectToEstimate is "true", even without pType.
                If Request.QueryString("ProjectToEstimate") = "true" Then
                    If Not Request.QueryString("pType") Is Nothing Then
                        If (Request.QueryString("pType") = "Main") Then
                            gridService.AllowSorting = False
                            GridExpense.AllowSorting = False
                            fp_GetEstimateDetailsForMain(Request.QueryString("estProjectID").ToString)
                            fp_disableDDsforMain()
                        ElseIf (Request.QueryString("pType") = "NonMain") Then
                            ddEstimateId.SelectedValue = Request.QueryString("estimateVal")
                            fp_SelectEstimateDetails()
                        End If
                    End If
                    fp_VisibleColumns()
                End If
            End If
            'end of the new enhancement project to estimate
            'Salesperson security
            If Not (Session("ShowSubmittedEstimateID") Is Nothing) Then

                ' The stored ID is used once: it is cleared right after selection, and the change
                ' handler is called directly with no sender or event arguments.
                ddEstimateId.SelectedValue = Session("ShowSubmittedEstimateID")
                Session("ShowSubmittedEstimateID") = Nothing
                ddEstimateId_SelectedIndexChanged(Nothing, Nothing)

            End If

        Else      'If Not IsPostBack Then
            ' Only after a session expiry are security, combos and the saved Session values
            ' rebuilt from ViewState.
            If Session("SessionExpired") = "True" Then
                fp_EstimateSecurity(Session("gs_UserID").ToString)
                fp_GetSecurityForAssignModule(52, "ESTIMATE", Me.ViewState("AllowAssigntoProjects_Estimate"))
                fp_FillCombos()
                Session("EstimateMode") = Me.ViewState("EstimateMode")
                If Request.QueryString("NewEstimateIDCreatedFromBudget") <> "" Then
                    fp_FillCombos()

                    ddEstimateId.SelectedValue = Request.QueryString("NewEstimateIDCreatedFromBudget")
                    fp_SelectEstimateDetails()
                End If

                Session("chkApproveEstimateChkd") = Me.ViewState("chkApproveEstimateChkd")
                Session("ls_EstServSql") = Me.ViewState("ls_EstServSql")
                Session("fs_EstServOrderBy") = Me.ViewState("fs_EstServOrderBy")
                Session("fs_EstExpOrderBy") = Me.ViewState("fs_EstExpOrderBy")
                Session("ls_EstExpSql") = Me.ViewState("ls_EstExpSql")
                Session("EstGridExp_LastSortOrder") = Me.ViewState("EstGridExp_LastSortOrder")
                Session("EstGridServ_LastSortField") = Me.ViewState("EstGridServ_LastSortField")
            End If
            'Check if it was a file that was deleted
            If Request.Form("hid_f") <> Nothing Then
                If Request.Form("hid_f") = "1" Then
                    gp_DeleteAttachedFiles(ViewState("selctd_estimateId"), "Esimate", FileAttachmentEntryType.Estimate)
                    Exit Sub
                End If
            End If 'Request.Form("hid_f") <> Nothing Then
            If Session("NewlyCreatdBudgetIDFrmEstimate") <> "" Then
                ' Closes the opener if it can and opens the Budget page for the newly created
                ' budget. The Session value is cleared afterwards, so the popup appears on one
                ' postback only.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "MyWin", "<script language=Javascript>try{window.opener.close();}catch(e){};" & _
                    "var Nwnd= window.open('../Budget/Budget.aspx?NewBudgetIDCreatedFromEstimate=" & Session("NewlyCreatdBudgetIDFrmEstimate") & _
                    "&BgtCalledFrm=Estimate','CreateNewBudgetFromEstimate','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=0, width=1000');Nwnd.focus(); </script>")

                Session("NewlyCreatdBudgetIDFrmEstimate") = ""
            End If
            'if there was a budget to estimate conversion then navigate to the new estimate

            If Session("NewEstimateID") <> "" Then

                fp_FillCombos()
                ' Cleared after selection so the conversion result is navigated to only once.
                ddEstimateId.SelectedValue = Session("NewEstimateID")
                fp_SelectEstimateDetails()
                Session("NewEstimateID") = ""

            End If
            ' Every postback that reaches here shows the toolbar and panels again.
            DisableControlsOnNoEstimate(True)
        End If
        ' Applied on every request that was not ended or exited earlier.
        pnlMain.Attributes.CssStyle.Add("margin-Top", "0px")
    End Sub
#End Region

    ''' <summary>
    ''' Sets the toolbar, pnlMain, Panel3 and Panel4 visible or hidden together; within this page it
    ''' is only called with True.
    ''' </summary>
    Private Sub DisableControlsOnNoEstimate(ByVal pBlnEnable As Boolean)
        'If there is no Estimate, disable all none multi-currency controls
        toolbar.Visible = pBlnEnable
        pnlMain.Visible = pBlnEnable

        Panel3.Visible = pBlnEnable
        Panel4.Visible = pBlnEnable

    End Sub
#Region "Javascript Validation Control"
    ''' <summary>
    ''' Wires client handlers: onblur recalculates amounts and totals, and the "return" in each
    ''' onkeypress lets the script's result cancel a keystroke. txtHrs passes itself to amount(),
    ''' while txtRate calls it with no argument.
    ''' </summary>
    Private Sub fp_JavascriptValadation()
        txtHrs.Attributes.Add("onblur", "javascript:amount(this)")
        txtRate.Attributes.Add("onblur", "javascript:amount()")
        txtRate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtUnit.Attributes.Add("onblur", "javascript:totalcost()")
        txtUnit.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtCost.Attributes.Add("onblur", "javascript:totalcost()")
        txtCost.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtMU.Attributes.Add("onblur", "javascript:totalcost()")
        txtTax1.Attributes.Add("onblur", "javascript:totalcost()")
        txtTax1.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtTax2.Attributes.Add("onblur", "javascript:totalcost()")
        txtTax2.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtTax3.Attributes.Add("onblur", "javascript:totalcost()")
        txtTax3.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtMiscAmt.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txEstimateDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtDone.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtEstimateItemMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")

    End Sub
#End Region

#Region "User Security"
    ''' <summary>
    ''' Starts with every flag allowed and all eleven slots set to 1, so with security off the user
    ''' gets full rights. With security on, slot N of the array comes from the character at position
    ''' 2N of the pipe-separated string. Index 0 gates use, 1 to 7
    ''' update/delete/add/row-delete/read-update-delete/print/update-approved, 8 employee control, 9
    ''' submit and 10 approve.
    ''' </summary>
    Sub fp_EstimateSecurity(ByVal UID As String)
        'At a minimum the user will need to determine if they have "AllowToUse", "AllowUpdate", "AllowDelete", and "AllowAddNew"
        ' Set the session variables to allow this
        Dim ls_Temp As String
        Dim Posn_Math As Short
        Dim array(10) As Byte
        Dim Loopvar As Short
        Dim Loopmax As Short
        'Set all Necessary Session to True
        Session("AllowToUse_Estimate") = True
        Session("AllowUpdate_Estimate") = True
        Session("AllowDelete_Estimate") = True
        Session("AllowAddNew_Estimate") = True
        Session("DeleteRow_Estimate") = True
        Session("AllowReadUpdateDelete_Estimate") = True
        Session("AllowPrint_Estimate") = True
        Session("AllowUpdateApproved_Estimate") = True
        Session("giEstimate_SkipEmployeeControl") = True
        Session("AllowSubmit_Estimate") = True
        Session("AllowApprove_Estimate") = True
        Loopvar = 0
        Do While Loopvar <= 10
            ' The string "1" is converted to the Byte value 1.
            array(Loopvar) = "1"
            Loopvar = Loopvar + 1
        Loop
        If Session("gb_SecurityOn") = True Then
            ls_Temp = gf_GetSecuritySettings(33, UID, Session("cnGlobal"), True, False)
            ' Replace does not rescan its own output, so runs of empty fields need repeated
            ' passes: "|||" becomes "|1||" and then "|1|1|". Each empty field is thus read as 1.
            ls_Temp = ls_Temp.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(ls_Temp, 1) = "|" Then
                ' Drops the first and last characters, e.g. "|1|0|1|" (length 7) becomes Mid(s, 2,
                ' 5) = "1|0|1".
                ls_Temp = Mid(ls_Temp, 2, ls_Temp.Length - 2)
            End If
            Loopmax = Len(Trim(ls_Temp)) - 1
            ' With "1|0|1", Loopmax is 4, so positions 0, 2 and 4 give array(0)=1, array(1)=0 and
            ' array(2)=1. Posn_Math starts at zero and advances once per pair.
            For Loopvar = 0 To Loopmax Step 2
                Try
                    'This is in a try catch to handle the case when the new module is not yet listed on ADMIN_MODULE table
                    array(Posn_Math) = "1"
                Catch
                End Try
                Try
                    array(Posn_Math) = ls_Temp.Substring(Loopvar, 1)
                Catch
                End Try
                Posn_Math = Posn_Math + 1
            Next Loopvar

            ' A zero in the first slot ends the response here, before the remaining flags are set.
            If array(0) = 0 Then Session("AllowToUse_Estimate") = False
            If Session("AllowToUse_Estimate") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
            If array(1) = 0 Then Session("AllowUpdate_Estimate") = False
            If array(2) = 0 Then Session("AllowDelete_Estimate") = False
            If array(3) = 0 Then Session("AllowAddNew_Estimate") = False
            If array(4) = 0 Then Session("DeleteRow_Estimate") = False
            If array(5) = 0 Then Session("AllowReadUpdateDelete_Estimate") = False
            If array(6) = 0 Then Session("AllowPrint_Estimate") = False
            If array(7) = 0 Then Session("AllowUpdateApproved_Estimate") = False

            If array(9) = 0 Then Session("AllowSubmit_Estimate") = False
            If array(10) = 0 Then Session("AllowApprove_Estimate") = False

            'Bill and cost security
            'CHECK OVERIDE
            If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                ' For the BAS and LITE product flavours employee control is always skipped;
                ' otherwise a zero in slot 8 turns the skip off.
                Session("giEstimate_SkipEmployeeControl") = True
            Else
                Session("giEstimate_SkipEmployeeControl") = array(8) <> 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Update rights drive both Update and Save, and print rights drive both print links and Email.
    ''' The read-update-delete, update-approved and submit flags are not applied here.
    ''' </summary>
    Private Sub fp_SetEstimateSecurity()
        lnkUpdate.Enabled = Session("AllowUpdate_Estimate")
        lnkDeleteEstimate.Enabled = Session("AllowDelete_Estimate")
        lnkNew.Enabled = Session("AllowAddNew_Estimate")
        lnkDelete.Enabled = Session("DeleteRow_Estimate")
        lnkSave.Enabled = Session("AllowUpdate_Estimate")
        lnkPrintEst.Enabled = Session("AllowPrint_Estimate")
        lnkPrintEditTB.Enabled = Session("AllowPrint_Estimate")
        lnkEmail.Enabled = Session("AllowPrint_Estimate")
        chkApprove.Enabled = Session("AllowApprove_Estimate")
    End Sub
#End Region

#Region "Special Functions"
    ''' <summary>
    ''' Each block applies only when its custom label is non-empty. Appending "" turns a missing
    ''' Session entry into an empty string so it is skipped.
    ''' </summary>
    Private Sub fp_EstimateCustomLabel()
        If Session("Estimate_CustomLabel") & "" <> "" Then
            ' Long captions are cut to 12 characters, e.g. "Quotation Request" becomes "Quotation
            ' Re ID:".
            lblEstimateID.Text = Left(Session("Estimate_CustomLabel"), 12) & " ID:"
        End If
        If Session("Budget_CustomLabel") & "" <> "" Then
            lnkbtnshowbudget.Text = "Show " & Session("Budget_CustomLabel") & "..."
        End If
        If Session("Estimate_CustomLabel") & "" <> "" Then
            lnkNew.ToolTip = "Create new " & Session("Estimate_CustomLabel")
            lnkDelete.ToolTip = "Delete selected " & Session("Estimate_CustomLabel") & " item"
            lnkDeleteEstimate.ToolTip = "Delete " & Session("Estimate_CustomLabel")
            lnkDeleteEstimate.Text = "Del " & Session("Estimate_CustomLabel")
            lnkUpdate.ToolTip = "Update " & Session("Estimate_CustomLabel")
            lnkCreatebudget.ToolTip = "Convert current " & Session("Estimate_CustomLabel") & " to budget"
            If Session("Budget_CustomLabel") & "" <> "" Then
                ' When a budget label also exists it replaces the tooltip set just above.
                lnkCreatebudget.ToolTip = "Convert current " & Session("Estimate_CustomLabel") & " to " & Session("Budget_CustomLabel")
            End If
            lnkPrintEst.ToolTip = "Print " & Session("Estimate_CustomLabel") & " reports"
        End If
        'Labels
        If Session("Activity_CustomLabel") & "" <> "" Then
            lblAC.Text = Session("Activity_CustomLabel") & ":"
            lblActivityGrp.Text = Session("Activity_CustomLabel") & " Group:"
            gridService.Columns(2).HeaderText = Session("Activity_CustomLabel")
        End If
        'Labels
        If Session("EC_CustomLabel") & "" <> "" Then
            lblEC.Text = Session("EC_CustomLabel") & ":"
            lblExpGrp.Text = Session("EC_CustomLabel") & " Group:"
            GridExpense.Columns(2).HeaderText = Session("EC_CustomLabel")
            Label2.Text = Session("EC_CustomLabel") & " Total:"
            ' "Expense" is pluralised to "Expenses" and any other label is used as it is. The next
            ' line cuts the text to 11 characters.
            lnkExpenses.Text = IIf(Session("EC_CustomLabel") = "Expense", "Expenses", Session("EC_CustomLabel") & "") 'show the Expense Control name if client changed it.
            lnkExpenses.Text = Left(lnkExpenses.Text, 11)
            lnkExpenses.ToolTip = Session("EC_CustomLabel")
        End If
        If Session("Activity_CustomLabel") & "" <> "" And Session("EC_CustomLabel") & "" <> "" Then
            lnkSave.ToolTip = "Save new " & Session("Activity_CustomLabel") & "/" & Session("EC_CustomLabel")
        End If
        ' These calls fill the ViewState captions that the Lbl1Other lines below read, so they
        ' must run first.
        fp_GetEstimateCustomTypesActivity()
        fp_GetEstimateCustomTypesExpense()
        ' The activity routine always writes a default caption first, so each label ends up
        ' showing the table caption or "CustomN" followed by ":".
        Lbl1Other1.Text = IIf(IsNothing(Me.ViewState("EstimateActivity_CustomLabel_Other1")), Lbl1Other1.Text, Me.ViewState("EstimateActivity_CustomLabel_Other1"))
        Lbl1Other1.Text = Lbl1Other1.Text & ":"

        Lbl1Other2.Text = IIf(IsNothing(Me.ViewState("EstimateActivity_CustomLabel_Other2")), Lbl1Other2.Text, Me.ViewState("EstimateActivity_CustomLabel_Other2"))
        Lbl1Other2.Text = Lbl1Other2.Text & ":"

        Lbl1Other3.Text = IIf(IsNothing(Me.ViewState("EstimateActivity_CustomLabel_Other3")), Lbl1Other3.Text, Me.ViewState("EstimateActivity_CustomLabel_Other3"))
        Lbl1Other3.Text = Lbl1Other3.Text & ":"

    End Sub
    ''' <summary>
    ''' Defaults to captions "Custom1" to "Custom3" of type "String", then overrides them from
    ''' CustomLabel rows for the Estimate table. Field names are matched case-insensitively, and if
    ''' rows repeat a name the last one read wins.
    ''' </summary>
    Private Sub fp_GetEstimateCustomTypesActivity()
        Dim myReader As IDataReader = Nothing
        Dim lsSQL As String = String.Empty
        '*****Populating custom Labels*****
        Me.ViewState("EstimateActivity_CustomLabel_Other1") = "Custom1"
        Me.ViewState("EstimateActivity_CustomLabel_Other2") = "Custom2"
        Me.ViewState("EstimateActivity_CustomLabel_Other3") = "Custom3"
        'For getting the Data type of Custom Fields
        Me.ViewState("Other1TypeEstimateActivity") = "String"
        Me.ViewState("Other2TypeEstimateActivity") = "String"
        Me.ViewState("Other3TypeEstimateActivity") = "String"
        'created customlabel table for back end. This table are used to add custom labels
        'on front end
        lsSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel" & _
                " WHERE cTableName = 'Estimate'"
        Try
            myReader = gf_ExecuteReader(lsSQL, Session("cnGlobal"))
            Do While myReader.Read
                Select Case CStr(myReader("cFieldName")).ToUpper
                    Case "OTHER1"
                        'If the custom caption is null then don't overrite the text property of label
                        If Not IsDBNull(myReader("cFieldCaption")) Then
                            Me.ViewState("EstimateActivity_CustomLabel_Other1") = myReader("cFieldCaption")
                        End If
                        Me.ViewState("Other1TypeEstimateActivity") = myReader("cFieldType") & ""
                    Case "OTHER2"
                        'If the custom caption is null then don't overrite the text property of label
                        If Not IsDBNull(myReader("cFieldCaption")) Then
                            Me.ViewState("EstimateActivity_CustomLabel_Other2") = myReader("cFieldCaption")
                        End If
                        Me.ViewState("Other2TypeEstimateActivity") = myReader("cFieldType") & ""
                    Case "OTHER3"
                        'If the custom caption is null then don't overrite the text property of label
                        If Not IsDBNull(myReader("cFieldCaption")) Then
                            Me.ViewState("EstimateActivity_CustomLabel_Other3") = myReader("cFieldCaption")
                        End If
                        Me.ViewState("Other3TypeEstimateActivity") = myReader("cFieldType") & ""
                End Select
            Loop
            '*****End of Populating Custom Labels*****
        Catch ex As Exception
            ' A query or read error is reported here and the defaults set above stay in place.
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' The Finally block runs on both success and failure.
            gp_CloseReader(myReader)
            lsSQL = Nothing
        End Try
    End Sub

#End Region
End Class
