#Region "Imports"
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports WELLEZA.TimeLock
#End Region

Partial Public Class ManualInvoice
    Inherits BasePage

    ''' <summary>
    ''' Sort direction flag kept in ViewState so it survives postbacks. CBool of a missing entry
    ''' gives False, so the first sort is ascending.
    ''' </summary>
    Private Property bToggle As Boolean
        Get
            Return CBool(ViewState("bToggle"))
        End Get
        Set(ByVal value As Boolean)
            ViewState("bToggle") = value
        End Set
    End Property

#Region "grid functions"
    ''' <summary>
    ''' Runs once per grid item during DataBind. Header items get tooltips, and each data row gets
    ''' its account and class dropdowns, its client-side handlers and the focus bookkeeping. Any
    ''' exception goes to gp_ExceptionHandler with False, and the rest of that item's setup is
    ''' skipped.
    ''' </summary>
    Protected Sub grdManualInv_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdManualInv.ItemDataBound
        Dim sFocusID As String
        Dim sTmpFocusID As String
        Try
            sTmpFocusID = e.Item.UniqueID
            sFocusID = String.Empty
            sFocusID = sTmpFocusID
            ' UniqueID separates naming containers with $. Swapping it for _ gives the row prefix
            ' that the script calls below join with field names such as '_txtNewTaxPerc'.
            ' sTmpFocusID keeps the $ form for the onblur handler.
            sFocusID = sFocusID.Replace("$", "_")

            If (e.Item.ItemType = ListItemType.Header) Then
                ' Tooltip wording comes from the session's custom labels, so the header text
                ' follows whatever terms are configured for the session.
                e.Item.Cells(0).ToolTip = "An " & Session("EC_CustomLabel") & " or " & Session("Activity_CustomLabel") & " item to be invoiced"
                e.Item.Cells(1).ToolTip = "Description of the " & Session("Activity_CustomLabel") & " or " & Session("EC_CustomLabel") & " being billed to the " & Session("Client_CustomLabel")
                e.Item.Cells(2).ToolTip = "The number of units of the item that is being invoiced"
                e.Item.Cells(3).ToolTip = "The per unit rate charged for the item"
                e.Item.Cells(4).ToolTip = "Amount as per the selected " & Session("Activity_CustomLabel") & "/" & Session("EC_CustomLabel")
                e.Item.Cells(5).ToolTip = "The percentage of " & Session("Estimate_CustomLabel") & " or " & Session("Budget_CustomLabel") & " used up for the " & Session("Activity_CustomLabel") & " or " & Session("EC_CustomLabel") & " item"
                e.Item.Cells(6).ToolTip = "Tax Rate"
                e.Item.Cells(7).ToolTip = "The total amount for the selected item that will be charged to the " & Session("Client_CustomLabel")
                e.Item.Cells(8).ToolTip = "Income Account ID"
                e.Item.Cells(9).ToolTip = "Expense Account ID"
                e.Item.Cells(10).ToolTip = "Whether the line item is an " & Session("EC_CustomLabel")
            End If

            ' Only plain and alternating rows are set up. Header, footer, pager and edit items
            ' skip all the control wiring below.
            If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
                ' A false return from confirm stops the link's postback, so the delete only
                ' happens when the user accepts.
                CType(e.Item.Cells(0).FindControl("btnDel"), LinkButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete?');")

                CType(e.Item.FindControl("DDIncAccntID"), DropDownList).DataTextField = "ActName"
                CType(e.Item.FindControl("DDIncAccntID"), DropDownList).DataValueField = "ID"
                CType(e.Item.FindControl("DDIncAccntID"), DropDownList).DataSource = ViewState("AccountIDs")
                CType(e.Item.FindControl("DDIncAccntID"), DropDownList).DataBind()
                ' The blank entry is inserted after DataBind because DataBind replaces the list's
                ' items and would drop an earlier insert.
                CType(e.Item.FindControl("DDIncAccntID"), DropDownList).Items.Insert(0, "")
                Dim lsActivity As String
                Dim strIncExpAccntID As String
                lsActivity = CType(e.Item.FindControl("txtNewItemID"), TextBox).Text
                strIncExpAccntID = ""

                ' Income account priority is the project's account if it is set and non-empty,
                ' then the item's own account, then ccDefaultIncomeAccount. Appending "" turns a
                ' stored value into text before the empty check.
                If ViewState("ProjectIncomeAccountID") IsNot Nothing AndAlso (ViewState("ProjectIncomeAccountID") & "") <> "" Then
                    CType(e.Item.FindControl("DDIncAccntID"), DropDownList).SelectedValue = ViewState("ProjectIncomeAccountID").ToString()
                Else
                    ' This lookup runs a database query for each bound row that has no project
                    ' account.
                    strIncExpAccntID = fp_GetItemIncomeAccountID(lsActivity)
                    If strIncExpAccntID <> "" Then
                        CType(e.Item.FindControl("DDIncAccntID"), DropDownList).SelectedValue = strIncExpAccntID
                    Else
                        ' fp_GetItemIncomeAccountID already swaps a blank result for the default.
                        ' This branch is reached only when it returns "" after an exception.
                        CType(e.Item.FindControl("DDIncAccntID"), DropDownList).SelectedValue = ccDefaultIncomeAccount
                    End If
                End If

                CType(e.Item.FindControl("ddExpAccntID"), DropDownList).DataTextField = "ActName"
                CType(e.Item.FindControl("ddExpAccntID"), DropDownList).DataValueField = "ID"
                CType(e.Item.FindControl("ddExpAccntID"), DropDownList).DataSource = ViewState("AccountIDs")
                CType(e.Item.FindControl("ddExpAccntID"), DropDownList).DataBind()
                CType(e.Item.FindControl("ddExpAccntID"), DropDownList).Items.Insert(0, "")

                ' The expense account uses the same priority as the income account: project value,
                ' then item lookup, then ccDefaultExpenseAccount.
                If ViewState("ProjectExpenseAccountID") IsNot Nothing AndAlso (ViewState("ProjectExpenseAccountID") & "") <> "" Then
                    CType(e.Item.FindControl("ddExpAccntID"), DropDownList).SelectedValue = ViewState("ProjectExpenseAccountID").ToString()
                Else
                    strIncExpAccntID = fp_GetItemExpenseAccountID(lsActivity)
                    If strIncExpAccntID <> "" Then
                        CType(e.Item.FindControl("ddExpAccntID"), DropDownList).SelectedValue = strIncExpAccntID
                    Else
                        CType(e.Item.FindControl("ddExpAccntID"), DropDownList).SelectedValue = ccDefaultExpenseAccount
                    End If
                End If
                ' Typing in the item box calls GetItems against 'MIItemsTableAJAX'. Browser
                ' autocomplete is turned off, and leaving the box calls hideListbox for
                ' 'lstMatch'.
                CType(e.Item.FindControl("txtNewItemID"), TextBox).Attributes.Add("onkeyup", "javascript:GetItems(this,event,'MIItemsTableAJAX',false)")
                CType(e.Item.FindControl("txtNewItemID"), TextBox).Attributes.Add("autocomplete", "off")
                CType(e.Item.FindControl("txtNewItemID"), TextBox).Attributes.Add("onblur", "javascript:hideListbox('lstMatch','" & sTmpFocusID & "')")

                ' Only the first row with an empty item ID gets focus. The ViewState flag makes
                ' every later row in the bind skip this block.
                If CType(e.Item.FindControl("txtNewItemID"), TextBox).Text = "" And ViewState("lFocusSet") = False Then
                    CType(e.Item.FindControl("txtNewItemID"), TextBox).Focus()
                    ViewState("lFocusSet") = True

                    'walk to row with data and in session, store gs_MIFocusID as the current row with data + 1
                    If Not Session("gs_MIFocusID") Is Nothing And Session("gs_MIFocusID") = "txtProjectID" Then
                        ' When the stored focus target is the project box, focus moves to this
                        ' row's item box, built from the row's ClientID.
                        Session("gs_MIFocusID") = e.Item.ClientID & "_txtNewItemID"
                    ElseIf Not Session("gs_MIFocusID") Is Nothing Then
                        ' hdnContrilIdToFocus is filled by the percent-complete and tax change
                        ' handlers set below, so after their postback focus returns to the next
                        ' field.
                        Session("gs_MIFocusID") = Me.hdnContrilIdToFocus.Value
                    End If
                    ' In edit mode the earlier choice is overridden. If this row already has a
                    ' description, the target is taken from the data rows; otherwise the hidden
                    ' field is used, and failing that, this row.
                    If ViewState("EditModeMI") = True Then
                        If CType(e.Item.FindControl("txtNewDescription"), TextBox).Text <> "" Then
                            ' This walks the underlying Table, not the sorted view, so rows follow
                            ' insertion order. Each row with a non-empty first column overwrites
                            ' the target, and the last such row wins.
                            For i = 0 To DirectCast(Me.grdManualInv.DataSource, DataView).Table.Rows.Count - 1
                                If DirectCast(Me.grdManualInv.DataSource, DataView).Table.Rows(i)(0).ToString <> "" Then
                                    ' The control number is i + 3, zero-padded to two digits. For
                                    ' example, i = 2 gives "grdManualInv_ctl05_txtNewItemID" and i
                                    ' = 8 gives "grdManualInv_ctl11_txtNewItemID".
                                    If i + 3 < 10 Then
                                        Session("gs_MIFocusID") = "grdManualInv_ctl0" & i + 3 & "_txtNewItemID"
                                    Else
                                        Session("gs_MIFocusID") = "grdManualInv_ctl" & i + 3 & "_txtNewItemID"
                                    End If
                                End If
                            Next

                        ElseIf Me.hdnContrilIdToFocus.Value <> "" Then
                            Session("gs_MIFocusID") = Me.hdnContrilIdToFocus.Value

                        Else
                            Session("gs_MIFocusID") = e.Item.ClientID & "_txtNewItemID"
                        End If
                    End If
                End If

                ' A rate change passes 'txtNewAmount' as the field name. Units and amount changes
                ' pass 'txtNewRate', and only the amount call passes true.
                CType(e.Item.FindControl("txtNewRate"), TextBox).Attributes.Add("OnChange", "javascript:chkAmountOnChange('" & sFocusID & "','new','txtNewAmount',false)")
                CType(e.Item.FindControl("txtNewUnits"), TextBox).Attributes.Add("OnChange", "javascript:chkAmountOnChange('" & sFocusID & "','new','txtNewRate',false)")
                CType(e.Item.FindControl("txtNewAmount"), TextBox).Attributes.Add("OnChange", "javascript:chkAmountOnChange('" & sFocusID & "','new','txtNewRate',true)")
                CType(e.Item.FindControl("txtNewUnits"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                CType(e.Item.FindControl("txtNewRate"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                CType(e.Item.FindControl("txtNewAmount"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                ' Changing percent complete stores the tax box's client ID, then posts back
                ' through lnkAddItem with 'DontAddRow'. The grid rebinds, and focus can land on
                ' the tax field.
                CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Attributes.Add("OnChange", "javascript:document.getElementById('hdnContrilIdToFocus').value ='" + sFocusID + "'+ '_txtNewTaxPerc';return __doPostBack('lnkAddItem', 'DontAddRow');")
                ' A tax change works the same way but targets the total amount box.
                CType(e.Item.FindControl("txtNewTaxPerc"), TextBox).Attributes.Add("OnChange", "javascript:document.getElementById('hdnContrilIdToFocus').value = '" + sFocusID + "'+ '_txtNewTotalAmt';return __doPostBack('lnkAddItem', 'DontAddRow');")
                CType(e.Item.FindControl("txtNewTaxPerc"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                CType(e.Item.FindControl("txtNewTotalAmt"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

                Dim ddClassID As DropDownList
                ddClassID = e.Item.FindControl("ddClassID_MI")

                ' The class list is loaded once and then reused from ViewState on later binds and
                ' postbacks.
                If Me.ViewState("ClassIDTableMI") Is Nothing Then
                    Me.ViewState("ClassIDTableMI") = gf_GetClassTable(False)
                End If
                ddClassID.DataTextField = "ClassName"
                ddClassID.DataValueField = "ClassID"
                ddClassID.DataSource = Me.ViewState("ClassIDTableMI")
                ddClassID.DataBind()

                ' When the row's ClassID is not null, the project's class takes priority over it,
                ' and the tooltip shows the chosen class name. A null ClassID selects the first
                ' entry.
                If IsDBNull(DirectCast(e.Item.DataItem, DataRowView)("ClassID")) = False Then
                    If ViewState("ProjectClassID") IsNot Nothing AndAlso (ViewState("ProjectClassID") & "") <> "" Then
                        ddClassID.SelectedValue = ViewState("ProjectClassID").ToString()
                    Else
                        ddClassID.SelectedValue = DirectCast(e.Item.DataItem, DataRowView)("ClassID").ToString
                    End If

                    ddClassID.ToolTip = ddClassID.SelectedItem.Text
                Else
                    ddClassID.SelectedIndex = 0
                End If

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the item's income account in both Activity and Expense, with quotes in the ID
    ''' doubled for the SQL literal. A blank result becomes ccDefaultIncomeAccount, while an
    ''' exception leaves the "" set at the start.
    ''' </summary>
    Private Function fp_GetItemIncomeAccountID(ByVal itemID As String) As String
        Dim lsSQL As String
        Dim lsMItemIncomeAccount As String

        fp_GetItemIncomeAccountID = ""

        Try
            lsMItemIncomeAccount = "SELECT IncomeAccountID FROM Activity WHERE ActivityID='" & Replace(itemID, "'", "''") & "'"
            lsMItemIncomeAccount += " UNION "
            lsMItemIncomeAccount += "SELECT IncomeAccountID FROM Expense WHERE ExpID='" & Replace(itemID, "'", "''") & "';"

            lsSQL = lsMItemIncomeAccount
            lsMItemIncomeAccount = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))

            If lsMItemIncomeAccount = "" Then
                lsMItemIncomeAccount = ccDefaultIncomeAccount
            End If

            fp_GetItemIncomeAccountID = lsMItemIncomeAccount

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Function
    ''' <summary>
    ''' Mirrors the income lookup for ExpenseAccountID, falling back to ccDefaultExpenseAccount,
    ''' with "" on exception.
    ''' </summary>
    Private Function fp_GetItemExpenseAccountID(ByVal itemID As String) As String
        Dim lsSQL As String
        Dim lsMItemExpenseAccount As String


        fp_GetItemExpenseAccountID = ""

        Try
            lsMItemExpenseAccount = "SELECT ExpenseAccountID FROM Activity WHERE ActivityID='" & Replace(itemID, "'", "''") & "' "
            lsMItemExpenseAccount += " UNION "
            lsMItemExpenseAccount += "SELECT ExpenseAccountID FROM Expense WHERE ExpID='" & Replace(itemID, "'", "''") & "';"

            lsSQL = lsMItemExpenseAccount
            lsMItemExpenseAccount = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))

            If lsMItemExpenseAccount = "" Then
                lsMItemExpenseAccount = ccDefaultExpenseAccount
            End If

            fp_GetItemExpenseAccountID = lsMItemExpenseAccount

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Function

    ''' <summary>
    ''' Same Activity/Expense lookup for ClassID, but with no default. The scalar result is returned
    ''' as is, or String.Empty on exception.
    ''' </summary>
    Private Function fp_GetItemClassID(ByVal itemID As String) As String
        Dim lsSQL As String
        Dim lsClassID As String

        Try
            lsClassID = "SELECT ClassID FROM Activity WHERE ActivityID='" & Replace(itemID, "'", "''") & "' "
            lsClassID += " UNION "
            lsClassID += "SELECT ClassID FROM Expense WHERE ExpID='" & Replace(itemID, "'", "''") & "';"

            lsSQL = lsClassID
            lsClassID = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))

            Return lsClassID

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' A page change clears any edit row and rebinds at the new page. Exceptions here are dropped
    ''' without calling the handler.
    ''' </summary>
    Private Sub grdManaulInv_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdManualInv.PageIndexChanged

        Try
            grdManualInv.CurrentPageIndex = e.NewPageIndex
            grdManualInv.EditItemIndex = -1
            fp_PopulateManualInvoiceGrid(Me.grdManualInv.CurrentPageIndex, False)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds the grid from the table stored in Session("MInvmyTable"). It pads that table with
    ''' blank rows, fills the per-row stores at the same index, and applies the page size and any
    ''' sort.
    ''' </summary>
    Sub fp_PopulateManualInvoiceGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False)
        Dim dr As DataRow
        Dim Count As Integer
        Dim DVManualInv As DataView

        Try
            If PageNumber = 0 Then
                grdManualInv.CurrentPageIndex = 0
            Else
                grdManualInv.CurrentPageIndex = PageNumber
            End If

            f_dtManInv = Session("MInvmyTable")

            ' With 4 rows, Count runs 4 to 9 and adds 6 rows, giving 10 with ArrayNum 4 to 9. A
            ' table of exactly 9 rows gets no padding.
            If f_dtManInv.Rows.Count < 9 Then

                For Count = f_dtManInv.Rows.Count To 9
                    dr = f_dtManInv.NewRow
                    dr("ExpFlag") = False
                    dr("ArrayNum") = Count
                    f_dtManInv.Rows.Add(dr)

                    fp_AddListEntry()

                    ' Each per-row store is written at index Count, which matches the new row's
                    ' ArrayNum. fp_AddListEntry runs first for each new row.
                    fs_MIDescription(Count) = ""
                    fs_MIAmt(Count) = ""
                    fs_PercentComplete(Count) = ""
                    fd_MITax(Count) = 0
                    fd_MITaxAmt(Count) = 0
                    fd_MITot(Count) = 0
                    fd_MIPercentCompleteToTal(Count) = 0
                    fb_ExpFlag(Count) = False
                    fs_ItemID(Count) = ""
                    fs_ItemType(Count) = ""

                    ' New blank rows start with the project's class, income and expense accounts
                    ' when those are in ViewState, otherwise DBNull.
                    If Me.ViewState("ProjectClassID") IsNot Nothing Then
                        f_AL_ClassID(Count) = Me.ViewState("ProjectClassID")
                    Else
                        f_AL_ClassID(Count) = System.DBNull.Value
                    End If

                    If Me.ViewState("ProjectIncomeAccountID") IsNot Nothing Then
                        f_AL_IncomeAccountID(Count) = Me.ViewState("ProjectIncomeAccountID")
                    Else
                        f_AL_IncomeAccountID(Count) = System.DBNull.Value
                    End If

                    If Me.ViewState("ProjectExpenseAccountID") IsNot Nothing Then
                        f_AL_ExpenseAccountID(Count) = Me.ViewState("ProjectExpenseAccountID")
                    Else
                        f_AL_ExpenseAccountID(Count) = System.DBNull.Value
                    End If

                Next
            End If

            ' Page size comes from the ddRows dropdown on every rebind.
            grdManualInv.PageSize = ddRows.SelectedValue
            DVManualInv = f_dtManInv.DefaultView
            If sortField <> "" Then

                If bToggle Then
                    DVManualInv.Sort = sortField & " DESC "
                Else
                    DVManualInv.Sort = sortField & " ASC "
                End If
                ' The flag flips on every call that has a sortField, so the next rebind sorts the
                ' other way. Page changes also go through this method.
                bToggle = Not bToggle
            End If
            grdManualInv.DataSource = DVManualInv
            grdManualInv.DataBind()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub
#End Region
End Class
