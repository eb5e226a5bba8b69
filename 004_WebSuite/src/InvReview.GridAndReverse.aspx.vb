' Invoice review page logic that binds the invoice grid, styles its rows, works out due dates,
' clears the page's session state on exit and reverses or voids the selected invoices. The invoice
' list is a DataTable kept in Session("dtIR"). Each grid row carries that table's "Row" key in
' cell 27, and every per-row routine here uses that key to find its DataRow with Select.
' fp_CreateGridTable must run before any routine that reads Session("dtIR"). fp_ReverseInvoice
' ends by calling fp_RetrieveInvoices(False), which reloads the list after changes.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI.Page
Imports System.Web.UI

Partial Public Class InvReview
  Inherits BasePage

#Region " Web Form Designer Generated Code "

#End Region

#Region " Bind Grid "
  Private Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable)
    ' Clears the data source before assigning the new table so the grid does not keep a reference
    ' to the earlier one.
    grid.DataSource = Nothing
    grid.DataSource = pTable
    'Deduct CurrentPageIndex if all records in current page was deleted Ticket#2014122610000021
    If Not grid Is Nothing AndAlso grid.Items.Count <= 1 AndAlso (grid.CurrentPageIndex <= grid.PageCount And grid.CurrentPageIndex > 0) Then
      ' Example: on page index 2 with one item left, the grid moves back to index 1, so a page
      ' emptied by deletions is not shown again.
      grid.CurrentPageIndex = grid.CurrentPageIndex - 1
    End If
    ' With a null table the grid keeps its source set to Nothing and is not rebound.
    If Not pTable Is Nothing Then
      grid.DataBind()
    End If
  End Sub
#End Region

#Region " Apply Color Code "
  ''' <summary>
  ''' Colours each grid row from its invoice state and turns off editing controls on billed
  ''' invoices.
  ''' </summary>
  Private Sub fp_ApplyColorCode()
    Dim i As Integer
    Dim foundRows() As DataRow
    Dim InvNo As String = ""
    ' Any error inside the loop, such as a missing control or no matching row, is skipped and
    ' processing goes on with the next statement.
    On Error Resume Next
    dtIR = Session("dtIR")

    For i = 0 To gridIR.Items.Count - 1 Step 1
      ' Cell 27 holds the row's "Row" key. The column is Decimal, so the filter compares the key
      ' as a number.
      foundRows = dtIR.Select("Row=" & gridIR.Items(i).Cells(27).Text)
      If CType(gridIR.Items(i).FindControl("chkIsVoid"), CheckBox).Checked = True Then
        gridIR.Items(i).ForeColor = gColor_DefaultGridRowTextColor
      End If
      If Session("AllowUpdate_IR") = True Then
        InvNo = CType(gridIR.Items(i).FindControl("txtInvoiceNo"), TextBox).Text
        ' The popup opens the project journal for this row's project, taken from cell 4, and its
        ' invoice number, with JType=2.
        CType(gridIR.Items(i).FindControl("lstProjJournal"), LinkButton).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & Server.UrlEncode(gridIR.Items(i).Cells(4).Text) & "&jLinkID=" & Server.UrlEncode(InvNo) & "&JType=2','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=980,height=650,scrollbars=0,resizable=0');Nwnd.focus();")
      End If
      ' "B" in TransactionInvSendBill marks a billed invoice. The billed colour is set after the
      ' void colour, so it wins when a row is both.
      If Not foundRows Is Nothing AndAlso foundRows.Length > 0 AndAlso foundRows(0)("TransactionInvSendBill") & "" = "B" Then
        gridIR.Items(i).ForeColor = gColor_BilledGridRowTextColor

        If Session("AllowEditingOfPostedInvoice") = False Then
          ' Disable the expenses modification when invoices are posted.
          CType(gridIR.Items(i).FindControl("lstProjJournal"), LinkButton).Enabled = False
          ' Removing href stops the disabled link from still posting back when clicked.
          CType(gridIR.Items(i).FindControl("lstProjJournal"), LinkButton).Attributes.Remove("href")

          CType(gridIR.Items(i).FindControl("cmdBrowseInvTemplate"), ImageButton).Attributes.Add("onclick", "javascript:document.getElementById('Hdn_CheckTemplateChange').value='false';")
          CType(gridIR.Items(i).FindControl("cmdBrowseInvTemplate"), ImageButton).Attributes.Remove("onclick")
          CType(gridIR.Items(i).FindControl("cmdBrowseInvTemplate"), ImageButton).ToolTip = "feature disabled due to your security settings"
        End If

        ' For billed rows the invoice date becomes read-only, whatever the posted-invoice setting
        ' is.
        If Not IsNothing(CType(gridIR.Items(i).FindControl("txtInvoiceDate"), TextBox)) Then
          CType(gridIR.Items(i).FindControl("txtInvoiceDate"), TextBox).ReadOnly = True
          CType(gridIR.Items(i).FindControl("txtInvoiceDate"), TextBox).ToolTip = "Invoice Date"
        End If
      End If
    Next
  End Sub
#End Region

#Region " Get Due Date "
  ''' <summary>
  ''' Returns the invoice date plus 30 days by default. When the project's term is found (or the
  ''' client's term, for joint invoices), it instead adds that term's grace days from
  ''' gf_GetGraceDays.
  ''' </summary>
  Private Function ff_getDueDate(ByVal isJoint As Boolean, ByVal Proj As String, ByVal client As String, ByVal invDate As DateTime) As DateTime
    Dim isJointValue As Boolean = True
    Dim DueDate As DateTime = DateAdd(DateInterval.Day, 30, DateTime.Parse(invDate))
    Dim query As String = ""
    Dim dayGrace As Double
    Dim termId As String

    If Not isJoint Then
      ' Single quotes in the ID are doubled so the value stays inside the SQL string literal.
      query = "SELECT TermID FROM Project WHERE ProjectID='" & Replace(Proj, "'", "''") & "';"
    Else
      If isJoint = isJointValue Then
        query = "SELECT TermID FROM Client WHERE ClientID='" & Replace(client, "'", "''") & "';"
      End If
    End If

    termId = gf_ExecuteQueryScalar(query, Session("cnGlobal"))

    ' An empty result, meaning no term was found, keeps the 30-day default.
    If termId <> "" Then
      dayGrace = gf_GetGraceDays(termId)
      DueDate = DateAdd(DateInterval.Day, dayGrace, DateTime.Parse(invDate))
    End If
    Return DueDate
  End Function
#End Region

#Region " Exit Procedure "
  ''' <summary>
  ''' Clears every IR_ session key and the invoice table, saves display settings, then asks the
  ''' browser to run LogoutNavigator.
  ''' </summary>
  Private Sub fp_NavigateToHome()
    On Error Resume Next
    Session("dtIR") = Nothing
    Session("IR_ProjectID") = Nothing
    Session("IR_ContractType") = Nothing
    Session("IR_InvNum") = Nothing
    Session("IR_TransID") = Nothing
    Session("IR_IsJointInv") = Nothing
    Session("IR_IsManualInv") = Nothing
    Session("IR_EmployeeListSortField") = Nothing
    Session("IR_ProjectListSortField") = Nothing
    Session("IR_ClientListSortField") = Nothing
    Session("IR_LastSortField") = Nothing
    Session("IR_LastSortOrder") = Nothing
    Session("IR_ProjectInvoiceType") = Nothing
    Session("IR_ProjectInvoiceFile") = Nothing

    fp_SaveDisplaySettings()
    ' Turning this off stops the scroll position from being restored on the page the client script
    ' leads to.
    MaintainScrollPositionOnPostBack = False
    Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
  End Sub
#End Region

#Region " Fill Null Grid column for Invoice No And Inv Link "
  ' The table of the invoices the grid lists (Session("dtIR")): fp_RetrieveInvoices fills it, by
  ' position and by name, and the grid, the selection and the invoice details read it.
  Private Sub fp_CreateGridTable()
    ' The "Row" column is Decimal because the grid's cell-27 key is matched against it
    ' numerically. ProjIDJoint defaults to an empty string, so rows added without it are not null
    ' there.
    Dim dt As New DataTable("IR")
    With dt.Columns
      .Add("Inv")
      .Add("Sta")
      .Add("Inv#")
      .Add("Date", Type.GetType("System.DateTime"))
      .Add("Project ID")
      .Add("Project Name")
      .Add("Net Amount", Type.GetType("System.Decimal"))
      .Add("TransactionID")
      .Add("TransactionInvSendBill")
      .Add("TransactionJointInv")
      .Add("Row", Type.GetType("System.Decimal"))
      .Add("Memo")
      .Add("Paid", Type.GetType("System.Decimal"))
      .Add("Balance", Type.GetType("System.Decimal"))
      .Add("Late Fee", Type.GetType("System.Decimal"))
      .Add("InvType")
      .Add("InvFile")
      .Add("StatementType")
      .Add("StatementFile")
      .Add("JointInvType")
      .Add("JointInvFile")
      .Add("EmailFlag")
      .Add("Client ID")
      .Add("Emp ID")
      .Add("ProjectIRateDays")
      .Add("ProjectIRate")
      .Add("ProjectConType")
      .Add("LateFeeRecd")
      .Add("ProjIDJoint")
      dt.Columns("ProjIDJoint").DefaultValue = ""
      .Add("Amount", Type.GetType("System.Decimal"))
      .Add("MST", Type.GetType("System.Decimal"))
      .Add("MET", Type.GetType("System.Decimal"))
      .Add("Total Tax", Type.GetType("System.Decimal"))
      .Add("Due Date", Type.GetType("System.DateTime"))
      .Add("OverDue")
      .Add("IsVoid", Type.GetType("System.Boolean"))
      .Add("IsManualInv", Type.GetType("System.Int32"))
      .Add("ProjectManager")
      .Add("Retainage", Type.GetType("System.Decimal"))
      .Add("RetainagePaid", Type.GetType("System.Decimal"))
      .Add("FixedFee", Type.GetType("System.Decimal"))
      .Add("IsDraft", Type.GetType("System.Int32"))
      .Add("ApprovalStatus")
      .Add("SubmittedBy")
      .Add("ApprovedBy")
      .Add("LastPrintedOn")
      .Add("LastEmailedOn")
      .Add("ReferenceNum")
      .Add("RFNumber")
      .Add("ServiceAmt")
      .Add("ExpAmt")
      .Add("TransactionInvDiscount")
      .Add("IsLateFeeInvoice", Type.GetType("System.Int32"))
      .Add("ProjectPO")
      .Add("Other1")
      .Add("Other2")
      .Add("Other3")
      .Add("Other4")
      .Add("Other5")
      .Add("CustomInvoiceNumber")
      .Add("ClassID")
      .Add("ARAccountID")
    End With
    Session("dtIR") = dt
  End Sub

  ''' <summary>
  ''' For each grid row, copies the invoice number ("Inv#") from the matching dtIR row into that
  ''' row's txtInvoiceNo textbox.
  ''' </summary>
  Private Sub fp_FillInvNoGridColumn()
    Dim rows As DataRow()
    Dim dt As DataTable
    Dim rowCount As Integer
    Dim loopIndex As Integer

    dt = Session("dtIR")
    rowCount = 0

    For loopIndex = rowCount To gridIR.Items.Count - 1
      rows = dt.Select("Row=" & gridIR.Items(loopIndex).Cells(27).Text)

      fp_SetTemplateCellValue(loopIndex, "txtInvoiceNo", rows(0)("Inv#"))
    Next
  End Sub
#End Region

#Region " Reverse Invoice "
  ''' <summary>
  ''' Reverses, or voids when IsVoid is True, each checked invoice that passes the permission and
  ''' state checks, then reports the outcome in one alert and reloads the list.
  ''' </summary>
  Private Sub fp_ReverseInvoice(ByVal IsVoid As Boolean)
    Dim foundRows() As DataRow
    Dim dtIR As DataTable
    Dim ir_datagridRow As Integer
    Dim i As Integer
    Dim ChkInvApplication As Boolean
    Dim sInvNos As String
    Dim ChkPayment As Boolean

    ' Permission and selection are checked first, so nothing is touched when either check fails.
    If Session("AllowtoReverseInvs_IR") = False Then
      Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> " + "BRINOMEXShowModalAlert('" + Page.Title + "','You don\'t have " + Session("gs_MyProductName") + " Permission to Reverse Invoice(s).'); </script>")
      Exit Sub
    End If
    If fp_getGridSelectedItemsCount() = 0 Then
      Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Invoice Review','Nothing selected.'); </script>")
      Exit Sub
    End If

    Dim AreProcessedInv As String
    Dim IsReversed As Boolean = False
    ChkPayment = False
    Dim SelInvNo As String = ""
    Dim SelTransID As String = ""
    Dim JointInv As String = ""
    Dim void_Invcount As Integer = 0
    Dim Msgvoid As String = ""

    dtIR = Session("dtIR")
    sInvNos = ""
    ir_datagridRow = 0

    For i = 0 To gridIR.Items.Count - 1 Step 1
      If CType(gridIR.Items(i).Cells(1).FindControl("chkSelected"), CheckBox).Checked = True Then
        Dim strSQL As String
        Dim count As String
        Dim strProjectID As String = ""
        'Get The SelectedInvoice from the DataTable.
        foundRows = dtIR.Select("Row=" & gridIR.Items(i).Cells(27).Text)

        If (Not foundRows Is Nothing) AndAlso (foundRows.Count > 0) Then
          ' Invoices already void are only counted. The count feeds the note shown after a
          ' successful reversal.
          If CType(foundRows(0)("IsVoid"), Boolean) = True Then
            void_Invcount += 1
            Continue For
          End If

          AreProcessedInv = foundRows(0)("TransactionInvSendBill") & ""
          SelInvNo = foundRows(0)("Inv#") & ""
          SelTransID = foundRows(0)("TransactionID") & ""
          JointInv = foundRows(0)("TransactionJointInv") & ""
          ChkInvApplication = foundRows(0)("IsManualInv") & ""
          strProjectID = foundRows(0)("Project ID") & ""

          If JointInv.Trim = "" Then
            JointInv = "0"
          End If
          IsReversed = False
          ' The ViewState flags block posted ("B") or draft (IsDraft "-1") invoices, which are
          ' skipped without any message.
          If Me.ViewState("AllowToReversePostedInv_IR") = False AndAlso AreProcessedInv = "B" Then
            Continue For
          End If
          If Me.ViewState("AllowToReverseDraftedInv_IR") = False AndAlso foundRows(0)("IsDraft") & "" = "-1" Then
            Continue For
          End If
        Else
          Continue For
        End If

        strSQL = "SELECT COUNT(TransactionID) FROM TransactionTable "
        ' The GUID literal syntax depends on the provider: quoted braces for SQL, a {guid {...}}
        ' literal otherwise.
        If Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
          strSQL &= "WHERE LinkedTransactionID = '{" & SelTransID & "}';"
        Else
          strSQL &= "WHERE LinkedTransactionID = {guid {" & SelTransID & "}};"
        End If
        Try
          count = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
          If count = "" Then
            count = "0"
          End If
          ' Any transaction linked to this one blocks the reversal, and its number is gathered for
          ' the late-fee message.
          If CDec(count) > 0 Then
            sInvNos &= SelInvNo.Trim & "\n"
            ChkPayment = True
            Exit Try
          Else
            ChkPayment = False
          End If
        Catch ex As Exception
          ' A failed count query is treated as a link, so the invoice is left unreversed.
          ChkPayment = True
        End Try

        If ChkPayment = False AndAlso SelInvNo <> "" Then

          IsReversed = ff_Reverse(0, SelInvNo, SelTransID, CBool(JointInv), ChkInvApplication, strProjectID, IsVoid, foundRows(0)("IsLateFeeInvoice"), i)
          If IsReversed = True Then
            ' After a successful reversal the invoice's workflow entries and attached files are
            ' removed too.
            gf_DeleteFromWorkFlow(SelInvNo, True, Nothing, 9)
            gp_DeleteAttachedFiles(SelInvNo, "Invoice Review", FileAttachmentEntryType.Invoice)
          End If
          If IsReversed = True Then
            ir_datagridRow = ir_datagridRow + 1
          End If
        End If
      End If

    Next

    Dim vbLF As String = ""
    Dim msg As String = ""


    vbLF = "The following invoice(s) was not " & IIf(Not IsVoid, "reversed", "voided") & " because payment(s) were associated with these invoice(s).\n\n"
    ' IR_paymentMsg is read from ViewState here and cleared at the end, so it is not carried into
    ' the next run.
    If Not Me.ViewState("IR_paymentMsg") Is Nothing Then
      msg = vbLF & Me.ViewState("IR_paymentMsg") & "\n\n"
    End If

    vbLF = "The following invoice(s) was not " & IIf(Not IsVoid, "reversed", "voided") & " because there is an associated " & Session("LateFee_CustomLabel") & "\n"
    ' The message tells the user to reverse or void the late-fee invoice first, using the link's
    ' own caption and the configured late-fee label.
    vbLF += "invoice. Please " & lnkReverse.Text.ToLower() & " the " & Session("LateFee_CustomLabel") & " invoice first for the following invoice(s):\n\n"

    If sInvNos <> "" Then
      msg &= vbLF & sInvNos
    End If


    If void_Invcount > 0 Then
      Msgvoid = void_Invcount & " of Selected Invoice(s) are void." & "\nThey cannot be reversed."
    End If
    ' The success alert is shown when any invoice was reversed, and
    ' ir_datagridRow holds the total number reversed.
    If ir_datagridRow > 0 Then
      ' Any blocking message replaces the success text. The void-count note appears only with a
      ' successful reversal.
      If msg = "" Then
        If IsVoid = True Then
          Alert.Show(ir_datagridRow & " Selected Invoice(s) were Voided  Successfully!", "", False, "", Page.Title)
        Else
          Alert.Show(ir_datagridRow & " Selected Invoice(s) were Reversed Successfully!" & "\n" & Msgvoid, "", False, "", Page.Title)
        End If
      Else
        Alert.Show(msg, "", False, "", Page.Title)
      End If
    ElseIf msg <> "" Then
      Alert.Show(msg, "", False, "", Page.Title)
    End If
    ' Reloading happens on every path past the early exits, so the grid shows the new state even
    ' when nothing was reversed.
    fp_RetrieveInvoices(False)
    Me.ViewState("IR_paymentMsg") = Nothing
  End Sub
#End Region

  ''' <summary>
  ''' Sets the text of the named textbox in the given grid row, and does nothing when the row has no
  ''' such control.
  ''' </summary>
  Private Sub fp_SetTemplateCellValue(ByVal rowID As Integer, ByVal controlName As String, ByVal value As Object)
    Dim invoiceNumberTextBox As TextBox
    ' The row's own control: the generated row names (gridIR$ctl03 for row 0 on .NET) start one
    ' lower on Mono, which names no table control before the rows.
    invoiceNumberTextBox = gridIR.Items(rowID).FindControl(controlName)

    If Not IsNothing(invoiceNumberTextBox) Then
      invoiceNumberTextBox.Text = value
    End If
  End Sub
End Class
