' Handles the invoice review page's toolbar and grid events: approving, submitting and memorizing
' invoices, toggling the late-fee filter, tracking checked rows, and opening popup windows for
' attachments, linked documents, invoice details and invoice changes. Most actions work on the
' grid's selected row, which chkSelect_Clicked sets before it calls gridIR_SelectedIndexChanged.
' Invoice data comes from the session: the table dtIR and the values IR_InvNum and IR_TransID.
' Every popup registers its script under the type InvReview and the key "MyWin", so only the first
' one registered in a postback is rendered.
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web.UI.WebControls
Imports Microsoft.Exchange.WebServices.Data
Imports BQTimeLock2015Netx64.clsInvoiceFuncs
Imports BQTimeLock2015Netx64.clsClientFuncs
Imports BQTimeLock2015Netx64.clsHRFuncs
Imports BQTimeLock2015Netx64.clsProjectFuncs
Imports BQTimeLock2015Netx64.CryptorEngine

Partial Public Class InvReview
    Inherits BasePage

    Protected Sub lnkAttachFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        Dim ID As String = ""
        Dim Type As String = ""
        Dim xInvNum As String
        Dim FilteredTable() As DataRow
        Dim dt As DataTable

        Try
            dt = Session.Item("dtIR")
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    ' Cell 27 holds the row number that links the grid row to dtIR. With no
                    ' selection, SelectedIndex is -1, so Items(-1) throws
                    ' ArgumentOutOfRangeException, and the handler below shows the alert.
                    xInvNum = gridIR.Items(gridIR.SelectedIndex).Cells(27).Text
                    FilteredTable = dt.Select("Row=" & xInvNum)
                    ' Select returns an empty array when no row matches. Indexing that array
                    ' throws, and the general handler leaves ID empty, so no window opens.
                    If Not FilteredTable Is Nothing Then
                        ' Appending "" turns a DBNull cell into an empty string.
                        ID = FilteredTable(0)("Inv#") & ""
                    End If
                End If
            End If
        Catch ex As ArgumentOutOfRangeException
            ID = ""
            Alert.Show("Please select a row from the grid.", "", False, "", Me.Page.Title)
        Catch ex As Exception
            ID = ""
        End Try

        Type = 9
        ' ID is escaped for the URL. The window name and the features string from Session
        ' FileLinkingWindowsOpenParams are appended when the script is registered below.
        Dim strClientScript As String = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & Uri.EscapeDataString(ID)

        strClientScript = strClientScript & "&Type=" & Type & "'"
        ' The script is registered only when an invoice number was found.
        If ID <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(InvReview), "MyWin", strClientScript & "," & "'FileAttach'," & Session("FileLinkingWindowsOpenParams") & ");Wnd.focus()</script>")
        End If
    End Sub

    Protected Sub lnkApprove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkApprove.Click
        fp_Approve()
    End Sub

    Protected Sub lnkSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        ' The session flag is set before fp_Submit runs, and it stays set for later requests in
        ' the same session.
        Session.Item("SubmitFromIR") = True
        fp_Submit()
    End Sub
    Protected Sub chkShowLateFeeInv_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowLateFeeInv.CheckedChanged
        chkShowLateFeeInv.Enabled = False
        ' Showing late-fee invoices unchecks and locks the printed, unprinted, ISC, ISO and draft
        ' filters, and disables late-fee calculation.
        If chkShowLateFeeInv.Checked = True Then
            chkPrinted.Checked = False
            chkPrinted.Enabled = False

            chkUnprinted.Checked = False
            chkUnprinted.Enabled = False

            chkISC.Checked = False
            chkISC.Enabled = False

            chkISO.Checked = False
            chkISO.Enabled = False

            chkDraftInv.Checked = False
            chkDraftInv.Enabled = False

            lnkCalLateFee.Enabled = False
        Else
            chkPrinted.Enabled = True
            chkUnprinted.Enabled = True
            chkISC.Enabled = True
            chkISO.Enabled = True
            chkDraftInv.Enabled = True

            ' In this branch chkShowLateFeeInv is unchecked, so only chkDraftInv can block the
            ' link. Otherwise the session permission AllowCreateLateFeeInvoices_IR decides.
            If (chkDraftInv.Checked Or chkShowLateFeeInv.Checked) Then
                lnkCalLateFee.Enabled = False
            Else
                lnkCalLateFee.Enabled = Session("AllowCreateLateFeeInvoices_IR")
            End If
        End If
        chkShowLateFeeInv.Enabled = True
    End Sub
    Protected Sub lnkMemorize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkMemorize.Click

        fp_MemorizeClick()

    End Sub

    Private Sub fp_MemorizeClick()

        Dim Votable As Boolean = False
        If gridIR.SelectedItem Is Nothing Then
            Exit Sub
        End If
        ' Rows whose chkIsVoid box is checked cannot be memorized.
        Votable = CType(gridIR.Items(gridIR.SelectedIndex).FindControl("chkIsVoid"), CheckBox).Checked
        If Votable Then
            Exit Sub
        End If

        ' The transaction ID and invoice number come from the session, and the billed amount comes
        ' from the row's net-amount edit box.
        Dim args As String = "TransactionID=" & Session.Item("IR_TransID") & "&TransactionInvNum=" & Session.Item("IR_InvNum") & "&TransactionInvBillAmt=" & CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtEditNetAmnt"), TextBox).Text & "&CalledFrom=IR"

        Response.Redirect("MemorizedInvoicesMain.aspx?" & args)

    End Sub

    Protected Sub chkSelect_Clicked(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dgRow = DirectCast(DirectCast(sender, CheckBox).NamingContainer, DataGridItem)
        Dim RowIndex As Object

        RowIndex = dgRow.ItemIndex
        If DirectCast(sender, CheckBox).Checked = True Then
            ' hdnMultipleSelected counts the checked rows. Checking a row raises the count, makes
            ' that row the selected one, and runs the selection handler directly.
            hdnMultipleSelected.Value = (Integer.Parse(hdnMultipleSelected.Value) + 1).ToString
            gridIR.SelectedIndex = RowIndex
            gridIR_SelectedIndexChanged(Nothing, Nothing)
        Else
            hdnMultipleSelected.Value = (Integer.Parse(hdnMultipleSelected.Value) - 1).ToString
            ' Unchecking lowers the count and clears the selection only when that row was
            ' selected. For example, with rows 2 and 5 checked and row 5 selected, unchecking row
            ' 2 gives a count of 1 and row 5 stays selected.
            If gridIR.SelectedIndex = RowIndex Then
                gridIR.SelectedIndex = -1
            End If
        End If
    End Sub

    Protected Sub lnkSelectExisting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSelectExisting.Click
        If gridIR.SelectedIndex = -1 Then
            Alert.Show("Please select a row from the grid.", "", False, "", Me.Page.Title)
            Exit Sub
        End If
        ClientScript.RegisterClientScriptBlock(GetType(InvReview), "MyWin", "<script language=Javascript> var Wnd=window.open('../FileAttach/SelectedlinkedDocuments.aspx','Linked_Documents','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=0, width=880');Wnd.focus()</script>")
    End Sub

    Protected Sub LinkInvoiceDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkInvoiceDetails.Click


        If gridIR.SelectedIndex = -1 Then
            Alert.Show("Please select an Invoice to view its details.", "", False, "", Me.Page.Title)
            Exit Sub
        End If
        ' The invoice number is read from Session IR_InvNum, not from the grid. Appending "" keeps
        ' a missing value as an empty string before URL encoding.
        ClientScript.RegisterClientScriptBlock(GetType(InvReview), "MyWin", "<script language=Javascript> var Wnd=window.open('../Billing/InvoiceDetails.aspx?InvoiceNo=" & Server.UrlEncode(Session("IR_InvNum") & "") & "','Invoice_Details','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=0, width=880');Wnd.focus()</script>")

    End Sub

    ' The change window (Billing/InvoiceChange.aspx), for the checked invoices: its Ok stores what to
    ' change in Session("InvChangeParameters") and posts this page back, whose Load applies it.
    Protected Sub LnkBtnChangeInvoice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkBtnChangeInvoice.Click
        ' Clearing the parameters first means the next postback finds nothing to apply unless the
        ' change window's Ok stores new values.
        Session("InvChangeParameters") = ""
        ClientScript.RegisterClientScriptBlock(GetType(InvReview), "MyWin", "<script language=Javascript> var Wnd=window.open('../Billing/InvoiceChange.aspx','Invoice_Change','status=0,top=100,left=100,toolbar=0,height=450,scrollbars=1,resizable=0, width=600');Wnd.focus()</script>")
    End Sub

End Class
