Imports System.Web.UI.WebControls

Partial Public Class ManualInvoice
    Inherits BasePage

    'ManInvDetails variables

    Private Sub fp_AutoAssignProjectIncomeAccount()
        ' Walks every row in the grid's Items collection whose type is Item, AlternatingItem or
        ' EditItem, so a row of type SelectedItem keeps its income account. Each such row gets one
        ' account in this order: the project-wide account in ViewState, then the account looked up
        ' for the row's item ID, then the default income account. Any exception, such as a
        ' SelectedValue that is not in the dropdown's list, goes to gp_ExceptionHandler and stops
        ' the loop, so later rows keep their old choice.
        Try
            Dim li_CRow As Integer
            Dim ls_itemID As String

            For li_CRow = 0 To grdManualInv.Items.Count - 1
                If grdManualInv.Items(li_CRow).ItemType = ListItemType.Item Or _
                   grdManualInv.Items(li_CRow).ItemType = ListItemType.EditItem Or _
                   grdManualInv.Items(li_CRow).ItemType = ListItemType.AlternatingItem Then

                    ' A project account in ViewState overrides every row, even rows that have
                    ' their own item ID.
                    If Me.ViewState("ProjectIncomeAccountID") IsNot Nothing Then
                        CType(grdManualInv.Items(li_CRow).FindControl("DDIncAccntID"), DropDownList).SelectedValue = Me.ViewState("ProjectIncomeAccountID")
                    Else
                        ls_itemID = CType(grdManualInv.Items(li_CRow).FindControl("txtNewItemID"), TextBox).Text
                        ' An empty item ID means the row has no item to look up, so it gets the
                        ' default income account.
                        If Not ls_itemID = "" Then
                            CType(grdManualInv.Items(li_CRow).FindControl("DDIncAccntID"), DropDownList).SelectedValue = fp_GetItemIncomeAccountID(ls_itemID)
                        Else
                            CType(grdManualInv.Items(li_CRow).FindControl("DDIncAccntID"), DropDownList).SelectedValue = mdlGProc.ccDefaultIncomeAccount
                        End If
                    End If
                End If
            Next li_CRow
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Works like fp_AutoAssignProjectIncomeAccount, but for the expense dropdown. It uses the
    ''' ViewState key ProjectExpenseAccountID, the item expense lookup and the default expense
    ''' account. An error likewise ends the walk at the failing row.
    ''' </summary>
    Private Sub fp_AutoAssignProjectExpenseAccount()
        Try
            Dim li_CRow As Integer
            Dim ls_itemID As String

            For li_CRow = 0 To grdManualInv.Items.Count - 1
                If grdManualInv.Items(li_CRow).ItemType = ListItemType.Item Or _
                   grdManualInv.Items(li_CRow).ItemType = ListItemType.EditItem Or _
                   grdManualInv.Items(li_CRow).ItemType = ListItemType.AlternatingItem Then

                    If Me.ViewState("ProjectExpenseAccountID") IsNot Nothing Then
                        CType(grdManualInv.Items(li_CRow).FindControl("ddExpAccntID"), DropDownList).SelectedValue = Me.ViewState("ProjectExpenseAccountID")
                    Else
                        ls_itemID = CType(grdManualInv.Items(li_CRow).FindControl("txtNewItemID"), TextBox).Text
                        If Not ls_itemID = "" Then
                            CType(grdManualInv.Items(li_CRow).FindControl("ddExpAccntID"), DropDownList).SelectedValue = fp_GetItemExpenseAccountID(ls_itemID)
                        Else
                            CType(grdManualInv.Items(li_CRow).FindControl("ddExpAccntID"), DropDownList).SelectedValue = mdlGProc.ccDefaultExpenseAccount
                        End If
                    End If
                End If
            Next li_CRow
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Toggling the filters checkbox resets the form through fp_NewMInvoice, which is the same call
    ''' Page_Load makes on the first request.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(sender As Object, e As EventArgs) Handles chkFilters.CheckedChanged
        fp_NewMInvoice()
    End Sub

    ''' <summary>
    ''' The two link handlers only forward the click to fp_TD_Click and fp_ED_Click.
    ''' </summary>
    Protected Sub lnkTD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkTD.Click
        fp_TD_Click()
    End Sub

    Protected Sub lnkExpDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkExpDetails.Click
        fp_ED_Click()
    End Sub

    ''' <summary>
    ''' Stops an expired session and a user without the billing module. On the first request it
    ''' gives the page its own session key for the entries it marks, builds the grid's table, the
    ''' account list, the labels and the combos, starts a new invoice with the user's last build
    ''' dates, applies the security settings, and builds the invoice from the budget or estimate
    ''' that the budget and estimate pages name in the link.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The code treats a session whose stored ID differs from the current SessionID as expired.
        ' Response.End stops the request here, so the security check and the rest of the load
        ' never run for it.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Security is read on every request, postbacks included, before the first-request block
        ' below.
        fp_GetBRSecurity(Session("gs_UserID"))

        ' Sends the culture's short date pattern to the client in lower case with a two-digit
        ' year. For example, "M/d/yyyy" becomes "m/d/yy" and "dd.MM.yyyy" becomes "dd.mm.yy".
        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower.Replace("yyyy", "yy")

        If Not Page.IsPostBack Then
            ' A new key is made on each first load. Two open copies of the page share one session,
            ' so the copy loaded last overwrites Session("ManInv_SessionGUID").
            ManInv_SessionGUID = Guid.NewGuid
            Session("ManInv_SessionGUID") = ManInv_SessionGUID

            fp_MICustomLabels()
            fp_CreateDataStructure()
            fp_FillAccountCombos()
            fp_NewMInvoice()
            fp_GetLastUserInfo()
            fp_ImplementSecurity()

            ' A missing query key returns Nothing, which VB compares equal to "". BudgetID wins
            ' when both keys are given, and EstimateID is used only when BudgetID is absent or
            ' empty.
            If Request.QueryString("BudgetID") <> "" Then
                fp_CreateInvFromBudget(Request.QueryString("BudgetID"))
                fp_SetPannelLoadFromVisible()
            ElseIf Request.QueryString("EstimateID") <> "" Then
                fp_CreateInvFromEstimate(Request.QueryString("EstimateID"))
                fp_SetPannelLoadFromVisible()
            End If
        End If
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Runs after all postback event handlers, so the attributes it adds see the page state
        ' those handlers left.
        fp_AddControlAttributes()
    End Sub

    Protected Sub lnkClose_Click(sender As Object, e As EventArgs) Handles lnkClose.Click
        ' Display settings are saved and the TE/EL reset runs before the method picks which of
        ' three ways to close.
        fp_SaveDisplaySettings()
        gp_ResetTEEL(False)

        Session("ResetTEEL") = False
        Me.MaintainScrollPositionOnPostBack = False
        ' Request.Params covers the query string, form fields, cookies and server variables. Its
        ' string compared with Nothing is also true for "".
        If Request.Params("BgtCalledFrm") <> Nothing AndAlso Request.Params("BgtCalledFrm") = "Estimate" Then
            'This Webpage is being Called from Estimate Webpage
            'Closing the browser for this webpage.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "MyWin", "<script language=Javascript>window.close();</script>")
            ' Both window-close branches leave through Exit Sub, so only the logout branch reaches
            ' the clear of gs_MIFocusID.
            Exit Sub
        ElseIf Session("pBgtCalledFrm") <> Nothing AndAlso Session("pBgtCalledFrm") = "Estimate" Then
            'if user selects another project in Manual Invoice screen then close itself
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "MyWin", "<script language=Javascript>window.close();</script>")
            ' The session flag is cleared once it is used, so a later close on a page opened
            ' another way falls through to the logout branch.
            Session("pBgtCalledFrm") = Nothing
            Exit Sub
        Else
            ' This branch registers its script under the key "Alert Message" instead of "MyWin".
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If
        Session("gs_MIFocusID") = ""
    End Sub

    ''' <summary>
    ''' Removes one detail line from the session table and from every parallel list at the same
    ''' index, then renumbers, recalculates totals, saves and rebinds. The index counts across
    ''' pages. For example, with PageSize 10 on page index 1, clicking the row at ItemIndex 3
    ''' removes data row 13.
    ''' </summary>
    Private Sub fp_DeleteRecord(Optional ByVal e As DataGridCommandEventArgs = Nothing)
        Dim li_iCol As Integer
        Dim li_MIRow As Integer

        ' Called without event arguments, the method does nothing.
        If e Is Nothing Then Exit Sub

        ' The table that is edited is the one held in Session("MInvmyTable"), so the parallel
        ' lists must match that copy row for row.
        f_dtManInv = Session("MInvmyTable")

        ' With no rows there is nothing to remove, and RemoveAt would throw.
        If f_dtManInv.Rows.Count = 0 Then Exit Sub

        'Determine what row of the data file user wants to delete.
        li_iCol = (grdManualInv.CurrentPageIndex * grdManualInv.PageSize) + e.Item.ItemIndex 'row to delete
        'Delete the record associatete with the item clicked
        f_dtManInv.Rows.RemoveAt(li_iCol)
        'ManInvDetails variables
        fs_MIDescription.RemoveAt(li_iCol)
        ' Each of these lists holds one entry per table row. Skipping any one of them would shift
        ' its values onto the wrong lines after this point.
        fs_ItemID.RemoveAt(li_iCol)
        fs_ItemType.RemoveAt(li_iCol)
        fs_MIAmt.RemoveAt(li_iCol)
        fs_PercentComplete.RemoveAt(li_iCol)
        f_AL_IncomeAccountID.RemoveAt(li_iCol)
        f_AL_ExpenseAccountID.RemoveAt(li_iCol)
        fd_MITax.RemoveAt(li_iCol)
        fd_MITaxAmt.RemoveAt(li_iCol)
        fd_MITot.RemoveAt(li_iCol)
        fd_MIPercentCompleteToTal.RemoveAt(li_iCol)
        fb_ExpFlag.RemoveAt(li_iCol)
        fb_Memo.RemoveAt(li_iCol)

        ' Both row pointers move to the row before the deleted one. Deleting row 13 leaves 12, and
        ' deleting row 0 leaves -1.
        fi_LastRowNum = li_iCol - 1
        fi_RowNum = li_iCol - 1

        'Reset the row number to be sure they are ordered by 0,1,2 ...
        For li_MIRow = 0 To f_dtManInv.Rows.Count - 1
            ' ArrayNum is rewritten to match each row's new position. After deleting row 1 of rows
            ' 0–3, the old rows 2 and 3 become 1 and 2.
            f_dtManInv.Rows(li_MIRow).Item("ArrayNum") = li_MIRow
        Next

        ' Totals are recalculated from the lists that were just shortened, before the table is
        ' saved and the grid rebound.
        fp_CalcArrayTotsLoop()

        'Save our edit data file
        Session("MInvmyTable") = f_dtManInv
        'End edit
        grdManualInv.EditItemIndex = -1
        ' EditItemIndex is set to -1 first, so the rebound grid shows no row in edit mode.
        fp_PopulateManualInvoiceGrid(0, False)

    End Sub

    ''' <summary>
    ''' The selected value is used both to load the invoice and as the TransactionID whose memorized
    ''' schedules are counted. The memorize link is shown only when the selected text is non-empty
    ''' and the MemorizedInvoices security setting allows it.
    ''' </summary>
    Protected Sub ddInvNum_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddInvNum.SelectedIndexChanged
        Dim ls_ScheduledMemorizedInvoices As String

        Me.ViewState("lFocusSet") = False

        ' Marks the page as editing an existing invoice instead of building a new one.
        Me.ViewState("EditModeMI") = True

        fp_CreateInvFromExistingInv(ddInvNum.SelectedValue)

        Session("PrevInvoice") = 1
        If ddInvNum.SelectedItem.Text <> "" Then
            lnkMemorize.Visible = gf_GetSingleSecuritySetting(SecurityModuleID.MemorizedInvoices, 1)

            ls_ScheduledMemorizedInvoices = fp_CheckScheduledMemorizedInvoices(ddInvNum.SelectedValue)
            ' The Integer count is held in a String and converted back for the test. A count of 2
            ' produces a confirm box naming "2 time(s)", and a click on Cancel stops the postback.
            If ls_ScheduledMemorizedInvoices > 0 Then
                lnkMemorize.Attributes.Add("onclick", "javascript:return confirm('This Invoice has already been scheduled " & ls_ScheduledMemorizedInvoices & " time(s). Do you want to schedule it again?');")
            Else
                ' Attributes are kept in view state, so this removal stops a previous invoice's
                ' prompt from carrying over to this one.
                lnkMemorize.Attributes.Remove("onclick")
            End If
        Else
            lnkMemorize.Visible = False
        End If
        lnkProjJournal.Visible = True
    End Sub

    ''' <summary>
    ''' Only the "Delete" command removes a row. The footer is then shown again and project classes
    ''' are reassigned over the remaining rows.
    ''' </summary>
    Protected Sub do_Delete(source As Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdManualInv.DeleteCommand

        If e.CommandName = "Delete" Then
            fp_DeleteRecord(e)
            'allow row deletes to set additional users default to TRUE
            grdManualInv.ShowFooter = True
            fp_AutoAssignProjectClass()
        End If

    End Sub

    ''' <summary>
    ''' Flags every TransactionTable row that has the invoice number in txtInv. The flag is 'B' when
    ''' the paid-today amount is non-zero and 'Y' otherwise, so "25" gives 'B' and "0.00" gives 'Y'.
    ''' A paid-today text that CDec cannot convert, such as "", throws to the handler, and no update
    ''' is made.
    ''' </summary>
    Private Sub fp_MarkInvPrinted()
        'Called from fp_PrintManualInv

        Dim ls_Sql As String

        Try

            ls_Sql = "UPDATE TransactionTable "
            If CDec(mskPaidToday.Text) <> 0 Then
                ls_Sql = ls_Sql & "SET TransactionTable.TransactionInvSendBillFlag = 'B' "
            Else
                ls_Sql = ls_Sql & "SET TransactionTable.TransactionInvSendBillFlag = 'Y' "
            End If

            ' Single quotes are doubled so the number stays inside the SQL literal. For example,
            ' A'1 becomes A''1.
            ls_Sql = ls_Sql & " WHERE (TransactionTable.TransactionInvNum = '" & Trim(txtInv.Text).Replace("'", "''") & "');"

            'execute sql
            gf_ExecuteQuery(Session("cnGlobal"), ls_Sql)

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally


        End Try

    End Sub

    ''' <summary>
    ''' Builds the full report path from Session("ReportsPath") and the given name, then calls
    ''' gp_PrintReportNET in "PV" mode with no sort orders, formula fields or parameters. An empty
    ''' report name prints nothing, and any print error goes to gp_ExceptionHandler.
    ''' </summary>
    Private Sub fp_PrintReport(ByVal ls_report As String, Optional ByVal ls_reportSelectioFormula As String = "")
        Dim li_NumOrders As Short
        Dim ls_SortField1 As String
        Dim ls_SortField2 As String
        Dim ls_ReportNameOnReport As String
        Dim ls_ReportNameOnReport2 As String

        Dim larr_FormulaFields() As String 'Holds the passed formula fields
        Dim larr_ParamFields() As String 'Holds the passed report parameters

        Dim ls_ParamName As String = ""
        Dim ls_ParamValue As String

        ls_SortField1 = ""
        ls_SortField2 = ""
        li_NumOrders = 0
        larr_FormulaFields = Nothing
        larr_ParamFields = Nothing
        ls_ReportNameOnReport = ""
        ls_ReportNameOnReport2 = "{?PARAM"
        ls_ParamValue = ""
        If ls_report <> "" Then


            Try

                ls_ReportNameOnReport = Session("ReportsPath") & "\" & ls_report

                Call gp_PrintReportNET("PV", _
                                    ls_ReportNameOnReport, _
                                    ls_reportSelectioFormula, _
                                    li_NumOrders, _
                                    larr_FormulaFields, _
                                    larr_ParamFields, _
                                    "", _
                                    False, _
                                    "", _
                                    False, _
                                    Nothing, _
                                    "", _
                                    False, _
                                    False, _
                                    "", _
                                    Nothing, _
                                    "", _
                                    "")

            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")

            End Try
        End If

    End Sub

    ''' <summary>
    ''' PrintPreview is either "Print" (process) or "Preview". A project must be entered first.
    ''' Print refuses an invoice number that already exists, and Preview refuses one that does not.
    ''' Preview prints at once. Print asks for confirmation through ff_process, marks the invoice,
    ''' starts a new invoice and then prints. Both modes pick the invoice file name and store it
    ''' with the invoice number in Session.
    ''' </summary>
    Private Sub fp_PrintManualInv(ByVal PrintPreview As String, Optional ByVal cConfirmStatus As Boolean = True)
        'Called from Process and preview

        Dim ls_CRAcct As String
        Dim ls_InvoiceFile As String
        Dim ls_InvoiceSQL As String
        Dim ls_Msg As String
        Dim ls_ProjectFile As String
        Dim ls_Sql As String
        Dim ls_InvNumInt As String
        Dim ls_Select As String
        Dim li_Process As Integer

        Try

            ls_InvoiceFile = ""

            'Set Invoice file from user's print route attached to project
            If txtProjectID.Text.Trim = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','You must enter a " & Session("gs_Project_CusLabels_0") & " before processing/Printing/Previewing an invoice.'); </script>")
                Exit Sub
            End If

            If PrintPreview = "Print" Then
                ls_InvoiceSQL = "SELECT TransactionTable.TransactionInvNum FROM TransactionTable "
                ls_InvoiceSQL = ls_InvoiceSQL & "WHERE (TransactionTable.TransactionInvNum = '" & Trim(txtInv.Text).Replace("'", "''") & "');"
                ls_Msg = ""
                ls_InvNumInt = gf_ExecuteQueryScalar(ls_InvoiceSQL, Session("cnGlobal"))
                ' A non-empty scalar means a transaction already uses this number, so processing
                ' stops before anything is written.
                If ls_InvNumInt <> "" Then
                    ls_Msg = "You have entered a duplicate " & Session("Invoice_CustomLabel") & " number." & "\n"
                    ls_Msg += "Please select a different " & Session("Invoice_CustomLabel") & " number."
                    ' The literal "\n" is passed into the message for the client to show as a line
                    ' break.
                    Alert.Show(ls_Msg, "", False, "", Me.Page.Title)
                    Exit Sub
                End If
            End If

            If PrintPreview = "Preview" Then
                ls_InvoiceSQL = "SELECT TransactionTable.TransactionInvNum FROM TransactionTable "
                ls_InvoiceSQL = ls_InvoiceSQL & "WHERE (TransactionTable.TransactionInvNum = '" & Trim(txtInv.Text).Replace("'", "''") & "');"
                ' Here ls_CRAcct receives the stored invoice number. When it is empty, no invoice
                ' exists to preview.
                ls_CRAcct = gf_ExecuteQueryScalar(ls_InvoiceSQL, Session("cnGlobal"))
                If ls_CRAcct = "" Then
                    ls_Msg = "Please select an existing  " & Session("Invoice_CustomLabel") & " to Preview. "
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','" & ls_Msg & "'); </script>")
                    Exit Sub
                End If

                'Build Selection Formula - PREVIEW
                ls_Sql = "{TransactionTable.TransactionInvNum} = '" & ls_CRAcct.Replace("'", "''") & "' AND  ISNULL({TransactionTable.payID})"

                fp_PrintReport("\Manual Invoices\Manual Invoice.rpc", ls_Sql)

            Else

                'Set the order number from order textbox - PROCESS AND PROCESS/PREVIEW  
                ls_CRAcct = txtInv.Text.Trim()

            End If


            'PROCESS AND Process/Preview
            '-----Present the process dialogue box to the user.  Do all the processes.  
            'Then present the Processed dialog to the user.------
            'Process dialogue [YES],[NO] (<no> returns 0)
            'Processed dialogue [OKAY] (both return 1)
            If PrintPreview = "Print" Then
                ' With cConfirmStatus True the user is asked to confirm. A return of 0 (No) ends
                ' the method before any file lookup or update.
                li_Process = ff_process(cConfirmStatus)
                'if they selected no don't continue the process
                If li_Process = 0 Then Exit Sub
            End If

            'Assume default invoice report	(Manual Invoice.rpc)
            ' If the project assigned Custom report exists use that report.
            ls_InvoiceFile = ""
            ls_Sql = "SELECT ProjectMIFile FROM Project WHERE ProjectID = '" & txtProjectID.Text.Trim.Replace("'", "''") & "' AND ProjectMIType = 'Custom';"
            ls_ProjectFile = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
            If ls_ProjectFile <> "" Then
                ' Keeps only the file name after the last backslash. In "C:\Rpt\Custom\Inv A.rpc"
                ' the last backslash is at zero-based index 13; adding 2 gives 1-based position
                ' 15, so Mid returns "Inv A.rpc". With no backslash, -1 + 2 = 1 and the whole
                ' string is kept.
                ls_InvoiceFile = Mid(ls_ProjectFile, ls_ProjectFile.LastIndexOf("\", StringComparison.Ordinal) + 2)
            End If
            'else use the default from system settings
            If ls_InvoiceFile = "" Then
                ' Appending "" turns a Nothing from the settings call into an empty string before
                ' the test.
                ls_InvoiceFile = gf_GetSettings(Session("cnGlobal"), "MODULE_REPORTS_MANUALINV", "", False, "") & ""
                If ls_InvoiceFile = "" Then
                    ls_InvoiceFile = "Manual Invoice.rpc"
                Else
                    ls_InvoiceFile = Mid(ls_InvoiceFile, ls_InvoiceFile.LastIndexOf("\", StringComparison.Ordinal) + 2)
                End If
            End If
            Session("MI_ProjectInvoiceFile") = ls_InvoiceFile
            Session("MI_InvNum") = txtInv.Text.Trim()

            'Actions for PROCESS ONLY and PROCESS AND PREVIEW
            If PrintPreview = "Print" Then
                fp_MarkInvPrinted()
                fp_NewMInvoice()
                ' This test reads txtInv after fp_NewMInvoice has run. The selection formula uses
                ' ls_CRAcct, which was captured before the reset.
                If txtInv.Text <> "" Then
                    'Build Selection Formula - PROCESS AND PROCESS/PREVIEW
                    ls_Select = "{TransactionTable.TransactionInvNum} = '" & ls_CRAcct.Replace("'", "''") & "' AND  ISNULL({TransactionTable.payID})"
                    fp_PrintReport("\Manual Invoices\Manual Invoice.rpc", ls_Select)
                End If
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        End Try
    End Sub

    ''' <summary>
    ''' With TE/EL entries flagged in ViewState the invoice is processed at once. Otherwise this
    ''' handler only records ProcessAndPreview in ViewState and disables the page controls, and it
    ''' prints nothing in that branch.
    ''' </summary>
    Protected Sub lnkPP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPP.Click

        If Me.ViewState("HasTE_EL_Entries") IsNot Nothing AndAlso Me.ViewState("HasTE_EL_Entries") = True Then
            fp_PrintManualInv("Print")
        Else
            Me.ViewState("ProcessAndPreview") = True
            'Stop the user from going to another control while populating the grid
            DiablePageControls(False)
        End If
    End Sub

    ''' <summary>
    ''' Looks up the transaction by the number in txtInv, not by pInvNum, and only where it is an
    ''' unpaid manual invoice (TransactionManInv = -1, PAYID null). When no row is found, the
    ''' function exits with its default False. "0" becomes False for the Joint parameter, and
    ''' CBool("-1") is True. The Boolean result of ff_Reverse lands in an Integer as -1 or 0, and
    ''' only 0 gives False.
    ''' </summary>
    Private Function fp_ReverseInvoice(ByVal pInvNum As String) As Boolean
        Dim li_Process As Integer = 0
        Dim ls_Sql As String
        Dim ls_TransactionID As String
        Dim ls_InvNum As String = ""
        Dim ls_TransID As String = ""
        Dim ldt_TransTable As DataTable
        Dim ls_Joint As String
        Dim lb_IsManualInv As Boolean

        ls_Joint = ""
        ldt_TransTable = Session("dtIR")
        ls_TransactionID = ""
        ls_Sql = ""
        ls_Sql = "SELECT TransactionID FROM TransactionTable WHERE (TransactionInvNum = '" & txtInv.Text.Trim.Replace("'", "''") & "') "
        ls_Sql = ls_Sql & "AND (PAYID IS NULL) AND (TransactionManInv = -1);"
        ls_TransactionID = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
        If ls_TransactionID = "" Then
            Exit Function
        End If

        ls_InvNum = txtInv.Text.Trim()
        ls_TransID = ls_TransactionID
        ls_Joint = "0"
        lb_IsManualInv = CBool("-1")
        li_Process = 0
        li_Process = ff_Reverse(0, ls_InvNum, ls_TransID, ls_Joint, lb_IsManualInv)

        If li_Process = 0 Then
            Return (False)
        End If
        Return True

    End Function

    ''' <summary>
    ''' Reverses an invoice in a fixed order. It stops if any payment is linked, then builds a
    ''' TransactionID predicate and deletes the manual-invoice details and the transaction rows. It
    ''' then unlinks billing schedule lines, expenses and time entries, renames the journal link and
    ''' steps back the invoice counter when needed. There is no database transaction here, so an
    ''' error partway through leaves the earlier statements applied, and the function returns False.
    ''' </summary>
    Private Function ff_Reverse(ByVal CheckPayment As Integer, ByVal InvNum As String, ByVal TransactionID As String, ByVal Joint As Boolean, ByVal IsManualInv As Boolean) As Boolean
        On Error GoTo ff_Reverse_Error
        Dim ls_Sql As String
        Dim ls_SQl1 As String
        Dim ls_GUid As String
        Dim ls_Where As String
        Dim ls_InvNum As String
        Dim tro As IDataReader

        ls_SQl1 = String.Empty
        ls_Sql = String.Empty
        ls_Where = String.Empty
        ls_GUid = String.Empty
        tro = Nothing
        ff_Reverse = False


        ls_Sql = "SELECT TransactionTable.PayID FROM TRansactionTable "
        ' With SQL Server the PayID is converted to text before it is compared with ''. Other
        ' providers compare PayID directly.
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            ls_Sql = ls_Sql & " WHERE ((CONVERT(VARCHAR(40),TransactionTable.PayID) <> '') AND (TransactionTable.PayID Is Not Null) "
        Else
            ls_Sql = ls_Sql & " WHERE ((TransactionTable.PayID <> '') AND (TransactionTable.PayID Is Not Null) "
        End If
        ls_Sql = ls_Sql & " AND (TransactionTable.TransactionInvNum = '" & InvNum.Trim().Replace("'", "''") & "'));"
        tro = gf_ExecuteReader(ls_Sql, Session("cnGlobal"))
        If tro.Read Then
            ls_SQl1 = " "
            ' The invoice number is JavaScript-encoded because it is placed inside a quoted string
            ' in the alert script.
            ls_SQl1 &= Session("Invoice_CustomLabel") & " #:" & System.Web.HttpUtility.JavaScriptStringEncode(InvNum.Trim()) & " can not be edited because there are payments "
            ls_SQl1 &= "associated with this " & Session("Invoice_CustomLabel") & "."
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','" & ls_SQl1 & "'); </script>")
            gp_CloseReader(tro)
            Exit Function
        End If
        gp_CloseReader(tro)

        If Joint = False Then
            If Session("gs_DataProvider") = "JET" Then
                ' JET needs a GUID literal such as (TransactionID = {guid {X}}), while other
                ' providers compare with the quoted text '{X}'.
                ls_GUid = " (TransactionID = {guid {" & TransactionID.Trim & "}})"
                ls_Where = " WHERE (TransactionTable.TransactionID = {guid {" & TransactionID.Trim & "}}) "
            Else
                ls_GUid = " (TransactionID = '{" & TransactionID.Trim & "}')"
                ls_Where = " WHERE (TransactionTable.TransactionID = '{" & TransactionID.Trim & "}') "
            End If
        ElseIf Joint = True Then

            ' In joint mode every transaction carrying the invoice number is collected, and the
            ' IDs are joined with OR into one predicate.
            ls_Sql = "SELECT TransactionTable.TransactionID FROM TransactionTable WHERE TransactionInvNum = '" & InvNum.Trim().Replace("'", "''") & "';"
            tro = gf_ExecuteReader(ls_Sql, Session("cnGlobal"))
            Do While tro.Read()
                If ls_GUid <> "" Then
                    ls_GUid = ls_GUid & " OR "
                End If
                ls_GUid = ls_GUid & "(TransactionID = '{" & tro("TransactionID").ToString & "}')"
            Loop
            gp_CloseReader(tro)

            ls_Where = " WHERE (TransactionTable.TransactionInvNum = '" & Trim(InvNum).Replace("'", "''") & "' "
            ls_Where = ls_Where & " AND (TransactionTable.PayID is Null))"
        End If

        'Delete detail records for Manual Invoice
        If IsManualInv = True Then
            ' Detail rows are removed before their transaction, and the links in billing, expense
            ' and time tables are cleared afterwards using the same predicate.
            ls_Sql = "DELETE FROM ManInvDetail " & " WHERE " & ls_GUid & ";"
            gf_ExecuteQuery(Session("cnGlobal"), ls_Sql)
        End If

        'Delete Invoice 
        ls_Sql = "DELETE FROM TransactionTable " & " WHERE " & ls_GUid & ";"
        gf_ExecuteQuery(Session("cnGlobal"), ls_Sql)

        'Clear Billing Schedule flags
        ls_Sql = "UPDATE BillingScheduleDetail "
        ls_Sql = ls_Sql & " SET TransactionID = Null, BSDStatus = Null "
        ls_Sql = ls_Sql & " WHERE (" & ls_GUid & ");"
        gf_ExecuteQuery(Session("cnGlobal"), ls_Sql)

        'unmark all expenses
        ls_Sql = "UPDATE ExpenseLog "
        ls_Sql = ls_Sql & " SET ELBilled = 'N', TransactionID = Null "
        ls_Sql = ls_Sql & " WHERE (" & ls_GUid & ");"
        gf_ExecuteQuery(Session("cnGlobal"), ls_Sql)

        'Unmark all time entries.
        ls_Sql = "UPDATE TimeEntry "
        ls_Sql = ls_Sql & " SET TEBillStatus = 'N', TransactionID = Null "
        ls_Sql = ls_Sql & " WHERE (" & ls_GUid & ");"
        gf_ExecuteQuery(Session("cnGlobal"), ls_Sql)

        'remove the journal entry
        ls_Sql = "UPDATE ProjectJournal Set LinkID='REV-" & InvNum.Trim().Replace("'", "''") & "' WHERE LinkID='" & InvNum.Replace("'", "''") & "'"
        gf_ExecuteQuery(Session("cnGlobal"), ls_Sql)

        ' The braces are stripped from the last issued number, so "{1001}" becomes "1001". The
        ' comparison ignores case, and gf_AutoIncrement is called only when the reversed invoice
        ' is that last number.
        ls_InvNum = Replace(Replace(Session("LastInvNum").ToString, "{", ""), "}", "")
        If ls_InvNum.ToUpper = InvNum.ToUpper Then
            gf_AutoIncrement(Session, Session("LastInvNum"), "LastInvNum", True, "INV")
        End If

        ff_Reverse = True
        Exit Function
' Any runtime error above jumps here. The reader is closed while further errors are ignored, and
' the result stays False.
ff_Reverse_Error:
        On Error Resume Next
        gp_CloseReader(tro)
        'Reverse Invoice Error.
        ff_Reverse = False
    End Function

    ''' <summary>
    ''' Preview only prints an invoice that already exists, and it writes nothing to the database.
    ''' </summary>
    Protected Sub lnkPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPreview.Click
        fp_PrintManualInv("Preview")
    End Sub

    Protected Sub ddBillingSchedule_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddBillingSchedule.SelectedIndexChanged

        ' A billing schedule is loaded only when both it and the project are non-empty.
        If (Not (ddBillingSchedule.Text.Trim = "") And Not (txtProjectID.Text.Trim = "")) Then

            'if a billing schedule was selected then go get the data from it
            fi_CurrBSProcessed = -1
            CreateInvoiceFromBS(ddBillingSchedule.Text.Trim, txtProjectID.Text.Trim)

        End If

        ' Panel visibility is refreshed even when no schedule was loaded.
        fp_SetPannelLoadFromVisible()

    End Sub

    ''' <summary>
    ''' The number of memorized-invoice schedules (RecurringSchedules rows) made from the invoice.
    ''' </summary>
    Private Function fp_CheckScheduledMemorizedInvoices(ByVal pTransactionID As String) As Integer
        ' Uses the shared session connection, opens it if it is closed and leaves it open
        ' afterwards. The ID is passed as an OleDb positional parameter, and & "" turns a Nothing
        ' into an empty string. COUNT(*) returns 0 when no schedule matches.
        Dim lo_Cn As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
        If lo_Cn.State = ConnectionState.Closed Then lo_Cn.Open()
        Using lo_Cmd As New OleDbCommand("SELECT COUNT(*) FROM RecurringSchedules WHERE TransactionID = ?", lo_Cn)
            lo_Cmd.Parameters.AddWithValue("?", pTransactionID & "")
            Return CInt(lo_Cmd.ExecuteScalar())
        End Using
    End Function
End Class
