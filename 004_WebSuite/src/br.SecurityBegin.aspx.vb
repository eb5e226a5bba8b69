' Builds the billing review grid and decides what the current user may do on it. cmdBegin_Click
' resets the shared page state, has fp_CreateDataStructure define the columns of
' f_dtBillingReview, lets fp_GenerateBills fill the table, binds it to gridBR, and then warns
' about unapproved time and expense records. Only when the grid has rows does it call
' fp_GetBRSecurity, which turns a per-user pipe-separated settings string into Session permission
' flags and disables the process, draft and print links. Page_PreRender wires the ID boxes and
' list links to client script on every render, and the refresh link saves display settings before
' rebuilding.
Imports BQTimeLock2015Netx64.MySession
Imports MeldaZa
Imports BQTimeLock2015Netx64
Imports System.Web
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI

Partial Public Class br
    Inherits BasePage

    ''' <summary>
    ''' Ends the response when the main billing-review permission is off. Otherwise every flag
    ''' starts as allowed, and only when security is on are flags lowered where the user's settings
    ''' string holds 0 at their position. The session flags written here are read elsewhere,
    ''' including by Page_PreRender's list links.
    ''' </summary>
    Private Sub fp_GetBRSecurity(ByVal UID As String)

        Dim li_Bill As Short
        ' Fourteen slots, indexes 0 to 13, one per permission position. Each string "1" converts
        ' to Byte 1, so a position the settings string does not reach stays allowed.
        Dim lby_View(13) As Byte
        Dim li_Temp As Short
        Dim ls_GroupData As String

        ' Response.End stops the request here, so a user without main access gets none of the
        ' flags below.
        If Session("MainSecurity_BR") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' These are the defaults; with security off every one of them stays True.
        Session("AllowToUse_BR") = True
        Session("AllowUpdate_BR") = True
        Session("AllowToBill_BR") = True
        Session("ViewTD_BR") = True
        Session("AllowBillOtherMgrs_BR") = True
        Session("ViewExpDetails_BR") = True
        Session("UpdateMemo_BR") = True
        Session("AllowPrintProc_BR") = True
        Session("AllowPrint_BR") = True
        Session("ApplyRetainer_BR") = True
        Session("ApplyDiscount_BR") = True
        Session("AllowCreateDraftInv_BR") = True
        Session("giBR_SkipEmployeeControl") = True

        For li_Bill = 0 To 13
            lby_View(li_Bill) = "1"
        Next li_Bill

        '   Check if security is on
        If Session("gb_SecurityOn") = True Then
            ' Fetches the category 4 settings for this user, returned as values separated by
            ' pipes.
            ls_GroupData = gf_GetSecuritySettings(4, UID, Session("cnGlobal"), True, False)

            ' Fills empty fields with 1. Matches do not overlap, so one pass turns "|||" into
            ' "|1||", which is why the call is repeated. For example, "|0||1|" becomes "|0|1|1|".
            ls_GroupData = ls_GroupData.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' Drops the leading pipe and the last character, so "|0|1|1|" becomes "0|1|1" and the
            ' values then sit at even character positions.
            If "|" = Left(ls_GroupData, 1) Then
                ls_GroupData = Mid(ls_GroupData, 2, ls_GroupData.Length - 2)
            End If
            ' Steps over even positions 0, 2, 4 and so on, while li_Temp counts slots from 0. For
            ' "0|1|1", slot 0 gets 0 and slots 1 and 2 get 1. Each value must be one character
            ' wide, or later slots shift.
            For li_Bill = 0 To CShort(Len(Trim(ls_GroupData)) - 1) Step 2
                'Keep 1 if the value is whitespace or null
                Try
                    ' Sets the slot to 1 before the real assignment. If the character cannot
                    ' convert to Byte, the slot keeps allowing. Past slot 13 both assignments
                    ' throw and are swallowed, so extra values are dropped.
                    lby_View(CShort((li_Temp))) = "1"
                Catch
                End Try
                Try
                    lby_View(CShort((li_Temp))) = ls_GroupData.Substring(CInt(li_Bill), 1)
                Catch
                End Try

                li_Temp = li_Temp + CShort(1)
            Next

            'Check if this person has access to use Billing Review Processing
            If lby_View(0) = 0 Then
                Session("AllowToUse_BR") = False
            End If
            ' A user denied use is stopped the same way as one without main access.
            If Session("AllowToUse_BR") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            ' Slots 1 to 11 map in order to the flags below. A 0 only lowers a flag; nothing here
            ' raises one.
            If lby_View(1) = 0 Then
                Session("AllowUpdate_BR") = False
            End If
            If lby_View(2) = 0 Then
                Session("AllowToBill_BR") = False
            End If
            If lby_View(3) = 0 Then
                Session("ViewTD_BR") = False
            End If
            If lby_View(4) = 0 Then
                Session("AllowBillOtherMgrs_BR") = False
            End If
            If lby_View(5) = 0 Then
                Session("ViewExpDetails_BR") = False
            End If
            If lby_View(6) = 0 Then
                Session("UpdateMemo_BR") = False
            End If
            If lby_View(7) = 0 Then
                Session("AllowPrintProc_BR") = False
            End If
            If lby_View(8) = 0 Then
                Session("AllowPrint_BR") = False
            End If
            If lby_View(9) = 0 Then
                Session("ApplyRetainer_BR") = False
            End If
            If lby_View(10) = 0 Then
                Session("ApplyDiscount_BR") = False
            End If
            If lby_View(11) = 0 Then
                Session("AllowCreateDraftInv_BR") = False
            End If

            ' For the BAS and LITE product flavors, slot 12 is ignored and employee control is
            ' always skipped. Otherwise any nonzero slot 12 converts to True.
            If gs_ProdFlavor = "BAS" OrElse gs_ProdFlavor = "LITE" Then
                Session("giBR_SkipEmployeeControl") = True
            Else
                Session("giBR_SkipEmployeeControl") = CBool(lby_View(12)) 'if skip the flag
            End If


            ' Turning billing off disables both process links. The draft block below runs
            ' afterwards, though, so lnkProcessDraft ends up set by the draft flag alone.
            If Session("AllowToBill_BR") = False Then
                lnkProcess.Enabled = False
                lnkProcessDraft.Enabled = False
            End If

            If Session("AllowPrint_BR") = False Then
                lnkPrint.Enabled = False
            End If

            If Session("AllowCreateDraftInv_BR") = False Then
                lnkProcessDraft.Enabled = False
            Else
                lnkProcessDraft.Enabled = True
            End If

        End If

    End Sub


    ''' <summary>
    ''' Runs on each render, so the client attributes follow the current view-by selection and the
    ''' session flags.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender


        ' The ID boxes query matches with GetItemsBR on each key release, with the browser's own
        ' autocomplete off, and hide the match list when focus leaves.
        txtIDFrom.Attributes.Add("onkeyup", "javascript:GetItemsBR(this,'cmbViewBy',event)")
        txtIDFrom.Attributes.Add("autocomplete", "off")
        txtIDFrom.Attributes.Add("onblur", "javascript:hideListboxBR('lstMatch','txtIDFrom')")
        txtIDTo.Attributes.Add("onkeyup", "javascript:GetItemsBR(this,'cmbViewBy',event)")
        txtIDTo.Attributes.Add("autocomplete", "off")
        txtIDTo.Attributes.Add("onblur", "javascript:hideListboxBR('lstMatch','txtIDTo')")

        ' In view-by index 7, the list links toggle a "*" in the box and pass it to GetItemsBR; a
        ' second click clears it. Other views open the full list through GetFullList and pass the
        ' skip-employee-control flag as the text "True" or "False".
        If cmbViewBy.SelectedIndex = 7 Then
            lnkListIDFrom.Attributes.Add("onclick", "javascript:if(document.getElementById('txtIDFrom').value=='*') document.getElementById('txtIDFrom').value=''; else{ document.getElementById('txtIDFrom').value='*'; document.getElementById('txtIDFrom').focus();} GetItemsBR(document.getElementById('txtIDFrom'),'cmbViewBy',event);")
            lnkListIDTo.Attributes.Add("onclick", "javascript:if(document.getElementById('txtIDTo').value=='*') document.getElementById('txtIDTo').value=''; else{ document.getElementById('txtIDTo').value='*';document.getElementById('txtIDTo').focus();} GetItemsBR(document.getElementById('txtIDTo'),'cmbViewBy',event)")
        Else
            lnkListIDTo.Attributes.Add("onclick", "javascript:GetFullList(SetList('txtIDTo','cmbViewBy','" & Session("giBR_SkipEmployeeControl") & "'),'divFullList','txtIDTo',false);")
            lnkListIDFrom.Attributes.Add("onclick", "javascript:GetFullList(SetList('txtIDFrom','cmbViewBy','" & Session("giBR_SkipEmployeeControl") & "'),'divFullList','txtIDFrom',false);")
        End If

        Dim ls_ProjectID As String
        ls_ProjectID = ""
        If cmbViewBy.SelectedIndex = 4 Then
            ls_ProjectID = txtIDFrom.Text
        End If
        ' Takes txtIDFrom from the posted request values rather than the control, so the journal
        ' opens for the ID of the last post, URL-encoded. Returning false stops the link from
        ' posting back.
        lnkViewjournal.Attributes.Add("onClick", "javascript:var Nwnd=window.open('../Project/ProjectJournal.aspx?jProjectID=" & Server.UrlEncode(Request.Params("txtIDFrom")) & "&ViewBy=4','BillingJournal','status=0,top=50,left=50,toolbar=0,width=980,height=650,scrollbars=0,resizable=0');  Nwnd.focus(); return false;")

    End Sub


    Protected Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click

        fp_Refresh()
    End Sub

    ''' <summary>
    ''' Saves display settings before the grid is rebuilt. Tracked expense edits are cleared
    ''' afterwards, since the rows they referred to have been regenerated, and the From/To text is
    ''' refilled last.
    ''' </summary>
    Private Sub fp_Refresh()

        fp_SaveDisplaySettings()
        cmdBegin_Click()
        'Clear the Rows with modified expense 
        Me.ViewState("ExpenseModified") = ""
        Session("RowsWithModifiedExp") = ""


        fp_FillFromToAjaxText()

    End Sub


    ''' <summary>
    ''' When pMessageDisplayed is True, the unapproved-records confirm is not raised again, though
    ''' the counts are still cleared.
    ''' </summary>
    Sub cmdBegin_Click(Optional ByVal pMessageDisplayed As Boolean = False)
        Dim lsMessage As String

        ' Cuts the retainer arrays back to one element so values from the previous run do not
        ' reach fp_GenerateBills.
        ReDim fd_ClientRetainerMinus(0)
        ReDim fs_ClientRetainerMinusClient(0)

        ' Creates a fresh table on each run. fp_CreateDataStructure must add the columns before
        ' fp_GenerateBills adds rows.
        f_dtBillingReview = Nothing
        f_dtBillingReview = New DataTable
        gridBR.DataSource = Nothing
        Session("ResetTEEL") = True
        Session("BR_TEDProjectID") = Nothing
        fp_CreateDataStructure()

        'Go Generate bills
        fp_GenerateBills()

        gridBR.DataSource = f_dtBillingReview
        gridBR.DataBind()

        'Make the Row Buffer dirty so that pressing return on ID fields for the next 
        'run doesn't give the Dirty buffer confirmation alert.
        If f_dtBillingReview IsNot Nothing AndAlso f_dtBillingReview.Rows.Count > 0 Then
            ' Marks the buffer dirty both in the hidden field and in the client-side variable,
            ' using custom message number 2.
            txtBufferState.Value = "-1"
            Page.ClientScript.RegisterStartupScript(GetType(br), "MakeBRBufferDirty", "<script language=Javascript> isBufferDirty = -1; gi_DirtyBufferCustomMessageNum = 2; </script>")
        End If

        lsMessage = ""

        ' An empty count or "0" means no unapproved time records were found, and no text is added.
        If fs_UnApprovedTE = "" Or fs_UnApprovedTE = "0" Then
        Else
            lsMessage = Session("gs_MyProductName") & " found " & fs_UnApprovedTE & " Un-Approved Time Records that are within the time"
            lsMessage = lsMessage & " period that you are billing for. Time entries must be Approved before they can be"
            lsMessage = lsMessage & " processed for billing."
            fs_UnApprovedTE = ""
        End If

        If fs_UnApprovedEL = "" Or fs_UnApprovedEL = "0" Then
        Else

            ' With no time message, the expense text starts the message; otherwise it is appended
            ' on a new line and worded with "also".
            If lsMessage = "" Then
                lsMessage = lsMessage & vbNewLine
                lsMessage = Session("gs_MyProductName") & " found " & fs_UnApprovedEL & " Un-Approved Expense Record(s) that are within the time"
                lsMessage = lsMessage & " period that you are billing for. Expense entries must be Approved before they can be"
                lsMessage = lsMessage & " processed for billing" & vbNewLine

            Else
                lsMessage = lsMessage & vbNewLine
                lsMessage += Session("gs_MyProductName") & " also found " & fs_UnApprovedEL & " Un-Approved Expense Record(s) that are within the time"
                lsMessage = lsMessage & " period that you are billing for." & vbNewLine
            End If
        End If
        ' Clears both counts so the next run starts from none.
        fs_UnApprovedTE = "" : fs_UnApprovedEL = ""
        If pMessageDisplayed = False Then
            If lsMessage <> vbNullString Then
                Dim sTemp As String
                ' Saves the current filter as six fields joined by Chr(254): view-by index, ID
                ' from, ID to, period index, date from and date to.
                sTemp = cmbViewBy.SelectedIndex
                sTemp = sTemp & Chr(254) & txtIDFrom.Text
                sTemp = sTemp & Chr(254) & txtIDTo.Text
                sTemp = sTemp & Chr(254) & cmbPeriod.SelectedIndex
                sTemp = sTemp & Chr(254) & txtDateFrom.Text
                sTemp = sTemp & Chr(254) & txtDateTo.Text
                Session("ls_settings") = sTemp
                lsMessage &= vbCrLf & "Click OK to view Un-Approved Time and Expense records."
                'To avoid ObjectReference null error encoding string.
                BQJavaScriptGlobalLib.Confirm(HttpUtility.JavaScriptStringEncode(lsMessage), "hid_ShowUnapprovedTEEL")
                Session("MessageDisplayed") = True
            End If
        End If
        ' Security is applied only when the grid has rows. With an empty result, the session flags
        ' are not refreshed and the links keep their current state.
        If gridBR.Rows.Count > 0 Then
            fp_GetBRSecurity(CStr(Session("gs_UserID")))
        End If

        fb_TEDetailsClicked = False
        fb_ELDetailsClicked = False
        If fb_DeleteJournalEntries = True Then
            ' Deletes journal rows whose LinkID ends with "{}".
            Dim ls_SQL As String = "DELETE FROM ProjectJournal WHERE LinkID Like '%{}'"
            gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
        End If
    End Sub

    ''' <summary>
    ''' Defines every column of f_dtBillingReview, then binds the still-empty table so the grid has
    ''' its columns before rows exist. BillablePercent is a computed column: when ContractAmount is
    ''' above 0, it takes AmtBilled plus AmtNextDue, subtracts the listed billed-to-date, extra, tax
    ''' and fixed-fee amounts, adds Discount and Retainer, divides by ContractAmount and multiplies
    ''' by 100. Otherwise it is null. For example, ContractAmount 1000, AmtBilled 200, AmtNextDue
    ''' 100, all others 0 and Discount and Retainer "0" give 30.
    ''' </summary>
    Private Sub fp_CreateDataStructure()

        f_dtBillingReview.Columns.Add("G", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("Inv", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("ProjectPONum", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("ProjectID", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("Description", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("ContractType", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("ContractAmount", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("DueDate", Type.GetType("System.DateTime"))
        f_dtBillingReview.Columns.Add("AmtBilled", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("AmtPaid", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("AmtOwed", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("Hrs", Type.GetType("System.Single"))
        f_dtBillingReview.Columns.Add("AmtBillable", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("Exp", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("RetPaid", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("RetApply", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("RetAvail", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("ClientRetAvail", Type.GetType("System.Double"))

        ' Discount and Retainer are string columns; the BillablePercent expression converts them
        ' to Double.
        f_dtBillingReview.Columns.Add("Discount", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("Retainer", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("RetainageAmt", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("RetainageTillDate", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("MaxRetainageAmt", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("FixedFeeAmt", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("AmtNextDue", Type.GetType("System.Double"))
        ' Bill and Joint hold per-row checkbox states as Booleans.
        f_dtBillingReview.Columns.Add("Bill", Type.GetType("System.Boolean"))
        f_dtBillingReview.Columns.Add("Joint", Type.GetType("System.Boolean"))

        f_dtBillingReview.Columns.Add("ClientID", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("ParentProject", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("PhaseDescription", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("ProjectStatus", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("ProjMgr", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("ClassID", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("Row", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("BillSched", Type.GetType("System.Boolean"))
        f_dtBillingReview.Columns.Add("BSDCounter", Type.GetType("System.String"))

        f_dtBillingReview.Columns.Add("Memo", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("Memo2", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("FixedFeeAmtBilledtoDate", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("ServiceAmt", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("ExpAmt", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("ServiceTaxAmt", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("ExpTaxAmt", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("ProjJointFlag", Type.GetType("System.Boolean"))
        'This is a hidden column used to capture invoice date from projectjournal table,
        'which is consumed by project journal setup screen
        f_dtBillingReview.Columns.Add("InvDate", Type.GetType("System.DateTime"))
        'Stores the Client Contact (CliConID) for invoice processing
        f_dtBillingReview.Columns.Add("CliConID", Type.GetType("System.String"))

        'New columns for main service and main expense tax amt in datatable
        f_dtBillingReview.Columns.Add("MainServiceTaxAmt", Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("MainExpenseTaxAmt", Type.GetType("System.Double"))

        ' MST and MET sit beside MainServiceTaxAmt and MainExpenseTaxAmt. Only their
        ' billed-to-date counterparts enter BillablePercent.
        f_dtBillingReview.Columns.Add("MST", System.Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("MET", System.Type.GetType("System.Double"))

        f_dtBillingReview.Columns.Add("TermID", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("WUD", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("PercentComplete", System.Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("TotalLabour", System.Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("TotalExpense", System.Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("ServiceAmtBilledtoDate", System.Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("ExpAmtBilledtoDate", System.Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("ServiceTaxAmtBilledtoDate", System.Type.GetType("System.Double"))

        f_dtBillingReview.Columns.Add("MSTBilledToDate", System.Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("METBilledToDate", System.Type.GetType("System.Double"))

        f_dtBillingReview.Columns.Add("ExpTaxAmtBilledToDate", System.Type.GetType("System.Double"))


        f_dtBillingReview.Columns.Add("TaxAmt", System.Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("ExtraAmount", System.Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("ExtraAmountBilledToDate", System.Type.GetType("System.Double"))

        f_dtBillingReview.Columns.Add("ExtraTaxAmount", System.Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("ExtraExpAmount", System.Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("ExtraExpTaxAmount", System.Type.GetType("System.Double"))

        f_dtBillingReview.Columns.Add("ExtraTaxAmtBilledToDate", System.Type.GetType("System.Double"))

        f_dtBillingReview.Columns.Add("ExtraExpAmountBilledToDate", System.Type.GetType("System.Double"))
        f_dtBillingReview.Columns.Add("ExtraExpTaxAmtBilledToDate", System.Type.GetType("System.Double"))

        'New columns for currency ID, AR and income account ID
        f_dtBillingReview.Columns.Add("CurrencyID", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("ARAccountID", Type.GetType("System.String"))
        f_dtBillingReview.Columns.Add("IncomeAccountID", Type.GetType("System.String"))

        'Added new column for calculate percentage into billing review screen.
        f_dtBillingReview.Columns.Add("BillablePercent", Type.GetType("System.Double"), "IIf(ContractAmount > 0,(((AmtBilled+AmtNextDue-MSTBilledToDate-METBilledToDate-FixedFeeAmtBilledtoDate-ExtraExpAmountBilledToDate-ExtraExpTaxAmtBilledToDate-ExtraAmountBilledToDate-ExtraTaxAmount-ExtraExpAmount-ExtraExpTaxAmount-ExtraAmount-MainExpenseTaxAmt-MainServiceTaxAmt-FixedFeeAmt+Convert(Discount, 'System.Double')+Convert(Retainer, 'System.Double'))/ContractAmount)*100) , NULL)")

        'Use project custom label-1 instead of Project ID.
        If Session("gs_Project_CusLabels_0") & "" <> "" Then
            ' Appending & "" makes a missing session value compare as empty, so the header of grid
            ' column 2 changes only when the first project custom label is set.
            gridBR.Columns(2).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
        End If
        ' Binds the empty table here; cmdBegin_Click binds again once fp_GenerateBills has added
        ' rows.
        gridBR.DataSource = f_dtBillingReview
        gridBR.DataBind()
    End Sub

End Class
