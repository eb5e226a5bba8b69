' Shows one invoice's details by filling its labels from an invoice row cached in session. It then
' recomputes tax, payment, discount and balance totals from TransactionTable and lists the files
' linked to the invoice. The first, non-postback load runs the whole fill in order: header labels,
' the project list, project type and terms, the linked-file grid, then the totals. fdt_New must
' get its columns from fp_DefineGridDataTable before fp_GetData fills it and binds the grid. On
' later postbacks the links check permissions and then either redirect to time or expense entries
' bounded by the invoice's earliest and latest entry dates, or close the window.
Imports System.Data.OleDb
Imports System.Data
Imports System.Web.UI.WebControls.DataGrid
Imports System.Web.UI.WebControls
Partial Public Class Billing_InvoiceDetails
    Inherits BasePage

    ''' <summary>
    ''' Grid source for linked files, rebuilt on each request; it has no columns until
    ''' fp_DefineGridDataTable runs, and fp_BuildDataset adds rows that need every one of those
    ''' columns.
    ''' </summary>
    Dim fdt_New As New DataTable
    ''' <summary>
    ''' Project ID, date bounds and invoice number used to build the time or expense redirect; the
    ''' dates stay at the DateTime default when no entry dates are found.
    ''' </summary>
    Dim f_Proj As String = ""
    Dim f_DateFrom As DateTime
    Dim f_DateTo As DateTime
    Dim f_InvoiceNo As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only the first request fills the page; postbacks rely on control state, and only the
        ' click and selection handlers run.
        If Not Page.IsPostBack Then
            ' Attachment descriptions are editable by default; the flag is read as each grid row
            ' binds, so it must be set before fp_GetInvoiceDetails binds the grid.
            Session("giLF_AllowUpdate") = True
            ' With security on, every user other than SUPERVISOR (compared in upper case) gets the
            ' Attachments update permission instead.
            If (Session("gb_SecurityOn") = True And (Session("gs_UserID").ToUpper <> "SUPERVISOR")) Then
                Session("giLF_AllowUpdate") = gf_GetSingleSecuritySetting(SecurityModuleID.Attachments, SecurityUserPermission.UpdateData)
            End If
            fp_GetInvoiceDetails()
        End If
    End Sub

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted SQL literal, e.g. it's becomes
    ''' it''s; Nothing or DBNull joined with an empty string gives an empty string.
    ''' </summary>
    Private Function fp_SqlSafe(ByVal pValue As Object) As String
        Return Replace(CStr(pValue & ""), "'", "''")
    End Function

    ''' <summary>
    ''' Fills the page from the invoice row cached in session, then recomputes totals from
    ''' TransactionTable. Any exception ends the fill where it occurs and goes to the exception
    ''' handler, and fields not yet set keep their markup values.
    ''' </summary>
    Private Sub fp_GetInvoiceDetails()
        Dim IR_SelectedRow() As DataRow = Nothing
        ' The cached row is used only when the query string carries a non-empty InvoiceNo;
        ' otherwise the array stays Nothing.
        If Request.QueryString("InvoiceNo") & "" <> "" Then
            IR_SelectedRow = Session("IR_SelectedRow")
        End If
        Try
            Dim l_strsql As String

            If IR_SelectedRow IsNot Nothing Then
                ' Field captions come from custom labels kept in session.
                Label9.Text = Session("gs_Project_CusLabels_0") & " ID:"
                Label11.Text = Session("Client_CustomLabel") & " ID:"
                lblInvNum.Text = IR_SelectedRow(0).Item("Inv#") & ""
                lblinvDate.Text = IR_SelectedRow(0).Item("Date") & ""

                ' At first the project list holds only the cached project ID, selected, so the
                ' JOINT INV test below reads that value.
                lblProject.Items.Add(IR_SelectedRow(0).Item("Project ID") & "")

                lblProject.Items(0).Selected = True
                lblClientID.Text = IR_SelectedRow(0).Item("Client ID") & ""
                lblProjectID.Text = IR_SelectedRow(0).Item("Project ID") & ""
                lblProjectName.Text = IR_SelectedRow(0).Item("Project Name") & ""
                lblDueDate.Text = IR_SelectedRow(0).Item("Due Date") & ""
                lblServiceAmt.Text = IR_SelectedRow(0).Item("ServiceAmt") & ""
                ' Each amount is formatted as currency only when the row had a value; an empty or
                ' null field leaves the label blank.
                If lblServiceAmt.Text <> "" Then
                    lblServiceAmt.Text = FormatCurrency(lblServiceAmt.Text, gs_DecimalPlaces)
                End If
                lblExpAmt.Text = IR_SelectedRow(0).Item("ExpAmt") & ""
                If lblExpAmt.Text <> "" Then
                    lblExpAmt.Text = FormatCurrency(lblExpAmt.Text, gs_DecimalPlaces)
                End If
                lblMST.Text = IR_SelectedRow(0).Item("MST") & ""
                If lblMST.Text <> "" Then
                    lblMST.Text = FormatCurrency(lblMST.Text, gs_DecimalPlaces)
                End If
                lblMET.Text = IR_SelectedRow(0).Item("MET") & ""
                If lblMET.Text <> "" Then
                    lblMET.Text = FormatCurrency(lblMET.Text, gs_DecimalPlaces)
                End If
                ' The discount and retainage shown here are replaced later by sums over
                ' TransactionTable when the totals run.
                lblDiscount.Text = IR_SelectedRow(0).Item("TransactionInvDiscount") & ""
                If lblDiscount.Text <> "" Then
                    lblDiscount.Text = FormatCurrency(lblDiscount.Text, gs_DecimalPlaces)
                End If
                lblRetainerUsed.Text = IR_SelectedRow(0).Item("Retainage") & ""
                If lblRetainerUsed.Text <> "" Then
                    lblRetainerUsed.Text = FormatCurrency(lblRetainerUsed.Text, gs_DecimalPlaces)
                End If
                lblInvAmt.Text = IR_SelectedRow(0).Item("Amount") & ""
                If lblInvAmt.Text <> "" Then
                    lblInvAmt.Text = FormatCurrency(lblInvAmt.Text, gs_DecimalPlaces)
                End If
                lblBalDue.Text = IR_SelectedRow(0).Item("Balance") & ""
                If lblBalDue.Text <> "" Then
                    lblBalDue.Text = FormatCurrency(lblBalDue.Text, gs_DecimalPlaces)
                End If
                lblAmtPaid.Text = IR_SelectedRow(0).Item("Paid") & ""
                If lblAmtPaid.Text <> "" Then
                    lblAmtPaid.Text = FormatCurrency(lblAmtPaid.Text, gs_DecimalPlaces)
                End If
                lblApprovedBy.Text = IR_SelectedRow(0).Item("ApprovedBy") & ""
                lblOutstandingFor.Text = IR_SelectedRow(0).Item("OverDue") & ""
                ' Posted is ticked only when the send-bill flag equals B; printed and emailed are
                ' ticked whenever their last date is non-empty.
                If IR_SelectedRow(0).Item("TransactionInvSendBill") & "" = "B" Then
                    chkPosted.Checked = True
                Else
                    chkPosted.Checked = False
                End If
                If IR_SelectedRow(0).Item("LastPrintedOn") & "" <> "" Then
                    chkPrinted.Checked = True
                Else
                    chkPrinted.Checked = False
                End If
                If IR_SelectedRow(0).Item("LastEmailedOn") & "" <> "" Then
                    chkEmailed.Checked = True
                Else
                    chkEmailed.Checked = False
                End If
                ' The row's value at this fixed column position supplies the approval image file
                ' name, with .png appended.
                lblApprovalStatus.ImageUrl = "~/Theme/CustomImages/" & IR_SelectedRow(0).Item(42) & ".png "
            End If

            ' JOINT INV marks an invoice spread over several projects. The list is rebound to the
            ' distinct projects in TransactionTable that carry this invoice number, JOINT INV is
            ' put back at the top, and the dropdown takes the place of the plain project ID label.
            If lblProject.SelectedItem.Text = "JOINT INV" Then
                Dim strSql As String = "SELECT DISTINCT TransactionTable.ProjectID AS ID, Project.ProjectName AS NAME "
                strSql = strSql & " FROM TransactionTable INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID WHERE "
                strSql = strSql & "TransactionTable.TransactionInvNum  ='" & fp_SqlSafe(lblInvNum.Text.Trim) & "';"
                lblProject.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSql, 0, 0, 0, True)
                lblProject.DataTextField = "NAME"
                lblProject.DataValueField = "ID"
                lblProject.DataBind()
                lblProject.Items.Insert(0, "JOINT INV")
                ' A joint invoice has no single project name to show.
                lblProjectName.Text = ""

                lblProject.Enabled = True
                lblProject.Visible = True
                lblProjectID.Visible = False
            Else
                ' A single-project invoice shows the ID label and hides the list.
                lblProject.Enabled = False
                lblProject.Visible = False
                lblProjectID.Visible = True
            End If

            'Fill Linked Files
            Dim strID As String = ""
            ' Linked files are keyed by the invoice number shown in the label.
            strID = lblInvNum.Text.Trim()
            fp_DefineGridDataTable()
            fp_GetData(FileAttachmentEntryType.Invoice, strID)

            ' Runs after the project list is settled, because it reads the selected item.
            fp_FillProjectRelatedlabels()

            'Get All Totals-------------------------------

            l_strsql = "SELECT sum(calcAmtBilledtoDate), sum(calcAmtPaidtoDate) FROM TransactionTable WHERE TransactionInvNum='" & fp_SqlSafe(IR_SelectedRow(0).Item("Inv#")) & "';"
            Dim objReader As DataRowCollection
            objReader = Nothing
            objReader = gf_GetDataRows(l_strsql)
            ' Previous balance is billed to date minus paid to date, with each null taken as zero;
            ' e.g. sums of 500 and 200 give 300, which is then shown as currency.
            lblPreBal.Text = (If(IsDBNull(objReader(0)(0)), 0, objReader(0)(0)) - If(IsDBNull(objReader(0)(1)), 0, objReader(0)(1)))
            lblPreBal.Text = FormatCurrency(lblPreBal.Text, gs_DecimalPlaces)

            l_strsql = "SELECT sum(ServiceTaxAmt) FROM TransactionTable WHERE TransactionInvNum='" & fp_SqlSafe(IR_SelectedRow(0).Item("Inv#")) & "';"
            objReader = Nothing
            objReader = gf_GetDataRows(l_strsql)
            ' IIf evaluates both arms; the ToString test maps a null sum to the text 0.
            lblServiceTax.Text = IIf(objReader(0)(0).ToString = "", "0", objReader(0)(0))
            lblServiceTax.Text = FormatCurrency(lblServiceTax.Text, gs_DecimalPlaces)

            l_strsql = "SELECT sum(ExpTaxAmt) FROM TransactionTable WHERE TransactionInvNum='" & fp_SqlSafe(IR_SelectedRow(0).Item("Inv#")) & "';"
            objReader = Nothing
            objReader = gf_GetDataRows(l_strsql)
            lblExpTax.Text = IIf(objReader(0)(0).ToString = "", "0", objReader(0)(0))
            lblExpTax.Text = FormatCurrency(lblExpTax.Text, gs_DecimalPlaces)

            l_strsql = "SELECT sum(TransactionPayAmtApplied) FROM TransactionTable WHERE TransactionInvNum = '" & fp_SqlSafe(IR_SelectedRow(0).Item("Inv#")) & "';"
            objReader = Nothing
            objReader = gf_GetDataRows(l_strsql)
            lblPayRec.Text = IIf(objReader(0)(0).ToString = "", "0", objReader(0)(0))
            lblPayRec.Text = FormatCurrency(lblPayRec.Text, gs_DecimalPlaces)

            ' Retainer used sums the amounts applied from payments whose method is A, and it
            ' overwrites the cached retainage.
            l_strsql = "SELECT Sum(TransactionPayAmtApplied)"
            l_strsql &= " FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID"
            l_strsql += " WHERE (((TransactionTable.TransactionInvNum)='" & fp_SqlSafe(IR_SelectedRow(0).Item("Inv#")) & "') AND ((Payment.PayMethod)='A'));"
            objReader = Nothing
            objReader = gf_GetDataRows(l_strsql)
            lblRetainerUsed.Text = IIf(objReader(0)(0).ToString = "", "0", objReader(0)(0))
            lblRetainerUsed.Text = FormatCurrency(lblRetainerUsed.Text, gs_DecimalPlaces)
            ' Credit payments use the same join, with method 3.
            l_strsql = "SELECT Sum(TransactionPayAmtApplied)"
            l_strsql &= " FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID"
            l_strsql += " WHERE (((TransactionTable.TransactionInvNum)='" & fp_SqlSafe(IR_SelectedRow(0).Item("Inv#")) & "') AND ((Payment.PayMethod)='3'));"
            objReader = Nothing
            objReader = gf_GetDataRows(l_strsql)
            lblCreditPay.Text = IIf(objReader(0)(0).ToString = "", "0", objReader(0)(0))
            lblCreditPay.Text = FormatCurrency(lblCreditPay.Text, gs_DecimalPlaces)

            ' The discount label is likewise replaced by the summed transaction discount.
            l_strsql = "SELECT sum(TransactionInvDiscount) FROM TransactionTable WHERE TransactionInvNum = '" & fp_SqlSafe(IR_SelectedRow(0).Item("Inv#")) & "';"
            objReader = Nothing
            objReader = gf_GetDataRows(l_strsql)
            lblDiscount.Text = IIf(objReader(0)(0).ToString = "", "0", objReader(0)(0))
            lblDiscount.Text = FormatCurrency(lblDiscount.Text, gs_DecimalPlaces)

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Sets contract type and terms for the selected project; for JOINT INV both are blanked
    ''' because no single project applies. Runs on first load and whenever the list selection
    ''' changes.
    ''' </summary>
    Public Sub fp_FillProjectRelatedlabels()
        Dim l_strsql As String
        If lblProject.SelectedItem.Text = "JOINT INV" Then
            lblType.Text = ""
            lblTerms.Text = ""
        Else
            l_strsql = "SELECT ProjectConType FROM Project WHERE ProjectID='" & fp_SqlSafe(lblProject.SelectedItem.Value) & "';"
            ' Type and TermID are looked up separately by the selected item's value, which is the
            ' project ID.
            lblType.Text = gf_ExecuteQueryScalar(l_strsql, Session("cnGlobal"))
            l_strsql = "SELECT TermID FROM Project WHERE ProjectID='" & fp_SqlSafe(lblProject.SelectedItem.Value) & "';"
            lblTerms.Text = gf_ExecuteQueryScalar(l_strsql, Session("cnGlobal"))
            ' A non-empty TermID is swapped for the terms name. Jet takes the GUID as a {guid
            ' {...}} literal, while other providers compare it as quoted text in braces.
            If lblTerms.Text.Trim <> "" Then
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    Dim srtSql As String = "SELECT Name FROM TermsTable WHERE TermID = {guid {" & lblTerms.Text & "}};"
                    lblTerms.Text = gf_ExecuteQueryScalar(srtSql, Session("cnGlobal"))
                Else
                    Dim srtSql As String = "SELECT Name FROM TermsTable WHERE TermID = '{" & lblTerms.Text & "}';"
                    lblTerms.Text = gf_ExecuteQueryScalar(srtSql, Session("cnGlobal"))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the linked files of the given entry type whose record ID matches pLinkedRecordID in
    ''' the form gf_GetFileLinkedRecordIDFormat gives, then builds the grid table and binds the
    ''' grid.
    ''' </summary>
    Private Sub fp_GetData(ByVal pEntryType As Integer, Optional ByVal pLinkedRecordID As String = "")

        Dim dt As DataTable
        Dim strSQL As String = ""


        strSQL = "SELECT LinkedFileID, LinkedRecordID, EntryType, "
        strSQL += "Description, LastUpdated,FileURL FROM LinkedFiles "
        strSQL += "WHERE (EntryType = " & pEntryType & ") "
        strSQL += "AND ( LinkedRecordID = " & gf_GetFileLinkedRecordIDFormat(CType(pEntryType, FileAttachmentEntryType), pLinkedRecordID) & ") "

        ' Users without attachment entry permissions see only files whose EmployeeID is their own
        ' user ID.
        If gf_GetSingleSecuritySetting(SecurityModuleID.Attachments, SecurityUserPermission.EntryPermissions) = False Then
            strSQL += "AND EmployeeID = '" & fp_SqlSafe(Session("gs_UserID")) & "'"
        End If

        strSQL += ";"

        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 0, 100, True)
        ' A null result empties the grid table, so the grid binds with no rows.
        If dt IsNot Nothing Then
            fp_BuildDataset(dt)
        Else
            If fdt_New IsNot Nothing Then
                If fdt_New.Rows.Count > 0 Then
                    fdt_New.Clear()
                End If

            End If
        End If
        gridLinkedDocuments.DataSource = fdt_New
        gridLinkedDocuments.DataBind()

    End Sub

    ''' <summary>
    ''' Copies rows from the query result into fdt_New after clearing old rows. A null source field
    ''' leaves its target column DBNull, except FileURL, which becomes empty text.
    ''' </summary>
    Private Sub fp_BuildDataset(ByVal pdt As DataTable)
        Dim fileURL As String
        Dim r As DataRow
        Dim i As Integer

        If fdt_New IsNot Nothing Then
            If fdt_New.Rows.Count > 0 Then
                fdt_New.Clear()
            End If
        End If


        For i = 0 To pdt.Rows.Count - 1

            fileURL = ""

            r = fdt_New.NewRow

            If IsDBNull(pdt.Rows(i).Item("Description")) = False Then
                r.Item("Description") = pdt.Rows(i).Item("Description") & ""
            End If
            If IsDBNull(pdt.Rows(i).Item("LastUpdated")) = False Then
                r.Item("LastUpdated") = pdt.Rows(i).Item("LastUpdated")
            End If
            If IsDBNull(pdt.Rows(i).Item("LinkedFileID")) = False Then
                r.Item("LinkedFileID") = pdt.Rows(i).Item("LinkedFileID").ToString
            End If

            If IsDBNull(pdt.Rows(i).Item("LinkedRecordID")) = False Then
                r.Item("LinkedRecordID") = pdt.Rows(i).Item("LinkedRecordID") & ""
            End If

            ' Entry type is always set to Invoice, whatever the source row holds.
            r.Item("EntryType") = FileAttachmentEntryType.Invoice

            If IsDBNull(pdt.Rows(i).Item("FileURL")) = False Then
                fileURL = pdt.Rows(i).Item("FileURL") & ""
            End If

            r.Item("FileURL") = fileURL

            'ok, we know the fileRL only from db. get the name and location separately.
            If fileURL <> "" Then
                ' FileName is the text after the last backslash and Location the text before it;
                ' e.g. C:\docs\a.pdf gives a.pdf and C:\docs. With no backslash LastIndexOf
                ' returns -1, so FileName is the whole URL; when the only backslash comes first,
                ' Location stays DBNull.
                r.Item("FileName") = fileURL.Substring(fileURL.LastIndexOf("\") + 1)
                If fileURL.LastIndexOf("\") > 0 Then
                    r.Item("Location") = fileURL.Substring(0, fileURL.LastIndexOf("\"))
                End If
            End If

            ' Every loaded row starts as not dirty.
            r.Item("IsDirty") = 0
            fdt_New.Rows.Add(r)


        Next

    End Sub

    ''' <summary>
    ''' Defines the grid table's columns. It must run once before fp_BuildDataset, and a second call
    ''' would throw because column names must be unique.
    ''' </summary>
    Private Sub fp_DefineGridDataTable()
        fdt_New.Columns.Add("FileName")
        fdt_New.Columns.Add("Location")
        fdt_New.Columns.Add("Description")
        fdt_New.Columns.Add("LastUpdated", Type.GetType("System.DateTime"))
        fdt_New.Columns.Add("LinkedFileID")
        fdt_New.Columns.Add("LinkedRecordID")
        fdt_New.Columns.Add("EntryType", Type.GetType("System.Int16"))
        fdt_New.Columns.Add("FileURL")
        fdt_New.Columns.Add("IsDirty", Type.GetType("System.Int16"))
    End Sub


    ''' <summary>
    ''' Runs a query and joins every non-null first-column value with commas. It gives an empty
    ''' string when there are no such values or when an error occurs; for the MIN and MAX queries
    ''' below the result is one date or empty.
    ''' </summary>
    Private Function Get_Record(ByVal strSQL As String) As Object


        Dim Return_Value As String = ""


        Dim objResult As Object
        Dim objDR As IDataReader = Nothing
        gp_cnGlobal(True)
        Try

            objDR = gf_ExecuteReader(strSQL, Session("cnGlobal"))

            While objDR.Read()
                If Not IsDBNull(objDR(0)) Then
                    If Return_Value = "" Then
                        Return_Value = objDR(0)
                    Else
                        Return_Value = Return_Value & "," & objDR(0)
                    End If
                End If
            End While

            gp_CloseReader(objDR)

            objResult = Return_Value
            Return objResult

        Catch ex As Exception
            gp_ExceptionHandler(ex)
            objResult = ""
            Return objResult
        Finally
            ' The reader is closed again in Finally, so it is released on the error path too.
            gp_CloseReader(objDR)
        End Try

    End Function


    ''' <summary>
    ''' Redirects to the time entries for the selected project on this invoice, bounded by the
    ''' earliest and latest entry dates. It stops with an alert when time use is not allowed, when
    ''' no single project is chosen, or when no dates are found.
    ''' </summary>
    Private Sub fp_ShowTimeEntryDetails()

        If Session("giAllowToUseTC") = False Then
            Alert.Show("You do not have permission to access this page.Please contact your System Administrator.", , , , Page.Title)
            Exit Sub
        End If

        Dim l_datefrom As String = ""
        f_Proj = lblProject.SelectedItem.Value
        f_InvoiceNo = lblInvNum.Text

        ' JOINT INV or an empty value gives no single project to filter by.
        If f_Proj = "JOINT INV" Or f_Proj = "" Then
            Alert.Show("Please select a " & Session("gs_Project_CusLabels_0") & " from " & Session("gs_Project_CusLabels_0") & " List", , , , Page.Title)
            Exit Sub
        End If

        Dim l_str As String = ""
        l_str = Get_Record("SELECT  MIN(TimeEntry.TEDATE) FROM TimeEntry INNER JOIN TransactionTable ON TimeEntry.TransactionID=TransactionTable.TransactionID WHERE TransactionTable.TransactionInvNum  ='" & fp_SqlSafe(lblInvNum.Text.Trim) & "'AND TransactionTable.ProjectID='" & fp_SqlSafe(f_Proj) & "'")
        ' An empty result leaves the date at its default.
        If l_str <> "" Then
            f_DateFrom = CDate(l_str)
        End If

        l_str = Get_Record("SELECT  MAX(TimeEntry.TEDATE) FROM TimeEntry INNER JOIN TransactionTable ON TimeEntry.TransactionID=TransactionTable.TransactionID WHERE TransactionTable.TransactionInvNum  ='" & fp_SqlSafe(lblInvNum.Text.Trim) & "'AND TransactionTable.ProjectID='" & fp_SqlSafe(f_Proj) & "'")
        If l_str <> "" Then
            f_DateTo = CDate(l_str)
        End If

        l_datefrom = FormatDateTime(f_DateFrom, DateFormat.ShortDate)
        ' A date still at its default formats as 1, separator, 1, separator, 0001 under a short
        ' pattern with unpadded day and month, and that is taken to mean no records.
        If l_datefrom = "1" & gs_DateSeparator & "1" & gs_DateSeparator & "0001" Then
            Alert.Show("No time records are available for the selected Invoice.", , , , Page.Title)
            Exit Sub
        Else
            Session("InvoiceDetailsURLPart1") = "../TimeExpense/TC1_AJAX.aspx?ShowTimeEntryDetails="
            ' The project ID and the invoice number are URL-encoded. The dates go in as their
            ' current-culture text. Response.Redirect ends the request here.
            Response.Redirect(Session("InvoiceDetailsURLPart1") & Server.UrlEncode(f_Proj) & "&DateFrom=" & f_DateFrom & "&DateTo=" & f_DateTo & "&InvoiceNo=" & Server.UrlEncode(f_InvoiceNo) & " ")
        End If

    End Sub


    ''' <summary>
    ''' Follows the same flow as the time version, using ExpenseLog dates and redirecting to the
    ''' expense page.
    ''' </summary>
    Private Sub fp_ShowExpenseEntryDetails()
        If Session("giAllowToUseEL") = False Then
            Alert.Show("You do not have permission to access this page.Please contact your System Administrator.", , , , Page.Title)
            Exit Sub
        End If
        Dim l_datefrom As String = ""
        f_Proj = lblProject.SelectedItem.Value
        f_InvoiceNo = lblInvNum.Text
        If f_Proj = "JOINT INV" Or f_Proj = "" Then
            Alert.Show("Please select a " & Session("gs_Project_CusLabels_0") & " from " & Session("gs_Project_CusLabels_0") & " List", , , , Page.Title)
            Exit Sub
        End If

        Dim l_str As String = ""
        l_str = Get_Record("SELECT  MIN(ExpenseLog.ELdate)FROM ExpenseLog INNER JOIN TransactionTable ON ExpenseLog.TransactionID=TransactionTable.TransactionID WHERE TransactionTable.TransactionInvNum  ='" & fp_SqlSafe(lblInvNum.Text.Trim) & "'and TransactionTable.ProjectID='" & fp_SqlSafe(f_Proj) & "' ")
        If l_str <> "" Then
            f_DateFrom = CDate(l_str)
        End If

        l_str = Get_Record("SELECT  MAX(ExpenseLog.ELdate)FROM ExpenseLog INNER JOIN TransactionTable ON ExpenseLog.TransactionID=TransactionTable.TransactionID WHERE TransactionTable.TransactionInvNum  ='" & fp_SqlSafe(lblInvNum.Text.Trim) & "'AND TransactionTable.ProjectID='" & fp_SqlSafe(f_Proj) & "'")
        If l_str <> "" Then
            f_DateTo = CDate(l_str)
        End If

        l_datefrom = FormatDateTime(f_DateFrom, DateFormat.ShortDate)
        If l_datefrom = "1" & gs_DateSeparator & "1" & gs_DateSeparator & "0001" Then
            Alert.Show("No Expense records are available for the selected Invoice.", , , , Page.Title)
            Exit Sub
        Else
            Session("InvoiceDetailsURLPart1") = "../TimeExpense/EL1.aspx?ShowExpenseEntryDetails="
            Response.Redirect(Session("InvoiceDetailsURLPart1") & Server.UrlEncode(f_Proj) & "&DateFrom=" & f_DateFrom & "&DateTo=" & f_DateTo & "&InvoiceNo=" & f_InvoiceNo & " ")
        End If


    End Sub

    ''' <summary>
    ''' Emits a script that closes the browser window and asks the opener to refresh, ignoring the
    ''' error if the opener has no RefreshOpener.
    ''' </summary>
    Private Sub fp_closeWindow()
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceDetails), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
    End Sub

    ''' <summary>
    ''' For each data row, enables the description box according to the update flag. It points the
    ''' file link straight at a web link, or otherwise at the attachment page with the escaped file
    ''' ID from the first cell.
    ''' </summary>
    Protected Sub gridLinkedDocuments_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridLinkedDocuments.ItemDataBound
        Dim l_FileURL As String
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

            Dim l_FileID As String = e.Item.Cells(0).Text

            l_FileURL = CType(e.Item.FindControl("FileLink"), HyperLink).ToolTip

            Dim l_txt As TextBox = e.Item.FindControl("txtDescription")

            l_txt.Enabled = Session("giLF_AllowUpdate")

            If e.Item.FindControl("FileLink") IsNot Nothing Then

                If e.Item.DataItem IsNot Nothing Then
                    Dim rev As DataRowView = e.Item.DataItem
                    If Not IsDBNull(rev.Row("FileURL")) Then
                        If rev.Row("FileURL") <> String.Empty Then
                            If gf_IsWebLink(rev.Row("FileURL")) Then
                                CType(e.Item.FindControl("FileLink"), HyperLink).NavigateUrl = rev.Row("FileURL")
                            Else
                                CType(e.Item.FindControl("FileLink"), HyperLink).NavigateUrl = "../FileAttach/FileAttach.aspx?FID=" & System.Uri.EscapeDataString(l_FileID)
                            End If
                        End If
                    End If
                Else
                    ' With no data item, the link falls back to the attachment page.
                    CType(e.Item.FindControl("FileLink"), HyperLink).NavigateUrl = "../FileAttach/FileAttach.aspx?FID=" & System.Uri.EscapeDataString(l_FileID)
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Time details need TimeEntry read permission, checked here before the time-card check inside
    ''' fp_ShowTimeEntryDetails.
    ''' </summary>
    Protected Sub lnkViewTimeDetails_Click(sender As Object, e As EventArgs) Handles lnkViewTimeDetails.Click
        If gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, SecurityUserPermission.ReadOnly) = False Then
            Alert.Show("your security settings does not allow you to view time details.", , , , Page.Title)
            Exit Sub
        End If
        fp_ShowTimeEntryDetails()

    End Sub

    ''' <summary>
    ''' Expense details need ExpenseLog read permission before the expense-log check runs.
    ''' </summary>
    Protected Sub lnkViewExpenseDetails_Click(sender As Object, e As EventArgs) Handles lnkViewExpenseDetails.Click
        If gf_GetSingleSecuritySetting(SecurityModuleID.ExpenseLog, SecurityUserPermission.ReadOnly) = False Then
            Alert.Show("your security settings does not allow you to view expense details.", , , , Page.Title)
            Exit Sub
        End If
        fp_ShowExpenseEntryDetails()

    End Sub

    ''' <summary>
    ''' Only registers the close script; it runs once the page renders.
    ''' </summary>
    Protected Sub lnkClose_Click(sender As Object, e As EventArgs) Handles lnkClose.Click
        fp_closeWindow()

    End Sub

    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' The help link is set on every request, postbacks included.
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/invoice_details.htm',false)")

    End Sub

    ''' <summary>
    ''' Choosing another project in the joint-invoice list refreshes the type and terms for that
    ''' project.
    ''' </summary>
    Private Sub lblProject_TextChanged(sender As Object, e As EventArgs) Handles lblProject.TextChanged
        fp_FillProjectRelatedlabels()
    End Sub

End Class
