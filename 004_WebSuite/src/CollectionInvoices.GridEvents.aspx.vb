' Drives the invoice grid on the collection page: the filter checkboxes, the grid's column
' formatting, per-row links and computed aging cells, the footer totals, paging, and the
' date-range dropdown. Rows are rebound from the DataTable held in Session("Collection_dtIR")
' through BindGrid, so paging and page-size changes never query again. While each row binds, it
' reads cells by fixed position (3 invoice date, 4 project or "JOINT INV", 10 client, 32 combined
' flag, 37 status, 38 terms) and writes cells 15, 16 and 36. The footer then sums the amount cells
' of the rows already bound on the page.
Option Strict Off
Imports System.Data.OleDb
Imports System.Text
Imports System.Web.UI.WebControls

Partial Public Class CollectionInvoices
    Inherits BasePage

   ''' <summary>
   ''' Showing late-fee invoices clears the draft filter and disables the draft, printed/unprinted,
   ''' chkISC and chkISO filters, so those filters cannot be combined with it; unchecking enables
   ''' them again.
   ''' </summary>
   Protected Sub chkShowLateFeeInv_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowLateFeeInv.CheckedChanged
      If Me.chkDraftInv.Checked = True Then
         Me.chkDraftInv.Checked = False
      End If
      Me.chkDraftInv.Enabled = Not (Me.chkShowLateFeeInv.Checked)
      Me.chkISC.Enabled = Not (Me.chkShowLateFeeInv.Checked)
      Me.chkISO.Enabled = Not (Me.chkShowLateFeeInv.Checked)
      Me.chkPrinted.Enabled = Not (Me.chkShowLateFeeInv.Checked)
      Me.chkUnprinted.Enabled = Not (Me.chkShowLateFeeInv.Checked)
   End Sub

   ''' <summary>
   ''' Mirror of the late-fee handler: checking drafts clears chkLateFee and disables it along with
   ''' the printed/unprinted, chkISC and chkISO filters until drafts are unchecked.
   ''' </summary>
   Protected Sub chkDraftInv_CheckedChanged(sender As Object, e As EventArgs) Handles chkDraftInv.CheckedChanged
      If Me.chkLateFee.Checked = True Then
         Me.chkLateFee.Checked = False
      End If

      Me.chkISC.Enabled = Not (Me.chkDraftInv.Checked)
      Me.chkISO.Enabled = Not (Me.chkDraftInv.Checked)
      Me.chkLateFee.Enabled = Not (Me.chkDraftInv.Checked)
      Me.chkPrinted.Enabled = Not (Me.chkDraftInv.Checked)
      Me.chkUnprinted.Enabled = Not (Me.chkDraftInv.Checked)
   End Sub

   Private Sub gridIRCC_Init(sender As Object, e As EventArgs) Handles gridIRCC.Init
      ' The two arrays pair by position, so all twelve columns listed here (6–9, 11, 20–22, 42–45)
      ' get the "Amount" decimal formatting; adding a column means adding a matching entry to the
      ' type array.
      Dim larr_BoundCols() As Object = {gridIRCC.Columns(6), _
                                                                gridIRCC.Columns(7), gridIRCC.Columns(8), _
                                                                gridIRCC.Columns(9), _
                                                                gridIRCC.Columns(11), _
                                                                gridIRCC.Columns(20), _
                                                                gridIRCC.Columns(21), _
                                                                gridIRCC.Columns(22), gridIRCC.Columns(42), _
                                                                gridIRCC.Columns(43), _
                                                                gridIRCC.Columns(44), _
                                                                gridIRCC.Columns(45)}

      Dim larr_BoundColTypes() As Object = {"Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount"}
      Call mdlWebUI.gf_ApplyDecimalFormatterToGridColumn(larr_BoundCols, larr_BoundColTypes, False)
   End Sub

   Private Sub gridIRCC_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridIRCC.ItemDataBound
      Dim lstr_InvoiceNo As String
      Dim lstr_JnlID As String
      Dim lrdr_InvoiceDetail As System.Data.IDataReader
      Dim lstr_GraceDays As String


      ' Header, footer and separator rows skip the per-row work; the footer is handled separately
      ' below.
      If (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.AlternatingItem) Then

         lstr_InvoiceNo = CType(e.Item.FindControl("txtInvoiceNo"), TextBox).Text

         ' Cell 4 doubles as the project ID for links and as the "JOINT INV" marker tested next.
         lstr_JnlID = e.Item.Cells(4).Text
         ' Any exception while wiring the links is caught and ignored, so a bad row still renders
         ' with its remaining cells.
         Try
            'Payment History link
            If e.Item.Cells(4).Text.ToUpper() = "JOINT INV" Then
               e.Item.Cells(35).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
               If CBool(Hdn_AllowReadPayment.Value) AndAlso (Session("MainSecurity_PAYMENT") = True) Then
                  e.Item.Cells(35).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=RetainerHistory&pClientID=" & e.Item.Cells(10).Text & "','ReceiveItem','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
               Else
                  e.Item.Cells(35).Attributes.Add("onclick", "javascript:return false;")
                  e.Item.Cells(35).ToolTip = "feature disbaled due to your security settings."
                  Me.grdPaymentHistory.ToolTip = "payment details disabled due to your security settings."
               End If

            Else
               e.Item.Cells(35).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
               If CBool(Hdn_AllowReadPayment.Value) AndAlso (Session("MainSecurity_PAYMENT") = True) Then
                  e.Item.Cells(35).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=RetainerHistory&pProjectID=" & lstr_JnlID & "','ReceiveItem','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
               Else
                  e.Item.Cells(35).Attributes.Add("onclick", "javascript:return false;")
                  e.Item.Cells(35).ToolTip = "feature disabled due to your security settings"
                  Me.grdPaymentHistory.ToolTip = "payment details disabled due to your security settings."

               End If
            End If

            ' The journal link only gets its overlay script when the session allows updates;
            ' otherwise it keeps its default postback behaviour.
            If Session("Collection_AllowUpdate_IR") = True Then
               CType(e.Item.FindControl("lstProjJournal"), LinkButton).Attributes.Add("onclick", "javascript:return parent.parent.showHideoverlay('Project/ProjectJournal.aspx?jProjectID=" & lstr_JnlID & "&jLinkID=" & lstr_InvoiceNo & "&JType=2&calledfrom=CS','true')")
            End If

            ' Status "B" rows lock the journal link unless editing of those invoices is allowed;
            ' removing href as well as disabling stops the rendered link from posting back.
            If e.Item.Cells(37).Text.Trim() = "B" AndAlso Session("Collection_AllowEditingOfPostedInvoice") = False Then
               CType(e.Item.FindControl("lstProjJournal"), LinkButton).Enabled = False
               CType(e.Item.FindControl("lstProjJournal"), LinkButton).Attributes.Remove("href")
            End If
         Catch excp As Exception
         End Try

         ' The same "B" status colours the whole row blue regardless of permissions.
         If e.Item.Cells(37).Text.Trim() = "B" Then
            e.Item.ForeColor = Drawing.Color.Blue
         End If

         ' Empty bound cells render as "&nbsp;". Showing 0 in currency keeps the display and the
         ' footer sum numeric.
         If IsNothing(e.Item.Cells(7).Text.Replace("&nbsp;", "")) OrElse e.Item.Cells(7).Text.Replace("&nbsp;", "") = "" Then
            e.Item.Cells(7).Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
         End If
         If IsNothing(e.Item.Cells(6).Text.Replace("&nbsp;", "")) OrElse e.Item.Cells(6).Text.Replace("&nbsp;", "") = "" Then
            e.Item.Cells(6).Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
         End If

         ' Columnnames are left to mainatin oldest code, warning. ,^)
         lrdr_InvoiceDetail = Nothing
         Try
            'to show all the projects related from a combined invoice' as many projects are generated in tranaction table with same project id
            If e.Item.Cells(32).Text = "-1" Then
               Dim ls_ProjectID As StringBuilder
               ls_ProjectID = New StringBuilder()

               lrdr_InvoiceDetail = gf_ExecuteReader("SELECT ProjectID FROM TransactionTable WHERE PayID IS NULL AND TransactionInvNum = '" & CType(e.Item.FindControl("txtInvoiceNo"), TextBox).Text.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
               While (lrdr_InvoiceDetail.Read)
                  If ls_ProjectID.Length = 0 Then
                     ls_ProjectID.Append(lrdr_InvoiceDetail.Item(0).ToString)
                  Else
                     ls_ProjectID.Append(" | " & lrdr_InvoiceDetail.Item(0).ToString)
                  End If
               End While

               If ls_ProjectID.Length > 0 Then
                  e.Item.Cells(36).Text = ls_ProjectID.ToString
                  e.Item.Cells(36).ToolTip = ls_ProjectID.ToString
               End If
            Else
               e.Item.Cells(36).Text = e.Item.Cells(4).Text
               e.Item.Cells(36).ToolTip = e.Item.Cells(4).Text
            End If

            Dim ls_ProjectType As String
            ls_ProjectType = String.Empty
            Dim ls_ProjectCurrency As String
            ls_ProjectCurrency = String.Empty

            ' CBool turns "-1" into True, so combined invoices take their terms from the client
            ' record and other rows use the term in cell 38; an empty term falls back to 30 days.
            If Not CBool(e.Item.Cells(32).Text) Then
               If IsNothing(e.Item.Cells(38).Text.Trim().Replace("&nbsp;", "")) = False AndAlso e.Item.Cells(38).Text.Trim().Replace("&nbsp;", "") <> "" Then
                  lstr_GraceDays = gf_GetGraceDays(e.Item.Cells(38).Text.ToString())
               Else
                  lstr_GraceDays = "30"
               End If

            Else
               lstr_GraceDays = gf_ExecuteQueryScalar("SELECT TermID FROM Client WHERE ClientID = '" & e.Item.Cells(10).Text.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
               If lstr_GraceDays <> "" Then
                  lstr_GraceDays = gf_GetGraceDays(lstr_GraceDays)
               Else
                  lstr_GraceDays = "30"
               End If

            End If


            ' gf_GetGraceDays can still return an empty string, so 30 days is the final default
            ' before parsing.
            If lstr_GraceDays = "" Then
               lstr_GraceDays = "30"
            End If

            ' Cell 15 becomes the invoice date plus grace days and cell 16 the days elapsed since
            ' then. For an invoice dated 45 days ago with 30 grace days, the due date is 15 days
            ' ago and cell 16 shows 15.
            e.Item.Cells(15).Text = DateAdd(DateInterval.Day, Double.Parse(lstr_GraceDays), CDate(e.Item.Cells(3).Text))
            e.Item.Cells(16).Text = DateDiff(DateInterval.Day, CType(e.Item.Cells(15).Text, Date), Now, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1).ToString()
            ' A due date still in the future gives a negative count, which is shown as 0 days
            ' late.
            If CDbl(e.Item.Cells(16).Text) < 0 Then
               e.Item.Cells(16).Text = 0
            End If

            ' Rows whose cell 8 amount is zero or negative also show 0 days late; Option Strict
            ' Off lets the cell text compare with the number.
            If e.Item.Cells(8).Text <= 0 Then
               e.Item.Cells(16).Text = 0
            End If

         Catch ex As Exception
            ' Errors from the queries or date parsing are reported without stopping the binding of
            ' other rows, and Finally closes the reader even when it was never opened.
            gp_ExceptionHandler(ex, False, "")

         Finally
            gp_CloseReader(lrdr_InvoiceDetail)
         End Try

      End If
      ' The footer binds after the item rows, so gridIRCC.Items already holds this page's rows and
      ' the totals cover only the visible page.
      If e.Item.ItemType = ListItemType.Footer Then
         e.Item.Cells(1).Text = "Totals"
         e.Item.Cells(1).Style.Add("font-weight", "bold")

         Dim lint_i As Integer

         For lint_i = 6 To 8
            Dim ldbl_total As Double

            ldbl_total = 0
            For Each ldgi_DataGridItem As DataGridItem In Me.gridIRCC.Items
               ' Cells that do not read as numeric are skipped rather than failing the sum; the
               ' empty-cell zero fill above keeps columns 6 and 7 numeric.
               If IsNumeric(ldgi_DataGridItem.Cells(lint_i).Text) Then
                  ldbl_total = ldbl_total + CDbl(ldgi_DataGridItem.Cells(lint_i).Text)
               End If
            Next
            e.Item.Cells(lint_i).Text = FormatCurrency(ldbl_total, gs_DecimalPlacesForAmounts)
            e.Item.Cells(lint_i).Style.Add("font-weight", "bold")
         Next

      End If
   End Sub

   Private Sub gridIRCC_PageIndexChanged(source As Object, e As DataGridPageChangedEventArgs) Handles gridIRCC.PageIndexChanged

      ' Errors during paging are ignored, leaving the grid as it was if rebinding fails.
      On Error Resume Next

      Me.gridIRCC.CurrentPageIndex = e.NewPageIndex
      ' Clearing the selection stops the selected position from carrying over to an unrelated row
      ' on the new page.
      Me.gridIRCC.SelectedIndex = -1
      Call BindGrid(Me.gridIRCC, CType(Session("Collection_dtIR"), DataTable))
      gridIRCC.SelectedIndex = -1
   End Sub

   Private Sub ddRows_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddRows.SelectedIndexChanged
      ' Resetting to the first page keeps the current index within the page count of the new page
      ' size.
      Me.gridIRCC.CurrentPageIndex = 0
      Me.gridIRCC.PageSize = ddRows.SelectedValue
      ' The dropdown's index, not its value, is saved as the user's NUMBER_OF_ROWS_IR setting.
      Call gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_IR", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))
      Me.gridIRCC.SelectedIndex = -1
      Call BindGrid(Me.gridIRCC, CType(Session("Collection_dtIR"), DataTable))
   End Sub

   Protected Sub ddPTOPeriod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddPTOPeriod.SelectedIndexChanged
      ' Refills the date boxes for the chosen period and returns focus to the dropdown after the
      ' postback.
      Call fp_FillDatedd()
      ddPTOPeriod.Focus()
   End Sub

   Private Sub fp_FillDatedd()
      Dim ldt_BeginDate As Date, ldt_EndDate As Date
      Dim li_days As Integer
      Dim StrSelectedText As String
      StrSelectedText = ddPTOPeriod.SelectedValue.ToString.ToUpper

      Select Case StrSelectedText
         ' "ALL" writes 1/1/1970 to 1/1/2099 itself, "AS OF" runs from 1/1/1970 to today, and
         ' "CUSTOM" keeps the dates typed in the boxes.
         Case "ALL"
            txtDateFrom1.Text = CDate("1/1/1970").Date
            txtDateTo1.Text = CDate("1/1/2099").Date
         Case "AS OF"
            ldt_BeginDate = CDate("1/1/1970")
            ldt_EndDate = Today
         ' Stepping back (day − 1) days gives the first of the month; adding a month and taking
         ' off a day gives its last day. On the 17th, li_days is 16, so the range runs from the
         ' 1st to the month's final day.
         Case "THIS MONTH"
            ldt_BeginDate = CDate(Now.ToString)
            ldt_EndDate = CDate(Now.ToString)
            li_days = Val(DatePart(DateInterval.Day, ldt_BeginDate)) - 1 ''--- Today docimal one
            ldt_BeginDate = DateAdd(DateInterval.Day, -1 * li_days, ldt_BeginDate)
            ldt_EndDate = DateAdd(DateInterval.Month, 1, ldt_BeginDate)
            ldt_EndDate = DateAdd(DateInterval.Day, -1, ldt_EndDate)
         Case "LAST MONTH"
            ' Same calculation as THIS MONTH, started one month earlier, giving the first and last
            ' days of the previous month.
            ldt_BeginDate = CDate(DateAdd(DateInterval.Month, -1, Now()).ToString)
            ldt_EndDate = CDate(DateAdd(DateInterval.Month, -1, Now()).ToString)
            li_days = Val(DatePart(DateInterval.Day, ldt_BeginDate)) - 1 ''--- Today docimal one
            ldt_BeginDate = DateAdd(DateInterval.Day, -1 * li_days, ldt_BeginDate)
            ldt_EndDate = DateAdd(DateInterval.Month, 1, ldt_BeginDate)
            ldt_EndDate = DateAdd(DateInterval.Day, -1, ldt_EndDate)
         Case "AS OF LAST MONTH"
            ' Starts at the fixed beginning date and ends on the last day of the previous month,
            ' using the same first-of-month step on the end date.
            ldt_BeginDate = CDate(gf_ConvertDateToString("1", "1", "1970"))
            ldt_EndDate = CDate(DateAdd(DateInterval.Month, -1, Now()).ToString)
            li_days = Val(DatePart(DateInterval.Day, ldt_EndDate)) - 1 ''--- Today docimal one
            ldt_EndDate = DateAdd(DateInterval.Day, -1 * li_days, ldt_EndDate)
            ldt_EndDate = DateAdd(DateInterval.Month, 1, ldt_EndDate)
            ldt_EndDate = DateAdd(DateInterval.Day, -1, ldt_EndDate)
         Case "THIS YEAR TO DATE"
            ' Adding 1 − DayOfYear days reaches the first of January; on day 40 that is 39 days
            ' back.
            ldt_BeginDate = DateAdd(DateInterval.Day, DateTime.Today.DayOfYear * (-1) + 1, DateTime.Today)
            ldt_EndDate = CDate(Now.ToShortDateString)
         Case "THIS YEAR"
            ldt_BeginDate = DateAdd(DateInterval.Day, DateTime.Today.DayOfYear * (-1) + 1, DateTime.Today)
            ldt_EndDate = DateAdd(DateInterval.Month, 12, ldt_BeginDate)
            ldt_EndDate = DateAdd(DateInterval.Day, -1, ldt_EndDate)
         Case "THIS FISCAL YEAR TO DATE"
            ' Fiscal ranges start from the company begin date in the session; the full year ends
            ' twelve months later less one day.
            ldt_BeginDate = Session("gs_CoFYBeginDate")
            ldt_EndDate = CDate(Now.ToShortDateString)
         Case "THIS FISCAL YEAR"
            ldt_BeginDate = Session("gs_CoFYBeginDate")
            ldt_EndDate = DateAdd(DateInterval.Month, 12, ldt_BeginDate)
            ldt_EndDate = DateAdd(DateInterval.Day, -1, ldt_EndDate)
         ' Builds last month's range, then moves the start back one more month, so the range
         ' covers two whole calendar months ending with last month.
         Case "LAST 2 MONTHS"
            ldt_BeginDate = CDate(DateAdd(DateInterval.Month, -1, Now()).ToString)
            ldt_EndDate = CDate(DateAdd(DateInterval.Month, -1, Now()).ToString)
            li_days = Val(DatePart(DateInterval.Day, ldt_BeginDate)) - 1 ''--- Today docimal one
            ldt_BeginDate = DateAdd(DateInterval.Day, -1 * li_days, ldt_BeginDate)
            ldt_EndDate = DateAdd(DateInterval.Month, 1, ldt_BeginDate)
            ldt_EndDate = DateAdd(DateInterval.Day, -1, ldt_EndDate)
            ldt_BeginDate = CDate(DateAdd(DateInterval.Month, -1, ldt_BeginDate).ToString)
         Case "LAST 3 MONTHS"
            ldt_BeginDate = CDate(DateAdd(DateInterval.Month, -1, Now()).ToString)
            ldt_EndDate = CDate(DateAdd(DateInterval.Month, -1, Now()).ToString)
            li_days = Val(DatePart(DateInterval.Day, ldt_BeginDate)) - 1 ''--- Today docimal one
            ldt_BeginDate = DateAdd(DateInterval.Day, -1 * li_days, ldt_BeginDate)
            ldt_EndDate = DateAdd(DateInterval.Month, 1, ldt_BeginDate)
            ldt_EndDate = DateAdd(DateInterval.Day, -1, ldt_EndDate)
            ' As with two months, but the start moves back two more months, giving three whole
            ' months ending with last month.
            ldt_BeginDate = CDate(DateAdd(DateInterval.Month, -2, ldt_BeginDate).ToString)
         Case "CUSTOM"
            Exit Sub
      End Select

      ' "ALL" has already written both boxes and left the locals unset, so only the other periods
      ' copy the computed dates.
      If ddPTOPeriod.SelectedValue.ToString.ToUpper <> "ALL" Then
         txtDateFrom1.Text = ldt_BeginDate.Date
         txtDateTo1.Text = ldt_EndDate.Date
      End If

   End Sub

   ''' <summary>
   ''' Any change of the selected row refreshes the session values through fp_FloodSessionVariables.
   ''' </summary>
   Protected Sub gridIRCC_SelectedIndexChanged(ldgi_DataGridItem As DataGridItem, e As EventArgs)
      Call fp_FloodSessionVariables()
   End Sub
End Class
