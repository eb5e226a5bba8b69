' Code-behind for a purchase order page. It switches between a detail edit panel and a line-item
' grid, works out the next order number from a bracketed template setting, and lists earlier
' orders in a grid that can be sorted and paged and that shows approval-status icons.
' Session("SortPO") and Session("SortPOorder") are set by the tab-click and sort handlers, and
' fpBindPreviousPOGrid reads them to build its query. Every rebind is followed by
' fp_BindSubmitImages, because the icons are set on the rows that the bind has just created. The
' print and email buttons hand a selection formula on the order number to the shared report
' routines.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb
Imports System.Math



Imports System.Collections
Imports System.Web.UI.Page

Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits BasePage


#Region "Designer"

    Protected WithEvents CommandPanel As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents LnkNewRecord As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlSchedule As System.Web.UI.WebControls.Panel
    Protected WithEvents LblDetails As System.Web.UI.WebControls.Label
    Protected WithEvents hrDetails As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents gridPreviousPO As System.Web.UI.WebControls.DataGrid
    Protected WithEvents PanelAlert As System.Web.UI.WebControls.Panel
    Protected WithEvents hdnCurrentTab As System.Web.UI.WebControls.HiddenField




#End Region

    ''' <summary>
    ''' Switches between two layouts. The mode is trimmed and upper-cased and then matched against
    ''' the two case labels, so "hide grid" also matches, while any other text changes nothing.
    ''' "Hide Edit Panel" shows the line-item grid, enables update only when the session allows it,
    ''' and locks the active checkbox. The default, "Hide Grid", shows the edit panel with a Return
    ''' link.
    ''' </summary>
    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid")

        Select Case pMode.Trim.ToUpper

            Case "Hide Edit Panel".Trim.ToUpper
                PanelEditPOdetail.Style.Add("display", "none")

                GridPODetail.Style.Add("display", "block")
                GridPODetail.Style.Add("top", "-15px")
                GridPODetail.Style.Add("margin-left", "0px")
                GridPODetail.Style.Add("margin-right", "0px")
                GridPODetail.Style.Add("width", "950px")

                lblTotAmt.Style.Add("display", "block")
                ' The session value is converted to Boolean here, so it must hold a value that
                ' converts, such as True or False.
                lnkUpdate.Enabled = Session("giPurchaseOrder_AllowUpdate")
                LnkSave.Enabled = False
                LnlClose.Text = "Close"
                LnlClose.ToolTip = "Close"
                LblDetails.Visible = False
                hrDetails.Style.Add("visibility", "hidden")

                ' Any earlier handler is removed first, so an alert added on a previous call does
                ' not stay once the order is active again. For an inactive order, the added script
                ' shows an alert and returns false, which cancels the postback.
                LinkBtnRI.Attributes.Remove("onclick")
                ChkIsActive.Enabled = False
                If ChkIsActive.Checked = False Then
                    LinkBtnRI.Attributes.Add("onclick", "javscript: BRINOMEXShowModalAlert('" & Page.Title & "','Cannot Receive items against inactive " & Session("PurchaseOrder_CustomLabel") & "!.');return false;")
                End If
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/purchase_orders_-_view_previous_orders.htm',false)")


            Case "Hide Grid".Trim.ToUpper

                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Purchase_Order_Details.htm',false)")
                ChkIsActive.Enabled = True
                PanelEditPOdetail.Style.Add("display", "block")
                lblTotAmt.Style.Add("display", "none")
                GridPODetail.Style.Add("display", "none")

                LnlClose.Text = "Return"
                LnlClose.ToolTip = "Back"
                LblDetails.Visible = True
                hrDetails.Style.Add("visibility", "visible")
        End Select

    End Sub

    ''' <summary>
    ''' Closes the alert and re-enables every panel and grid that was disabled while it was showing.
    ''' It also sets the DeleteWholePO flag back to False.
    ''' </summary>
    Protected Sub cmdPnlAlertCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPnlAlertCancel.Click
        PanelAlert.Visible = False
        CommandPanel.Enabled = True
        PanelEditPOdetail.Enabled = True
        pnlSchedule.Enabled = True
        GridPODetail.Enabled = True
        ViewState("DeleteWholePO") = False
    End Sub

    ''' <summary>
    ''' Returns the next free order number and stores the advanced template, with braces, in
    ''' ViewState("PONumFull"). The template keeps its counter between braces. For example,
    ''' "PO{0099}" becomes "PO0100" and the stored template becomes "PO{0100}". When ReducebyOne is
    ''' set, each pass steps the counter down instead of up.
    ''' </summary>
    Public Function ff_getLastPONum(Optional ByVal ReducebyOne As Boolean = False) As String
        Dim ll_start As Integer
        Dim ll_end As Integer
        Dim ls_suffix As String
        Dim ls_curno As String
        Dim ll_length As Integer
        Dim ls_prefix As String
        Dim ll_lastno As Integer
        Dim ls_lastno As String
        Dim NoOfRecords As String
        Dim lsCurLastPONum As String

        lsCurLastPONum = gf_GetSettings(Session("cnGlobal"), "PO_LASTPONUM", "{1000}", False, "")
        ' IndexOf returns -1 when there is no "}" and 0 when it comes first. Either case means the
        ' setting is a plain number such as "PO1234", so it is first turned into the bracketed
        ' form.
        If lsCurLastPONum.IndexOf("}") <= 0 Then
            lsCurLastPONum = ff_AddCurlyBrackets(lsCurLastPONum, False)
        End If
        Do
            ll_start = -1
            ll_end = -1
            ll_length = 0

            ll_start = lsCurLastPONum.IndexOf("{")
            If ll_start >= 0 Then
                ll_end = lsCurLastPONum.IndexOf("}", ll_start)
                If ll_end > 0 And ll_end > ll_start Then
                    ls_prefix = lsCurLastPONum.Substring(0, ll_start)
                    ' The text between the braces must convert with CInt. The prefix and suffix
                    ' are copied unchanged.
                    ls_curno = lsCurLastPONum.Substring(ll_start + 1, ll_end - ll_start - 1)
                    ls_suffix = lsCurLastPONum.Substring(ll_end + 1)
                    ll_length = ls_curno.Length
                    If ReducebyOne Then
                        ll_lastno = CInt(ls_curno) - 1
                    Else
                        ll_lastno = CInt(ls_curno) + 1
                    End If
                    ls_lastno = CStr(ll_lastno)
                    ' Pads with zeros so the counter keeps its original width. For example, "0099"
                    ' + 1 gives "100", which is padded to "0100". A carry past the width is not
                    ' cut back, so "9999" + 1 gives "10000".
                    If ls_lastno.Length < ll_length Then
                        ls_lastno = Space(ll_length - ls_lastno.Length) + ls_lastno
                        ls_lastno = ls_lastno.Replace(" ", "0")
                    End If
                    lsCurLastPONum = ls_prefix + "{" + ls_lastno + "}" + ls_suffix
                    ff_getLastPONum = ls_prefix + ls_lastno + ls_suffix

                    NoOfRecords = ""
                    ' Counts orders that already use the candidate number, with any quotes
                    ' doubled. An empty result or "0" means the number is free and the loop ends.
                    NoOfRecords = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM PurchaseOrder WHERE PONumber='" + ff_getLastPONum.ToString.Replace("'", "''") + "';", Session("CnGlobal"))
                    If NoOfRecords = "" Or NoOfRecords = "0" Then
                        Exit Do
                    End If
                    ' The number is taken, so the loop runs again. lsCurLastPONum already holds
                    ' the advanced counter, so the next pass moves on from it and keeps skipping
                    ' numbers in use.
                    Continue Do
                End If
            End If
            Exit Do
        Loop
        ViewState("PONumFull") = lsCurLastPONum
    End Function

    ''' <summary>
    ''' Turns a plain order number into the bracketed template that ff_getLastPONum expects, and
    ''' returns "{1000}" for blank input. The counter is parsed with Val, which drops leading zeros
    ''' and stops at the first non-numeric character. The catch block swallows errors, so a failure
    ''' returns nothing.
    ''' </summary>
    Friend Function ff_AddCurlyBrackets(ByVal pLastPONum As String, Optional ByVal lbUpdate As Boolean = True)
        Dim i As Short, ls_next_pono As String, start As Short, ll_numstart As Short, ls_left As String, ls_right As String
        Dim ls_leftdemo As String, PosReturn As Short
        Dim rsIMLog As DataRow
        Try
            If Trim(pLastPONum) = "" Then
                Return "{1000}"
            End If
            ls_next_pono = Trim(pLastPONum)

            'Look for first numeric character
            start = 9999
            ' InStr gives 1-based positions and 0 when there is no match. start ends up at the
            ' first digit, or stays at 9999 if the text has no digit.
            For i = 0 To 9
                PosReturn = InStr(1, ls_next_pono, i, CompareMethod.Binary)
                If (PosReturn < start) And (PosReturn <> 0) Then start = PosReturn
            Next i
            'Look for first ASCII character between 33 and 47 (special chars inc. space)
            ll_numstart = 9999
            ' ll_numstart ends up at the first character found in the ranges 33–47, 65–90 or
            ' 97–126. Digits are not in these ranges.
            For i = 33 To 47
                PosReturn = InStr(1, ls_next_pono, Chr(i), CompareMethod.Binary)
                If (PosReturn < ll_numstart) And (PosReturn <> 0) Then ll_numstart = PosReturn
            Next i
            'Look for first ASCII character between 65 and 90
            For i = 65 To 90
                PosReturn = InStr(1, ls_next_pono, Chr(i), CompareMethod.Binary)
                If (PosReturn < ll_numstart) And (PosReturn <> 0) Then ll_numstart = PosReturn
            Next i
            'Look for first ASCII character between 97 and 126
            For i = 97 To 126
                PosReturn = InStr(1, ls_next_pono, Chr(i), CompareMethod.Binary)
                If (PosReturn < ll_numstart) And (PosReturn <> 0) Then ll_numstart = PosReturn
            Next i

            ' The text is all digits, for example "1234", which gives "{1234}".
            If ll_numstart = 9999 Then
                pLastPONum = "{" + CStr(Val(pLastPONum)) + "}"
            Else
                Select Case start
                    ' The text starts with a digit, so the counter is the leading part and the
                    ' rest becomes a suffix. For example, "1234AB" has ll_numstart 5 and gives
                    ' "{1234}AB".
                    Case 1
                        ls_right = Microsoft.VisualBasic.Right(ls_next_pono, Len(Trim(pLastPONum)) - ll_numstart + 1)
                        ls_left = Microsoft.VisualBasic.Left(ls_next_pono, ll_numstart - 1)
                        ls_left = CStr(Val(ls_left))
                        pLastPONum = "{" + ls_left + "}" + ls_right
                    Case Else
                        ' The text has no digit, so a "0" is appended and the counter starts at
                        ' zero. For example, "ABC" gives "ABC{0}".
                        If start = 9999 Then
                            ls_next_pono &= "0"
                            pLastPONum = ls_next_pono
                            start = Len(ls_next_pono)
                        End If
                        ' The text up to the first digit becomes the prefix and the remainder
                        ' becomes the counter. For example, "PO1234" has start 3 and gives
                        ' "PO{1234}".
                        ls_right = Microsoft.VisualBasic.Left(ls_next_pono, start - 1)
                        ls_left = Microsoft.VisualBasic.Right(ls_next_pono, Len(Trim(pLastPONum)) - start + 1)
                        ls_left = CStr(Val(ls_left))
                        pLastPONum = ls_right + "{" + ls_left + "}"
                End Select
            End If
            pLastPONum = Trim(pLastPONum)
            ff_AddCurlyBrackets = pLastPONum
            ls_leftdemo = ""

        Catch ex As Exception

        Finally
            rsIMLog = Nothing
        End Try

    End Function

    Private Sub fp_GetPOSettings()
        ' Restores the user's saved choice for rows per page. The current index is passed as the
        ' default for when nothing has been saved.
        ddRows.SelectedIndex = gf_GetSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_PO", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)
    End Sub
#Region "Previous POs"

    ''' <summary>
    ''' Loads orders for the previous-orders grid. The left join adds POAmount, the sum of Units *
    ''' Rate over each order's detail rows, and orders with no detail rows still appear. The grid's
    ''' page index is set after DataBind.
    ''' </summary>
    Private Sub fpBindPreviousPOGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal pPagSize As Integer = 20)
        Dim lsSql As String
        Dim ldt_Data As DataTable
        lsSql = "  SELECT * FROM " + _
                "(SELECT PurchaseOrder.* FROM PurchaseOrder) AS PurchaseOrder LEFT JOIN "
        lsSql += "(SELECT POID AS POIDD, SUM(Units * Rate) AS POAmount FROM PurchaseOrderDetail GROUP BY POID) AS POD ON PurchaseOrder.POID = POD.POIDD "
        Dim lsSortField As String = "" & Session("SortPO")
        ' Only "PONumber" or a sort expression defined on one of the grid's columns can reach the
        ' ORDER BY text. Any other session value falls back to PONumber. The direction is always
        ' either DESC or ASC.
        If Not fp_IsPreviousPOSortExpression(lsSortField) Then
            lsSortField = "PONumber"
        End If
        Dim lsSortOrder As String = If(String.Equals("" & Session("SortPOorder"), "DESC", StringComparison.OrdinalIgnoreCase), "DESC", "ASC")
        lsSql += "ORDER BY " & lsSortField & " " & lsSortOrder
        lsSql += ";"

        Try

            ldt_Data = gf_GetDataTable(Session("cnGlobal"), lsSql, PageNumber, 20, Session("MaximumRecords"), True)
            'show grid with record
            gridPreviousPO.PageSize = pPagSize
            gridPreviousPO.DataSource = ldt_Data
            gridPreviousPO.DataBind()
            gridPreviousPO.CurrentPageIndex = PageNumber

        Catch ex As Exception

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Compares without regard to case. Columns with a blank sort expression are skipped, so an
    ''' empty string only matches when nothing else does, and the function then returns False.
    ''' </summary>
    Private Function fp_IsPreviousPOSortExpression(ByVal pSort As String) As Boolean
        If String.Equals(pSort, "PONumber", StringComparison.OrdinalIgnoreCase) Then Return True
        For Each lCol As DataGridColumn In gridPreviousPO.Columns
            If lCol.SortExpression <> "" AndAlso String.Equals(lCol.SortExpression, pSort, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Opens the previous-orders view. It hides the line-item grid and schedule, disables the
    ''' commands that act on a single order, and resets the sort to order number ascending. The grid
    ''' is bound before fp_BindSubmitImages runs, because that method needs the rows to exist.
    ''' </summary>
    Private Sub lnkViewPreviousPOTab_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkViewPreviousPOTab.Click
        LnkNewRecord.Visible = False
        hdnCurrentTab.Value = "lnkViewPreviousPOTab"
        lblRows.Style.Add("display", "inline-block")
        ddRows.Style.Add("display", "inline-block")
        lnkWorkFlow.Enabled = False
        LnkSave.Enabled = False
        LnkNewRecord.Enabled = False
        lblTotAmt.Style.Add("display", "none")
        pnlSchedule.Style.Add("display", "none")
        GridPODetail.Visible = False
        pnlGridPreviousPOs.Style.Add("display", "block")
        lnkPrint.Enabled = False
        lnkDelete.Enabled = False
        lnkAddLineItem.Enabled = False
        LnkClone.Enabled = False
        lnkOptions.Visible = False
        lnkUpdate.Enabled = False


        ' Each opening of the tab starts in PONumber ASC order. A header click on PONumber then
        ' toggles the order to DESC.
        Session("SortPO") = "PONumber"
        Session("SortPOorder") = "ASC"
        fpBindPreviousPOGrid(gridPreviousPO.CurrentPageIndex, CInt(ddRows.SelectedItem.Value))

        fp_BindSubmitImages()

        fp_SetDetailsPanel()

    End Sub


    ''' <summary>
    ''' Returns to the single-order view. It hides the row-count picker and the previous-orders
    ''' panel, and shows the detail grid, schedule and total again.
    ''' </summary>
    Private Sub lnkViewGeneralPOTab_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkViewGeneralPOTab.Click
        hdnCurrentTab.Value = "lnkViewGeneralPOTab"

        lblRows.Style.Add("display", "none")
        ddRows.Style.Add("display", "none")
        lnkWorkFlow.Enabled = True
        LnkSave.Enabled = True
        LnkNewRecord.Enabled = True
        LnkNewRecord.Visible = True
        lblTotAmt.Style.Add("display", "block")
        pnlSchedule.Style.Add("display", "block")
        GridPODetail.Visible = True
        pnlGridPreviousPOs.Style.Add("display", "none")

    End Sub


    ''' <summary>
    ''' At Init, before any bind, the column at index 2 gets the decimal formatter under the name
    ''' "Amount".
    ''' </summary>
    Private Sub gridPreviousPO_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridPreviousPO.Init
        Dim lColumns As Object() = New Object() {gridPreviousPO.Columns(2)}
        Dim lColumnNames As Object() = New Object() {"Amount"}
        gf_ApplyDecimalFormatterToGridColumn(lColumns, lColumnNames, False)
    End Sub

    ''' <summary>
    ''' Sets each row's approval icon from the value in its hidden field. Codes "0" to "4" map to
    ''' "~/Theme/CustomImages/&lt;code&gt;.png" and to the tooltip in the table. A row without the
    ''' hidden field is treated as "0". Any other value hides the icon, and rows without an
    ''' imgSubmit image are left alone.
    ''' </summary>
    Private Sub fp_BindSubmitImages()

            Dim i As Integer
            Dim lstr_default_path As String = ""

            Dim lImg As System.Web.UI.WebControls.Image
            Dim hstbImage As New Hashtable()
            Dim lstrImgUrl As String
            Dim Rowsdg As DataGridItem = Nothing

            '0- UnSubmitted
            '1- Submitted
            '2- Approved
            '3- Forwarded
            '4- Rejected
            hstbImage.Add("0", "Un Submitted")
            hstbImage.Add("1", "Submitted")
            hstbImage.Add("2", "Approved")
            hstbImage.Add("3", "Forwarded")
            hstbImage.Add("4", "Rejected")

            Try
                For i = 0 To gridPreviousPO.Items.Count - 1

                    If gridPreviousPO.Items.Count = i Then
                        Exit Sub
                    End If
                    lImg = CType(gridPreviousPO.Items(i).FindControl("imgSubmit"), Image)
                    If IsNothing(CType(gridPreviousPO.Items(i).FindControl("HdnApprovalSatusValue"), HiddenField)) Then
                        lstrImgUrl = "0"
                    Else
                        lstrImgUrl = CType(gridPreviousPO.Items(i).FindControl("HdnApprovalSatusValue"), HiddenField).Value
                    End If


                    ' Concatenating with "" turns a Nothing value into an empty string, which
                    ' falls into Case Else.
                    Select Case "" & lstrImgUrl & ""
                        Case "1", "2", "3", "4", "0"
                            If lImg IsNot Nothing Then
                                lImg.ImageUrl = "~/Theme/CustomImages/" & lstrImgUrl & ".png"
                                lImg.ToolTip = hstbImage(lstrImgUrl)
                            End If
                        Case Else
                            If lImg IsNot Nothing Then
                                CType(gridPreviousPO.Items(i).FindControl("imgSubmit"), Image).Visible = False
                            End If
                    End Select
                Next

            Catch ex As Exception

            Finally

            End Try

    End Sub


    ''' <summary>
    ''' Data Bound Event for Purchase Orders Grid
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridPreviousPO_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridPreviousPO.ItemDataBound
        Dim lsLocalCreatedOn As String
        If e.Item.ItemType = ListItemType.Item _
        Or e.Item.ItemType = ListItemType.EditItem _
        Or e.Item.ItemType = ListItemType.AlternatingItem Then

            ' Cell 0 holds POID and cell 1 holds PONumber. Blank cells render as &nbsp;. Rows with
            ' no order number get no click handler, and any handler left from an earlier bind is
            ' removed.
            If e.Item.Cells(1).Text.Replace("&nbsp;", "").Trim <> "" Then
                ' The link passes the raw text of the POID and PONumber cells to the parent
                ' frame's pageLoadfromTabs, which opens the order in the Purchase Orders tab.
                e.Item.Cells(1).Attributes.Add("onclick", "javascript:parent.pageLoadfromTabs('PurchaseOrder/PurchaseOrder.aspx?RedirectedFrom=PurchaseOrder&POID=" & e.Item.Cells(0).Text & "&PONumber=" & e.Item.Cells(1).Text & "','ts_accounting','Purchase Orders','tab_purchaseorder')")
                e.Item.Cells(1).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                e.Item.Cells(1).ToolTip = "Open Purchase Order"
            Else
                e.Item.Cells(1).Attributes.Remove("onclick")
                e.Item.Cells(1).Attributes.Remove("onMouseOver")
                e.Item.Cells(1).ToolTip = ""
            End If

            ' DBNull.ToString gives "", so rows with no CreatedOn get no tooltip. Otherwise the
            ' UTC value is shown in local time as a title on the CreatedOn column, which is found
            ' by name rather than by a fixed index.
            If DataBinder.Eval(e.Item.DataItem, "CreatedOn").ToString <> "" Then
                lsLocalCreatedOn = gf_ConvertUTCDateTimeToLocalTime(DataBinder.Eval(e.Item.DataItem, "CreatedOn").ToString)
                e.Item.Cells(GetDataGridBoundColumnIndexByName(gridPreviousPO, "CreatedOn")).Attributes.Add("title", lsLocalCreatedOn)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Records the new page and rebinds with the selected page size, then redraws the status icons
    ''' on the new rows.
    ''' </summary>
    Private Sub gridPreviousPO_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridPreviousPO.PageIndexChanged
        gridPreviousPO.CurrentPageIndex = e.NewPageIndex
        fpBindPreviousPOGrid(e.NewPageIndex, CInt(ddRows.SelectedItem.Value))
        fp_BindSubmitImages()
    End Sub

    ''' <summary>
    ''' Clicking the current sort column toggles the direction, while a different column starts
    ''' ascending. For example, PONumber ASC followed by a click on PONumber gives DESC, and a click
    ''' on another column then gives that column ASC. The current page index is kept. Errors are
    ''' swallowed.
    ''' </summary>
    Private Sub gridPreviousPO_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridPreviousPO.SortCommand
        Try
            If Session("SortPO") = e.SortExpression.ToString Then
                If Session("SortPOorder") = "ASC" Then
                    Session("SortPOorder") = "DESC"
                Else
                    Session("SortPOorder") = "ASC"
                End If

            Else
                Session("SortPO") = e.SortExpression
                Session("SortPOorder") = "ASC"
            End If

            fpBindPreviousPOGrid(gridPreviousPO.CurrentPageIndex, CInt(ddRows.SelectedItem.Value))
            fp_BindSubmitImages()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Saves the chosen row count for the user, with the user ID upper-cased. It then goes back to
    ''' page 0 before rebinding, so the page index stays in range for the new page size.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged

        gf_WriteSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_PO", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))
        gridPreviousPO.CurrentPageIndex = 0
        fpBindPreviousPOGrid(gridPreviousPO.CurrentPageIndex, CInt(ddRows.SelectedItem.Value))
        fp_BindSubmitImages()

    End Sub

#End Region

    Protected Sub lnkPrintSV1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV1.Click

        fp_PrintReport("Accounting\Purchase Orders Received Details.rpt")

    End Sub

    Protected Sub lnkPrintSV2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV2.Click

        fp_PrintReport("Accounting\Purchase Order List.rpt")

    End Sub

    Protected Sub lnkPrintSV3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV3.Click

        fp_PrintReport("Accounting\Purchase Order Time and Expense Details.rpt")

    End Sub

    ''' <summary>
    ''' Runs a preview ("PV") of the named report, filtered to the current order number with quotes
    ''' doubled. Which text box supplies the number depends on the caption of LnkBtnViewPO. With any
    ''' other caption, or an empty report name, no filter is set. The report path is joined onto
    ''' Session("ReportsPath").
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")

        Dim ls_SelFormula As String = ""
        Dim ls_suppress As String = ""
        Dim ls_and As String = ""
        Dim i_Dest As Short = 0
        Dim PromptValue_arr() As String = Nothing
        Dim PromptField_arr() As String = Nothing
        Dim ReportPath As String = ""
        Dim prompt As String = "{?PARAM"
        Dim lsMessage As String = ""

        If ls_report <> "" Then

            If Me.LnkBtnViewPO.Text = "View Previous POs" Then
                ls_SelFormula = "{PurchaseOrder.PONumber} = '" + TxtPONOAjx.Text.Trim.Replace("'", "''") + "'"
            ElseIf Me.LnkBtnViewPO.Text = "Create New PO" Then
                ls_SelFormula = "{PurchaseOrder.PONumber} = '" + TxtBxAjxListPON.Text.Trim.Replace("'", "''") + "'"
            End If


            ' The filter is kept in Session only when it is not empty, so an empty formula leaves
            ' the previous value in place.
            If ls_SelFormula <> "" Then
                Session("ls_SelFormula") = ls_SelFormula
            End If

            Try
                ReportPath = Session("ReportsPath") & "\" & ls_report

                gp_PrintReportNET("PV", ReportPath, ls_SelFormula, i_Dest, PromptField_arr, PromptValue_arr, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally

            End Try
        End If

    End Sub

    Private Sub lnkEmail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkEmail.Click
        fp_SendEmail()
    End Sub

    ''' <summary>
    ''' Emails the "Purchase Order Invoice" report, filtered to the order number in TxtBxAjxListPON.
    ''' The recipient is looked up in the Employee table using the vendor text box.
    ''' </summary>
    Private Function fp_SendEmail() As Boolean


        Dim VendorEmailId As String = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID='" + TxtAjxVendor.Text.Replace("'", "''") + "'", Session("cnGlobal")).ToString
        ' Two tab characters and the title "Purchase Order List" are appended to the address, and
        ' the whole string is passed to gp_PrintReport as one value.
        VendorEmailId += vbTab & vbTab & "Purchase Order List"
        Dim PartitioningDescription As String
        Dim sSelFormula_EMAIL As String
        Dim ls_SelectionFormulaEMAIL As String
        Dim lsSelFormulaReminder As String

        sSelFormula_EMAIL = "{PurchaseOrder.PONumber} = '" + TxtBxAjxListPON.Text.Replace("'", "''") + "'"
        ls_SelectionFormulaEMAIL = ""
        ' A second formula is built from the session POID wrapped in braces and is passed
        ' alongside the order-number filter.
        ls_SelectionFormulaEMAIL = "{" & Session("POID") & "}"
        lsSelFormulaReminder = ""
        PartitioningDescription = ""
        Dim ParamValue() As String = New String(0) {}
        Dim ParamField() As String = New String(0) {}

        ' The template path is resolved with GetCorrectPath from the reports folder. It is kept in
        ' ViewState, and that ViewState value is what is passed to gp_PrintReport.
        ViewState("ReportFilePathEst") = GetCorrectPath(Session("ReportsPath") & "\", "\Purchase Order Invoice.rpl")
        gp_PrintReport("EMAIL", ViewState("ReportFilePathEst"), _
            sSelFormula_EMAIL, 0, ParamField, ParamValue, _
            VendorEmailId, False, _
            "", False, Nothing, False, False, "", ls_SelectionFormulaEMAIL, "")

    End Function

End Class
