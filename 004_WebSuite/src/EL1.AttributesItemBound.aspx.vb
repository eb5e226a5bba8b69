' The page class attaches client-side script handlers to its input controls and formats each row
' of the expense grid as it binds. fp_ControlAttributes gives the lookup text boxes a shared match
' list and gives the amount and tax boxes save and recalculation handlers. gridEL_ItemDataBound
' shows negative amounts in parentheses and hides or shows the cost column. It also adds a
' local-time tooltip and an attachment popup, and replaces delete handlers on rows tied to a
' transaction. Session flags read throughout decide column visibility and which buttons stay
' usable.
#Region "Imports"
Imports System
Imports System.Data.SqlClient   ' add the System.Data.SqlClient namespace
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
#End Region

Partial Public Class EL1
    Inherits BasePage
    Implements System.Web.UI.ICallbackEventHandler

#Region " Web Form Designer Generated Code "

    'Declaration

    Private Sub fp_ControlAttributes()

        ' Each lookup box gets the same three attributes: onkeyup loads matches into the shared
        ' lstMatch list, autocomplete off keeps the browser's own suggestions from covering that
        ' list, and onblur hides lstMatch for this box's id.
        txtExpense.Attributes.Add("onkeyup", "javascript:SwapListMatch(this);GetItemsTE(this,'cmbViewBy',event);")
        txtExpense.Attributes.Add("autocomplete", "off")
        txtExpense.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtExpense');")
        txtEmpProj.Attributes.Add("onkeyup", "javascript:SwapListMatch(this);GetItemsTE(this,'cmbViewBy',event);")
        txtEmpProj.Attributes.Add("autocomplete", "off")
        txtEmpProj.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj');")

        ' txtEmpProj2 gets the lookup handlers only when it is editable or cmbViewBy is not at
        ' index 1. A read-only box with index 1 selected gets none.
        If txtEmpProj2.ReadOnly = False OrElse cmbViewBy.SelectedIndex <> 1 Then
            txtEmpProj2.Attributes.Add("onkeyup", "javascript:SwapListMatch(this);GetItemsTE(this,'cmbViewBy',event);")
            txtEmpProj2.Attributes.Add("autocomplete", "off")
            txtEmpProj2.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj2');")
        End If

        'Attribute added
        txtClassification.Attributes.Add("onkeyup", "javascript:SwapListMatch(this);GetItemsTE(this,'cmbViewBy',event);")
        txtClassification.Attributes.Add("autocomplete", "off")
        txtClassification.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtClassification');")

        ' The two account boxes use GetDropdownItemsTEEL with 'getincomeexpenseaccountid' instead
        ' of the cmbViewBy-based lookup used above.
        txtIncomeAccount.Attributes.Add("onkeyup", "javascript:SwapListMatch(this);GetDropdownItemsTEEL(this,event,'getincomeexpenseaccountid');") 'to get the GL account Id
        txtIncomeAccount.Attributes.Add("autocomplete", "off")
        txtIncomeAccount.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtIncomeAccount');")

        txtExpenseAccount.Attributes.Add("onkeyup", "javascript:SwapListMatch(this);GetDropdownItemsTEEL(this,event,'getincomeexpenseaccountid');")
        txtExpenseAccount.Attributes.Add("autocomplete", "off")
        txtExpenseAccount.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtExpenseAccount');")

        ' The charge amount saves its value on blur and recalculates on change. Its onkeydown
        ' passes 'txtForeignAmount' to FocusOnTabOut.
        txtchgAmt.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);")
        txtchgAmt.Attributes.Add("onchange", "javascript:fp_SaveActualChargeAmount(this);calculateMU(this,true);")

        txtchgAmt.Attributes.Add("onkeydown", "javascript:FocusOnTabOut('txtForeignAmount',event);")
        chkPaid.Attributes.Add("onclick", "javascript:isPaid();")
        chkReimb.Attributes.Add("onclick", "javascript:isReimb();")

        lnkFind.Attributes.Add("href", "javascript:FindScreen();")

        ' All three tax boxes get identical handlers. On blur each saves its value, calls
        ' calcAmount with the same fixed arguments, then calls RestorePreviousTax.
        txtELTax1.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this);")
        txtELTax1.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);calcAmount(this,0, 0, 0, 0, 1,false);RestorePreviousTax(this);")
        txtELTax2.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this);")
        txtELTax2.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);calcAmount(this,0, 0, 0, 0, 1,false);RestorePreviousTax(this);")
        txtELTax3.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this);")
        txtELTax3.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);calcAmount(this,0, 0, 0, 0, 1,false);RestorePreviousTax(this);")

        lnkPrintEL2.Attributes.Add("onclick", "javascript:return PrintELReport('EL1');")

        txtELDescription.Attributes.Add("onblur", "javascript:checklength(this, '100');CleanStringTimeExpense(this);")

        ' The session's short date-time pattern is placed inside single quotes in the script text,
        ' so the client receives it as a string literal.
        memoTimeStamp.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtELMemo','" & Session("ShortDateTimePattern") & "');") 'DLT-892

    End Sub

    ''' <summary>
    ''' Runs once per grid item. The header only wires the select-all checkbox, passing
    ''' 'chkSelected', 'gridEL' and 3 to selectAllChk.
    ''' </summary>
    Private Sub gridEL_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridEL.ItemDataBound
        Select Case e.Item.ItemType
            Case ListItemType.Header
                If e.Item.FindControl("chkSelectHeader") IsNot Nothing Then
                    CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID & "','chkSelected','gridEL',3)")
                End If

            Case ListItemType.AlternatingItem, ListItemType.EditItem, ListItemType.Item, ListItemType.SelectedItem
                ' FindControl returns Nothing when a row template lacks the delete button, so the
                ' check comes before any cast is used.
                If CType(e.Item.FindControl("imgDeleteButton"), LinkButton) IsNot Nothing Then ' for case of empty alternating Item.
                    CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Add("onclick", "javascript: return gfConfirm('" & CType(e.Item.FindControl("chkSelected"), CheckBox).ClientID & "');")
                    ' Enabled is set straight from the session value through implicit conversion.
                    CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Enabled = Session("giELAllowDelete") ' this session variable is controlled by sp_ModifyMaxTimeExpense
                End If
        End Select

        ' Header and footer items have no DataItem, so everything below applies only to data rows.
        If e.Item.DataItem IsNot Nothing Then
            ' The sign is tested on the raw data value's text, but the cell's displayed text is
            ' what gets wrapped. A row whose ELchgAmt is "-3" has cell 10's text, say "X", shown
            ' as "(X)".
            If (DataBinder.Eval(e.Item.DataItem, "ELCostForeign").ToString.StartsWith("-")) Then
                e.Item.Cells(9).Text = "(" & e.Item.Cells(9).Text & ")"
            End If
            If (DataBinder.Eval(e.Item.DataItem, "ELchgAmt").ToString.StartsWith("-")) Then
                e.Item.Cells(10).Text = "(" & e.Item.Cells(10).Text & ")"
            End If
            If (DataBinder.Eval(e.Item.DataItem, "ForeignAmount").ToString.StartsWith("-")) Then
                e.Item.Cells(18).Text = "(" & e.Item.Cells(18).Text & ")"
            End If

            ' Hide the cost amount 
            If Session("gi_ELShowCostAmount") = False Then
                gridEL.Columns(20).HeaderStyle.CssClass = "hiddenColumn"
                gridEL.Columns(20).ItemStyle.CssClass = "hiddenColumn"
            Else
                If gridEL.Columns(20).HeaderStyle.CssClass = "hiddenColumn" Then
                    gridEL.Columns(20).HeaderStyle.CssClass = ""
                End If
                If gridEL.Columns(20).ItemStyle.CssClass = "hiddenColumn" Then
                    gridEL.Columns(20).ItemStyle.CssClass = ""
                End If
            End If

            Dim LocalTime As String
            ' Only rows with a non-empty CreatedOn get the tooltip. The cell index is looked up by
            ' column name, not by a fixed position.
            If DataBinder.Eval(e.Item.DataItem, "CreatedOn").ToString <> "" Then
                LocalTime = gf_ConvertUTCDateTimeToLocalTime(DataBinder.Eval(e.Item.DataItem, "CreatedOn").ToString)
                e.Item.Cells(GetDataGridBoundColumnIndexByName(gridEL, "CreatedOn")).Attributes.Add("title", LocalTime)
            End If

            If DataBinder.Eval(e.Item.DataItem, "HasLinkedFiles") IsNot Nothing Then
                ' Appending "" turns the value into a string, and only "-1" counts as having
                ' files. Column 21 is made visible for the whole grid, so it stays visible once
                ' any row sets it.
                If DataBinder.Eval(e.Item.DataItem, "HasLinkedFiles") & "".ToString = "-1" Then
                    If DataBinder.Eval(e.Item.DataItem, "ELID") IsNot Nothing Then
                        gridEL.Columns(21).Visible = True 'paper clip
                        CType(e.Item.FindControl("imgAttachments"), LinkButton).ToolTip = gf_GetLinkFilesCount(1, DataBinder.Eval(e.Item.DataItem, "ELID").ToString, 0)
                        CType(e.Item.FindControl("imgAttachments"), LinkButton).CssClass = "icon-paper-clip"
                        ' The popup URL carries the row's ELID and Type 1, and its window options
                        ' come from session. Ending with return false keeps the link from posting
                        ' back.
                        CType(e.Item.FindControl("imgAttachments"), LinkButton).Attributes.Add("onclick", "javascript:" & "var Nwnd= window.open('../FileAttach/FileAttach.aspx?ID=" & DataBinder.Eval(e.Item.DataItem, "ELID").ToString & "&Type=" & CStr(1) & "','',"  _
                                     & Session.Item("FileLinkingWindowsOpenParams") & ");Nwnd.focus(); return false;")
                    End If
                End If
            End If

            'If this element is linked to time then disable the delete button
            If Not CType(e.Item.FindControl("hdnTransactionID"), HiddenField).Value = "" Then
                ' A non-empty hidden transaction id marks the row as linked. If billed edits are
                ' not allowed, btnDel's onclick is replaced with a message that cancels the click.
                If Session.Item("gi_ELAllowBilledEdit") = False Then
                    CType(e.Item.FindControl("btnDel"), LinkButton).Attributes.Remove("onclick")
                    CType(e.Item.FindControl("btnDel"), LinkButton).Attributes.Add("onclick", "Javascipt:showMessageOnBilledEntries('edit');return false;")
                    lnkAttachFiles.Enabled = True

                ElseIf Session.Item("giELAllowUpdate") = True Then
                    lnkAttachFiles.Enabled = True
                    CType(e.Item.FindControl("btnDel"), LinkButton).Enabled = True
                    CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Enabled = True
                End If
                ' On every linked row the delete link's confirm handler is swapped for the
                ' billed-entry message. Even after being enabled above, its click is cancelled on
                ' the client.
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Remove("onclick")
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Add("onclick", "Javascipt:showMessageOnBilledEntries('delete');return false;")

            End If
        End If

    End Sub

    Private Sub lnkReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkReturn.Click
        fp_Return()
    End Sub

    Private Sub fp_Return()

        ' The AP-link flag is dropped from ViewState before the edit panel is hidden.
        Me.ViewState("ELLinkedToAP") = Nothing 'clear viewstate.Since it is no longer in use
        fp_HideEditPanel(True)
        If Session("ViewMode") = "View" Then
            ' Refreshing with the grid's current page index returns the user to the page they were
            ' on.
            fp_Refresh(CType(Me.gridEL.CurrentPageIndex, Integer))
            If Request.QueryString.Item("ShowExpenseEntryDetails") IsNot Nothing AndAlso Request.QueryString.Item("ShowExpenseEntryDetails") <> "" Then
                ' When the query string asks for expense entry details, adding a new entry stays
                ' disabled after returning.
                lnkNew.Enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Calls ff_CheckELRequiredFields. No Handles clause is shown, so nothing here binds it to the
    ''' event.
    ''' </summary>
    Private Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs)
        ff_CheckELRequiredFields()
    End Sub

#End Region

End Class
