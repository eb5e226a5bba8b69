Imports System.Data.OleDb
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Services
Imports ZenveLia.ServicesMessageStats

Partial Class CollectionInvoices
    Inherits BasePage

    ''' <summary>
    ''' Copies the selected grid row into ViewState and Session, points the parent frame at the
    ''' journal page, and then works out which invoice template file to print with. The whole body
    ''' sits in one Try with an empty Catch. Any failure, such as no selected row (SelectedIndex -1
    ''' makes Items(-1) throw), stops the method silently and keeps whatever session values were
    ''' already written.
    ''' </summary>
    Private Sub fp_FloodSessionVariables()
        Try
            'SAM-314
            ViewState.Item("fs_InvoiceNo") = CType(gridIRCC.Items(gridIRCC.SelectedIndex).FindControl("txtInvoiceNo"), System.Web.UI.WebControls.TextBox).Text

            ' The transaction ID goes into ViewState first and is copied from there into Session
            ' below.
            ViewState.Item("lsTransID") = CType(gridIRCC.Items(gridIRCC.SelectedIndex).FindControl("hdnTransactionID"), System.Web.UI.WebControls.HiddenField).Value

            ' Row values are read by fixed cell position: 39 late-fee flag, 40 contract type, 4
            ' project ID, 32 joint flag, 33 manual flag, 41 invoice type. Adding, removing or
            ' reordering grid columns shifts these and silently reads the wrong fields.
            Session.Item("IsLateFeeInvoice") = gridIRCC.SelectedItem.Cells(39).Text
            'SAM-911 Change the Invoice Type selection to IR_ContractType 
            Session.Item("IR_ContractType") = gridIRCC.SelectedItem.Cells(40).Text
            Session.Item("IR_ProjectIDPassedToJournal") = gridIRCC.SelectedItem.Cells(4).Text

            Session.Item("IR_InvNum") = CType(gridIRCC.SelectedItem.FindControl("txtInvoiceNo"), System.Web.UI.WebControls.TextBox).Text

            Session.Item("IR_TransID") = ViewState.Item("lsTransID")
            Session.Item("IR_IsJointInv") = gridIRCC.SelectedItem.Cells(32).Text
            Session.Item("IR_IsManualInv") = gridIRCC.SelectedItem.Cells(33).Text

            ' An empty DataGrid cell renders as "&nbsp;", so removing it makes an empty cell yield
            ' "".
            Session.Item("IR_ProjectInvoiceType") = gridIRCC.SelectedItem.Cells(41).Text.Trim.Replace("&nbsp;", "")
            ' FindControl returns Nothing when the row has no template box. In that case
            ' IR_ProjectInvoiceFile keeps whatever the session already held. Appending "" turns a
            ' Nothing text into an empty string.
            If CType(gridIRCC.SelectedItem.FindControl("txtInvoiceTemplate"), System.Web.UI.WebControls.TextBox) IsNot Nothing Then
                Session.Item("IR_ProjectInvoiceFile") = CType(gridIRCC.SelectedItem.FindControl("txtInvoiceTemplate"), System.Web.UI.WebControls.TextBox).Text & ""
            End If
            ' Both query values are passed through Uri.EscapeDataString, so characters such as &,
            ' quotes or spaces in an invoice number or project ID are percent-encoded rather than
            ' breaking the URL or the script.
            Page.ClientScript.RegisterClientScriptBlock(GetType(CollectionInvoices), "Alert Message", "<script language=Javascript>parent.document.getElementById('f2').src='Collection_Journal.aspx?pInvNum=" & Uri.EscapeDataString(Session.Item("IR_InvNum")) & "&jProjectID=" & Uri.EscapeDataString(gridIRCC.SelectedItem.Cells(4).Text) & "';</script>")

            ' The cell text is converted to Boolean, so "True"/"False" work and any other text
            ' throws into the outer Catch. A late-fee invoice is forced to "Standard" so the
            ' template choice below always runs for it.
            If Session.Item("IsLateFeeInvoice") = True Then
                Session.Item("IR_ProjectInvoiceType") = "Standard"
            End If

            ' Or evaluates both sides. The choice only happens when a contract type is present,
            ' and the type then becomes "Custom". Manual is tested before joint. For example, a
            ' manual late-fee invoice goes Standard, then Custom, then the fixed "Manual
            ' Invoices\Finance Charge Invoice.rpc" file.
            If Session.Item("IR_ProjectInvoiceFile") = "" Or Session.Item("IR_ProjectInvoiceType") = "Standard" Then
                If Session.Item("IR_ContractType") <> "" Then 'SAM-911
                    Session.Item("IR_ProjectInvoiceType") = "Custom"
                    If Session.Item("IR_IsManualInv") = True Then
                        If Session.Item("IsLateFeeInvoice") = True Then
                            Session.Item("IR_ProjectInvoiceFile") = "Manual Invoices\Finance Charge Invoice.rpc"
                        Else
                            ' A missing setting falls back to "", so the file name becomes empty
                            ' rather than Nothing.
                            Session.Item("IR_ProjectInvoiceFile") = gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "REPORTS_MANUALINV", "") & ""
                        End If
                    Else
                        If Session.Item("IR_IsJointInv") = True Then
                            Session.Item("IR_ProjectInvoiceFile") = gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "REPORTS_JOINTINV", "") & ""
                        Else  ' ***** REGULAR: CONTRACTUAL, T&M & NON-PROJECT
                            'SAM-911
                            If gridIRCC.Items(gridIRCC.SelectedIndex).FindControl("txtInvoiceTemplate") IsNot Nothing Then
                                ' A blank per-row template means the template is looked up from
                                ' the project ID and invoice number. Otherwise the row's own text
                                ' wins.
                                If CType(gridIRCC.Items(gridIRCC.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text.Trim = "" Then
                                    Session.Item("IR_ProjectInvoiceFile") = ff_GetInvoiceTemplate(gridIRCC.SelectedItem.Cells(4).Text, CType(gridIRCC.SelectedItem.FindControl("txtInvoiceNo"), System.Web.UI.WebControls.TextBox).Text)
                                Else
                                    Session.Item("IR_ProjectInvoiceFile") = CType(gridIRCC.Items(gridIRCC.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text
                                End If

                            Else
                                Session.Item("IR_ProjectInvoiceFile") = ff_GetInvoiceTemplate(gridIRCC.SelectedItem.Cells(4).Text, (CType(gridIRCC.SelectedItem.FindControl("txtInvoiceNo"), System.Web.UI.WebControls.TextBox).Text))
                            End If

                        End If
                    End If
                End If
            End If
        Catch ex As System.Exception
        End Try
    End Sub


    'CRI
    <WebMethod()> Public Shared Function GetNames(ByVal InvNum As String) As clsCollection_Names()
        ' Shared and marked as a WebMethod, so it is called without a page instance. It reads only
        ' its argument and the data store, never Session or controls. It returns one
        ' clsCollection_Names per row of the table for the invoice number, and an empty array when
        ' there are no rows.
        Dim l_clsCollection_Names As clsCollection_Names
        Dim l_List As List(Of clsCollection_Names) = New List(Of clsCollection_Names)()
        Dim l_dtNames As Data.DataTable = clsCollection_DataStore.GetDataTable(InvNum)
        For Each row As Data.DataRow In l_dtNames.Rows
            l_clsCollection_Names = New clsCollection_Names()
            ' A null TranDate gives empty text, which CDate rejects, so that row makes the whole
            ' call fail.
            l_clsCollection_Names.TransType = row("TranType").ToString()
            'SAM-753
            l_clsCollection_Names.TransDate = FormatDateTime((CDate(row("TranDate").ToString())), DateFormat.ShortDate)

            l_clsCollection_Names.TransInvNum = row("Invoice").ToString()
            ' The amount text is formatted as currency with gs_DecimalPlacesForAmounts digits
            ' after the point, using the current culture's symbol.
            l_clsCollection_Names.TransAmount = FormatCurrency(CType(row("Amount").ToString(), String), gs_DecimalPlacesForAmounts)
            l_List.Add(l_clsCollection_Names)
        Next
        Return l_List.ToArray()
    End Function

    ''' <summary>
    ''' Binds grdPaymentHistory to a table with no rows whose four column names match the fields
    ''' GetNames reads, so the grid is built with those columns but no data.
    ''' </summary>
    Private Sub ldgrd()
        Dim shpTree As New Data.DataTable("Names")

        Dim TranType As New Data.DataColumn("TranType")
        Dim TranDate As New Data.DataColumn("TranDate")
        Dim Invoice As New Data.DataColumn("Invoice")
        Dim Amount As New Data.DataColumn("Amount")

        shpTree.Columns.AddRange(New DataColumn() {TranType, TranDate, Invoice, Amount})

        grdPaymentHistory.DataSource = shpTree

        grdPaymentHistory.DataBind()
    End Sub

    ''' <summary>
    ''' Turns the selected period into a from/to pair and writes both into txtDateFrom1/txtDateTo1
    ''' through gf_ConvertDateToString. A period not listed here leaves both dates at the Date
    ''' default (1/1/0001), and that value is still written out at the end.
    ''' </summary>
    Private Sub fp_FillDateTextBox()
        Dim ldTempToDate As Date
        Dim ldTempFromDate As Date
        Dim liDayOftheWeek As Integer
        Dim lsPTOPeriod As String

        lsPTOPeriod = ddPTOPeriod.SelectedValue.ToString.ToUpper
        ' "ALL" writes its fixed range directly, and the final block skips it so it is not
        ' overwritten.
        If lsPTOPeriod = "ALL" Then
            txtDateFrom1.Text = gf_ConvertDateToString("1", "1", "1970")
            txtDateTo1.Text = gf_ConvertDateToString("1", "1", "2099")

        ElseIf lsPTOPeriod = "AS OF" Then
            ldTempFromDate = CDate(gf_ConvertDateToString("1", "1", "1970"))
            If txtDateTo.Text = "" Then
                ldTempToDate = CDate(Now.ToShortDateString)
            Else
                ldTempToDate = CDate(txtDateTo1.Text)
            End If

        ElseIf lsPTOPeriod = "THIS MONTH" Then
            ldTempFromDate = CDate(Now.ToString)
            ldTempToDate = CDate(Now.ToString)
            ' Holds the day of the month minus one, so subtracting it lands on the 1st. On March
            ' 17 that is 16 days back to March 1, then plus one month gives April 1, and minus one
            ' day gives March 31.
            liDayOftheWeek = Val(DatePart(DateInterval.Day, ldTempFromDate)) - 1
            ldTempFromDate = DateAdd(DateInterval.Day, (-1 * liDayOftheWeek), ldTempFromDate)
            ldTempToDate = DateAdd(DateInterval.Month, 1, ldTempFromDate)
            ldTempToDate = DateAdd(DateInterval.Day, -1, ldTempToDate)

        ElseIf lsPTOPeriod = "LAST MONTH" Then
            ' Shifting back one month first lets DateAdd clamp the day. On March 31 it gives the
            ' last day of February, then February 1, then the end of February.
            ldTempFromDate = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
            ldTempToDate = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
            liDayOftheWeek = Val(DatePart(DateInterval.Day, ldTempFromDate)) - 1
            ldTempFromDate = DateAdd(DateInterval.Day, (-1 * liDayOftheWeek), ldTempFromDate)
            ldTempToDate = DateAdd(DateInterval.Month, 1, ldTempFromDate)
            ldTempToDate = DateAdd(DateInterval.Day, -1, ldTempToDate)

        ElseIf lsPTOPeriod = "AS OF LAST MONTH" Then
            ' Runs from the fixed 1970 start to the last day of the previous month, built by the
            ' same first-of-month, plus one month, minus one day steps.
            ldTempFromDate = CDate(gf_ConvertDateToString("1", "1", "1970"))
            ldTempToDate = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
            liDayOftheWeek = Val(DatePart(DateInterval.Day, ldTempToDate)) - 1
            ldTempToDate = DateAdd(DateInterval.Day, (-1 * liDayOftheWeek), ldTempToDate)
            ldTempToDate = DateAdd(DateInterval.Month, 1, ldTempToDate)
            ldTempToDate = DateAdd(DateInterval.Day, -1, ldTempToDate)

        ElseIf lsPTOPeriod = "THIS YEAR TO DATE" Then
            ' Subtracting DayOfYear - 1 days lands on January 1. For example, day 45 goes back 44
            ' days.
            ldTempFromDate = DateAdd(DateInterval.Day, 0 - Today.DayOfYear + 1, Today)
            ldTempToDate = CDate(Now.ToShortDateString)

        ElseIf lsPTOPeriod = "THIS YEAR" Then
            ldTempFromDate = DateAdd(DateInterval.Day, 0 - Today.DayOfYear + 1, Today)
            ' January 1 plus 12 months minus one day gives December 31 of the same year.
            ldTempToDate = DateAdd(DateInterval.Month, 12, ldTempFromDate)
            ldTempToDate = DateAdd(DateInterval.Day, -1, ldTempToDate)

        ElseIf lsPTOPeriod = "THIS FISCAL YEAR TO DATE" Then
            ' The fiscal start comes from the session. An empty or unparsable value makes CDate
            ' throw, and nothing here catches it.
            ldTempFromDate = CDate(Session("gs_CoFYBeginDate"))
            ldTempToDate = CDate(Now.ToShortDateString)

        ElseIf lsPTOPeriod = "THIS FISCAL YEAR" Then
            ldTempFromDate = CDate(Session("gs_CoFYBeginDate"))
            ldTempToDate = DateAdd(DateInterval.Month, 12, ldTempFromDate)
            ldTempToDate = DateAdd(DateInterval.Day, -1, ldTempToDate)

        ElseIf lsPTOPeriod = "LAST 2 MONTHS" Then
            ' Builds last month's range first and then moves only the start back one more month.
            ' Run on March 17 this gives January 1 to the end of February.
            ldTempFromDate = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
            ldTempToDate = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
            liDayOftheWeek = Val(DatePart(DateInterval.Day, ldTempFromDate)) - 1
            ldTempFromDate = DateAdd(DateInterval.Day, (-1 * liDayOftheWeek), ldTempFromDate)
            ldTempToDate = DateAdd(DateInterval.Month, 1, ldTempFromDate)
            ldTempToDate = DateAdd(DateInterval.Day, -1, ldTempToDate)
            ldTempFromDate = CDate(DateAdd(DateInterval.Month, -1, ldTempFromDate).ToString)

        ElseIf lsPTOPeriod = "LAST 3 MONTHS" Then
            ldTempFromDate = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
            ldTempToDate = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
            liDayOftheWeek = Val(DatePart(DateInterval.Day, ldTempFromDate)) - 1
            ldTempFromDate = DateAdd(DateInterval.Day, (-1 * liDayOftheWeek), ldTempFromDate)
            ldTempToDate = DateAdd(DateInterval.Month, 1, ldTempFromDate)
            ldTempToDate = DateAdd(DateInterval.Day, -1, ldTempToDate)
            ' Same as above, but the start moves back two months. On March 17 this gives December
            ' 1 to the end of February.
            ldTempFromDate = CDate(DateAdd(DateInterval.Month, -2, ldTempFromDate).ToString)

        ElseIf lsPTOPeriod = "CUSTOM" Then
            ' Parses whatever the user typed, so invalid text throws out of this method.
            ldTempFromDate = CDate(txtDateFrom1.Text)
            ldTempToDate = CDate(txtDateTo1.Text)

        End If

        If ddPTOPeriod.SelectedValue.ToString.ToUpper <> "ALL" Then
            txtDateFrom1.Text = gf_ConvertDateToString(ldTempFromDate.Day, ldTempFromDate.Month, ldTempFromDate.Year)
            txtDateTo1.Text = gf_ConvertDateToString(ldTempToDate.Day, ldTempToDate.Month, ldTempToDate.Year)
        End If

    End Sub

    ''' <summary>
    ''' Handles the Click event of the lnkPrint control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrint.Click
        fp_Print("PV")
    End Sub

    ''' <summary>
    ''' Prints or previews the selected invoice.
    ''' </summary>
    ''' <param name="PRorPV">Print or preview mode.</param>
    Private Sub fp_Print(ByVal PRorPV As String)

        ' Without a selected row there is no invoice number or template to print, so the user is
        ' told and nothing else happens.
        If gridIRCC IsNot Nothing AndAlso gridIRCC.SelectedIndex = -1 Then
            Alert.Show("None of the invoice has been selected. Please check at least one invoice in the below grid.", , , , Me.Page.Title)
            Exit Sub
        End If

        Dim lsPrintReportFilePathName As String
        Dim lsRecFilter As String
        Dim lsSelFormulaStr As String
        Dim lsSortFieldStr As String
        Dim laDeletedPreviewPagesAry As String()
        Dim laAltPrinReportFilePathNameAry As String()
        Dim lsFilePathName As String
        Dim lsCustomInv As String = ""

        Session.Item("CalledFrom") = "Billing/InvReview.aspx"
        If gridIRCC.SelectedIndex <> -1 Then 'SAM-911
            If gridIRCC.Items(gridIRCC.SelectedIndex).FindControl("txtInvoiceTemplate") IsNot Nothing Then
                If CType(gridIRCC.Items(gridIRCC.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text.Trim <> "" Then
                    If Session("Mode") = "HOST" Then
                        ' In HOST mode the [[CIOP]] placeholder is replaced by the custom invoices
                        ' path plus "\Custom Invoices\" and the DBID. A non-empty lsCustomInv is
                        ' what later selects the custom path for validation and printing. Outside
                        ' HOST the raw template text is stored and later joined to InvoicesPath.
                        lsCustomInv = CType(gridIRCC.Items(gridIRCC.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text.Replace("[[CIOP]]", Session.Item("gs_CustomInvoicesPath") & "\" & "Custom Invoices\" & Session.Item("DBID"))
                        Session.Item("IR_ProjectInvoiceFile") = lsCustomInv
                    Else
                        Session.Item("IR_ProjectInvoiceFile") = CType(gridIRCC.Items(gridIRCC.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text
                    End If
                End If
            End If
        End If

        lsRecFilter = ""
        lsPrintReportFilePathName = ""
        lsSelFormulaStr = ""
        lsSortFieldStr = ""
        laDeletedPreviewPagesAry = Nothing
        laAltPrinReportFilePathNameAry = Nothing
        lsFilePathName = ""
        Dim lsOneQuoteStr As String = "{?PARAM"
        Dim lsReportFileNameNoExt As String = ""

        If (Session.Item("IR_InvNum") <> "") Then
            ' The record filter limits the report to this invoice's rows that have no payID.
            ' Single quotes are doubled so an invoice number containing an apostrophe stays inside
            ' the quoted literal.
            lsRecFilter = "{TransactionTable.TransactionInvNum} = '" & Replace(CStr(Session.Item("IR_InvNum")), "'", "''") & "' AND  ISNULL({TransactionTable.payID})"
        End If
        Try
            'JOINT INVOICING- Multi invoice for a project is enabled in WELLEZA.
            lsPrintReportFilePathName = Session.Item("InvoicesPath") & "\" & Session.Item("IR_ProjectInvoiceFile").ToString()

            ' The template must resolve inside its allowed folder: the DBID custom folder for
            ' custom templates, InvoicesPath otherwise. For example, a template text such as
            ' "..\other.rpt" resolves outside InvoicesPath and is rejected. The ArgumentException
            ' is caught below and goes to gp_ExceptionHandler, so no report is produced.
            If lsCustomInv <> "" Then
                If Not ff_IsUnderFolder(Session.Item("gs_CustomInvoicesPath") & "\" & "Custom Invoices\" & Session.Item("DBID"), lsCustomInv) Then
                    Throw New ArgumentException("The selected invoice template is not in the invoice template folder.")
                End If
            ElseIf Not ff_IsUnderFolder(Session.Item("InvoicesPath") & "", lsPrintReportFilePathName) Then
                Throw New ArgumentException("The selected invoice template is not in the invoice template folder.")
            End If

            Dim lsReportFilePathNameNoExt = "" 'SAM-911 To avoid Adobe PDf reader launch issue 
            If lsCustomInv <> "" Then
                lsReportFilePathNameNoExt = Path.GetFileNameWithoutExtension(lsCustomInv)

            Else
                lsReportFilePathNameNoExt = Path.GetFileNameWithoutExtension(lsPrintReportFilePathName)
            End If
            ' END SAM-911
            Dim lsReportFilePathNameNoExtCleaned As String = ""
            lsReportFilePathNameNoExtCleaned = gf_CleanReportFilePathName(lsReportFilePathNameNoExt)

            If lsCustomInv <> "" Then 'SAM-911
                ' Custom templates are printed from their substituted full path, and all others
                ' from InvoicesPath joined with the session file name.
                gp_PrintReportNET(PRorPV, lsCustomInv, lsRecFilter, 0, Nothing, Nothing, "", False, "", False, Nothing, "", False, False, "", Nothing, "", "")
            Else
                gp_PrintReportNET(PRorPV, lsPrintReportFilePathName, lsRecFilter, 0, Nothing, Nothing, "", False, "", False, Nothing, "", False, False, "", Nothing, "", "")
            End If

        Catch ex As System.Exception
            gp_ExceptionHandler(ex, False, "")
        End Try


    End Sub


    ''' <summary>
    ''' GetFullPath resolves relative parts and ".." before the compare, so only the real location
    ''' counts. Making the base end in a separator keeps "C:\Inv" from matching
    ''' "C:\Invoices2\a.rpt". The compare ignores case. Invalid path characters make GetFullPath
    ''' throw to the caller.
    ''' </summary>
    Private Shared Function ff_IsUnderFolder(ByVal asBasePath As String, ByVal asFilePath As String) As Boolean
        Dim lsBase As String = Path.GetFullPath(asBasePath & "\")
        If Not lsBase.EndsWith(Path.DirectorySeparatorChar) Then
            lsBase = lsBase & "\"
        End If
        Dim lsFull As String = Path.GetFullPath(asFilePath)
        Return lsFull.StartsWith(lsBase, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub gridIRCC_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridIRCC.SortCommand
        Dim lsSort As String = String.Empty
        Dim ldvIR As DataView = Nothing
        Try
            ' Clicking the same column again flips between ASC and DESC, while a different column
            ' always starts at ASC. The order is stored in Session so it survives postbacks.
            If Session.Item("Collection_IR_LastSortField") = e.SortExpression.ToString Then
                If Session.Item("Collection_IR_LastSortOrder") = "ASC" Then
                    lsSort = CStr(e.SortExpression.ToString & " DESC")
                    Session.Item("Collection_IR_LastSortOrder") = "DESC"
                Else
                    lsSort = CStr(e.SortExpression.ToString & " ASC")
                    Session.Item("Collection_IR_LastSortOrder") = "ASC"
                End If
            Else
                lsSort = CStr(e.SortExpression.ToString & " ASC")
                Session.Item("Collection_IR_LastSortOrder") = "ASC"
            End If
            ' Sorts a view over the cached Collection_dtIR table instead of querying again.
            ldvIR = New DataView(CType(Session.Item("Collection_dtIR"), DataTable))
            ldvIR.Sort = lsSort
            ' The selection is cleared because after sorting the old index would point at a
            ' different invoice.
            gridIRCC.SelectedIndex = -1
            gridIRCC.DataSource = ldvIR
            gridIRCC.DataBind()
            ' The field is recorded only after a successful bind. If binding throws, the empty
            ' Catch skips this, and the next click on that column starts at ASC again.
            Session.Item("Collection_IR_LastSortField") = e.SortExpression.ToString
        Catch ex As System.Exception
        Finally
            ldvIR.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Click event of the lnkAttachFiles control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkAttachFiles.Click
        Dim lsStr As String   'SAM-580
        Dim lsID As String = ""

        Try
            ' With no selected row, Items(-1) throws ArgumentOutOfRangeException, which shows the
            ' prompt. Any other failure just leaves the ID empty. Either way no window script is
            ' registered.
            lsID = CType(gridIRCC.Items(gridIRCC.SelectedIndex).FindControl("txtInvoiceNo"), System.Web.UI.WebControls.TextBox).Text
        Catch ex As ArgumentOutOfRangeException
            lsID = ""
            Alert.Show("Please select a row from the grid.", , , , Me.Page.Title)
        Catch ex As System.Exception
            lsID = ""
        End Try

        lsStr = lsID

        ' The invoice number is percent-encoded into the ID parameter, and Type 9 is passed with
        ' it to FileAttach.aspx. The window features come from the session value
        ' FileLinkingWindowsOpenParams.
        lsStr = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & Uri.EscapeDataString(lsStr)

        lsStr = lsStr & "&Type=" & 9

        lsStr = lsStr & "'"

        If lsID <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(CollectionInvoices), "MyWin", lsStr & ",'FileAttach'," & Session.Item("FileLinkingWindowsOpenParams") & ");Wnd.focus()</script>")  'SAM-261 SAM-580
        End If

    End Sub

    ''' <summary>
    ''' Handles the Click event of the lnkSelectExisting control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Protected Sub lnkSelectExisting_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSelectExisting.Click

        ' The linked-documents window opens only when a row is selected; otherwise the user is
        ' prompted.
        If gridIRCC.SelectedIndex <> -1 Then
            ClientScript.RegisterClientScriptBlock(GetType(InvReview), "MyWin", "<script language=Javascript> var Wnd=window.open('../FileAttach/SelectedlinkedDocuments.aspx','Linked_Documents','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=0, width=880');Wnd.focus()</script>")  'SAM-261
        Else
            Alert.Show("Please select a row from the grid.", , , , Me.Page.Title)
        End If
    End Sub

    Private Sub fp_SaveDisplaySettings()
        Dim lsDisplaystring As String
        Try
            ' Fields are joined with Chr(254) as the separator: view-by, from, to and period. The
            ' custom dates are appended only when the period is exactly "Custom" (a case-sensitive
            ' match), so the stored value has either four or six fields. It is saved under
            ' Collection_Settings for the current user ID.
            lsDisplaystring = cmbViewBy.SelectedValue & Chr(254) & txtFrom.Text & Chr(254) & txtTo.Text() & Chr(254) & ddPTOPeriod.SelectedValue
            If String.Equals(ddPTOPeriod.SelectedValue, "Custom") Then
                lsDisplaystring = lsDisplaystring & Chr(254) & txtDateFrom1.Text & Chr(254) & txtDateTo1.Text
            End If
            gf_WriteSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "Collection_Settings", lsDisplaystring, True, Session.Item("gs_UserID").ToString)
        Catch ex As System.Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

End Class
