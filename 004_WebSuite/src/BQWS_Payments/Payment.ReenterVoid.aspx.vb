' Lets a user void a recorded payment, or delete it and enter it again on the payment page. The
' delete-and-reenter link sets the edit-mode flag in view state and then calls ReenterPayment.
' ReenterPayment saves the current field values, deletes the payment through DeletePayment, writes
' the values back while that flag is set, and reloads the previous-payments grid for the chosen
' view. The void link calls DeletePayment directly with the opposite pair of flags. GetPostBackUrl
' chooses where a row links to, based on whether it has an invoice number.
#Region " Imports "
Imports BQTimeLock.Accounting.InvoiceAcct2
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI.WebControls.WebControl
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports LanlaRio.BQTimeLock.Data.WSMethods.GetData
Imports LanlaRio.BQTimeLock.Data
Imports LanlaRio.BQTimeLock.Data.BQTLEnums
Imports LanlaRio.BQTimeLock.BQTLFileExtension
Imports LanlaRio.BQTimeLock.Data.WSMethods.DeleteData
Imports LanlaRio.BQTimeLock.Data.WSMethods.InsertData
Imports LanlaRio.BQTimeLock.Data.WSMethods.UpdateData
Imports BQTimeLock.Accounting
Imports LanlaRio.BQTimeLock.BQTLConnection
Imports LanlaRio.BQTimeLock.Structures

#End Region

Namespace BQWS_Payments
    Partial Public Class Payment
        Inherits BasePage
#Region "Declarations"
#End Region

#Region " Process Pay Widgets "
        Private Sub ReenterPayment()
            Try
                ' The method only runs when the amount box is disabled; otherwise it does nothing.
                If txtAmount.Enabled <> True Then

                    ' These values are read before DeletePayment runs so they can be written back
                    ' after the delete.
                    Dim InvCLientID As String = txtInv_ClientID.Text.Trim
                    Dim myDate As DateTime
                    Dim Amount As Double
                    Dim Memo As String
                    Dim refNumber As String
                    Dim Project As String = CStr(txtProjectID.Text.Trim)
                    Dim MethodText As String = CStr(ddPayMethod.SelectedItem.Text)

                    '1.  Initialize Data
                    Amount = 0
                    If txtAmount.Text <> "" Then
                        ' The amount is converted to a US decimal, then to the current culture's
                        ' decimal, before CDbl; an empty box leaves it at 0.
                        Amount = CDbl(gf_ConvertUSNumToGlobalDecimal(gf_ConvertNumToUSDecimal(txtAmount.Text.Trim)))
                    End If
                    refNumber = txtReference.Text
                    Memo = txtMemo.Text
                    ' CDate throws on an empty or unparseable date, and the Catch below sends that
                    ' to gp_ExceptionHandler before anything is deleted.
                    myDate = CDate(txtPaymentDate.Text)

                    '2.  DELETE PAYMENT
                    DeletePayment(False, True)

                    '3.  REFRESH UI
                    gridPreviousPayments.SelectedIndex = -1

                    '4.  LOAD DATA TO SECONDARY PANEL FOR RE-ENTRY
                    If CBool(ViewState("fb_IsInEditMode")) Then

                        ' The values are only restored in edit mode, which the delete-and-reenter
                        ' click sets before calling here.
                        txtInv_ClientID.Text = InvCLientID
                        txtProjectID.Text = Project
                        ddPayMethod.SelectedItem.Text = MethodText
                        txtAmount.Text = CStr(Amount)
                        txtReference.Text = refNumber
                        txtMemo.Text = Memo
                        txtPaymentDate.Text = CStr(myDate)

                        ' The view selector and the client and project boxes are locked, so the
                        ' payment is re-entered against the same client and project.
                        ddViewBy.Enabled = False
                        txtInv_ClientID.Enabled = False
                        txtProjectID.Enabled = False
                        chkShowActiveClientOnly.Enabled = False
                    End If

                    'REENTER REFRESH UI
                    RefreshGridP()

                    ' Indexes 0 to 3 map to Client, Project, Invoice and ReferenceNum; any other
                    ' index leaves the grid without a reload.
                    If ddViewBy.SelectedIndex = 0 Then
                        GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Client)
                    ElseIf ddViewBy.SelectedIndex = 1 Then
                        GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Project)
                    ElseIf ddViewBy.SelectedIndex = 2 Then
                        GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Invoice)
                    ElseIf ddViewBy.SelectedIndex = 3 Then
                        GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.ReferenceNum)
                    End If

                    fp_SetClearSelection(False, True)
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            End Try
        End Sub
        Private Sub lnkDeleteAndReenter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDeleteAndReenter.Click
            ' This must be set before ReenterPayment so that its restore step runs.
            ViewState("fb_IsInEditMode") = True
            ReenterPayment()
        End Sub
        ''' <summary>
        ''' For example, "1001" and "P7" give
        ''' "~/Payments/PaymentDisbursement.aspx?pInvNum=1001&amp;pProjectId=P7"; an empty invoice
        ''' number gives the payment page itself.
        ''' </summary>
        Protected Function GetPostBackUrl(ByVal pInvNum As String, ByVal pProject As String) As Object
            If pInvNum <> "" Then
                Return String.Format("~/Payments/PaymentDisbursement.aspx?pInvNum={0}&pProjectId={1}", pInvNum, pProject)
            End If
            Return "~/Payments/Payment.aspx"
        End Function
#End Region

#Region " lnkVoid_Click "
        Private Sub lnkVoid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkVoid.Click
            ' This passes the reverse of the flags that ReenterPayment passes to DeletePayment.
            DeletePayment(True, False)
        End Sub
#End Region
    End Class
End Namespace
