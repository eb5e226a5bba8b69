Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Namespace BQWS_Payments
Partial Public Class Payment
    Inherits BasePage

    Dim fdt_TransactionTable As DataTable
    Dim fdt_PaymentTable As DataTable

    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkVoid As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDeleteAndReenter As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents txtPreviousPayment As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imgbtnPaymentgrid As Global.System.Web.UI.HtmlControls.HtmlImage

#Region " Page methods "

    ''' <summary>
    ''' Gather the information from the detail grid
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub fp_GetDetails(ByVal e As DataGridCommandEventArgs)

        Dim AmountPaid, Einv_Amount, apply, AmountApplied As Double
        Dim Inv_ClientId, Inv_ProjectId As String

        ' Session("PaymentSecurity") must hold at least two characters, and this check runs
        ' outside the Try. Position 1 is the edit flag.
        If DirectCast(Session("PaymentSecurity"), String).Substring(1, 1) = "0" Then Exit Sub
        If gs_ProdFlavor = "LITE" Then Exit Sub

        Try
            'Gather the information from the detail grid.
            Dim lo_CheckBox1 As CheckBox

            ' Cell positions are 3 client, 5 project, 7 amount paid, 8 invoice amount, 16 apply
            ' and 17 amount applied, so moving a grid column changes what is read. Cell text
            ' converts implicitly to Double, and any exception below, including text that does not
            ' convert, ends the method through the Catch, which shows the message to the user.
            lo_CheckBox1 = e.Item.FindControl("chkSelInv")
            If lo_CheckBox1.Checked Then
                Inv_ClientId = e.Item.Cells(3).Text.Trim
                Inv_ProjectId = e.Item.Cells(5).Text.Trim
                AmountPaid = e.Item.Cells(7).Text
                Einv_Amount = e.Item.Cells(8).Text
                apply = e.Item.Cells(16).Text
                AmountApplied = e.Item.Cells(17).Text
                If txtAmount.Enabled = True Then
                    ' A blank box is set to "0" so CDbl does not fail. Zero or negative amounts
                    ' then skip the detail load.
                    If CType(e.Item.FindControl("txtAmntApp"), TextBox).Text = "" Then
                        CType(e.Item.FindControl("txtAmntApp"), TextBox).Text = "0"
                    End If
                    If CDbl(CType(e.Item.FindControl("txtAmntApp"), TextBox).Text) > 0 Then
                        hdnAmountAvailable.Value = FormatCurrency(CType(e.Item.FindControl("txtAmntApp"), TextBox).Text.Trim, gs_DecimalPlacesForAmounts)
                        Obj_DL_Payment.PayMethod = PaymentMethod()
                        ' UpdatePaidColumn works on the table that GetTEandELDetails returns, so
                        ' these two calls must stay in this order, with PayMethod set before both.
                        fdt_PayDetails = Obj_DL_Payment.GetTEandELDetails(fdt_PayDetails, Inv_ProjectId, Inv_ClientId)
                        fdt_PayDetails = Obj_DL_Payment.UpdatePaidColumn(fdt_PayDetails, Einv_Amount, AmountPaid, Nothing, False, apply, AmountApplied, Inv_ProjectId, Inv_ClientId)

                    End If
                End If

                ' With the amount box disabled, the working details and hdnjson are cleared, and
                ' the paid invoice's details go to Session("PreviousPayment") instead, and the
                ' amount the saved payment applied to the invoice to the details window.
                If txtAmount.Enabled = False Then
                    hdnAmountAvailable.Value = FormatCurrency(Val(gf_ConvertNumToUSDecimal(CType(e.Item.FindControl("txtAmntApp"), TextBox).Text.Trim)), gs_DecimalPlacesForAmounts)
                    If fdt_PayDetails.Rows.Count > 0 Then
                        fdt_PayDetails.Rows.Clear()
                    End If
                    If hdnjson.Value <> "" Then
                        hdnjson.Value = ""
                    End If
                    Session("PreviousPayment") = Obj_DL_Payment.GetTEandELDetailsOFPaidInvoice(Inv_ProjectId, Inv_ClientId, Einv_Amount, AmountPaid)
                End If
            End If
        Catch ex As Exception
            Alert.Show(ex.Message, "", False, "", Page.Title)
        End Try

    End Sub

    ''' <summary>
    ''' CreateDataTable for Details
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_CreateDataTableForDetails()
        If fdt_PayDetails IsNot Nothing AndAlso fdt_PayDetails.Columns.Count > 0 Then
            Exit Sub
        End If
        fdt_PayDetails.Columns.Add("Date", Type.GetType("System.DateTime"))
        fdt_PayDetails.Columns.Add("ProjectID", Type.GetType("System.String"))
        fdt_PayDetails.Columns.Add("EmployeeID", Type.GetType("System.String"))
        fdt_PayDetails.Columns.Add("ActExpID", Type.GetType("System.String"))
        fdt_PayDetails.Columns.Add("Description", Type.GetType("System.String"))
        fdt_PayDetails.Columns.Add("Amount", Type.GetType("System.Double"))
        fdt_PayDetails.Columns.Add("Paid", Type.GetType("System.Double"))
        fdt_PayDetails.Columns.Add("Balance", Type.GetType("System.Double"))
        fdt_PayDetails.Columns.Add("AmountApplied", Type.GetType("System.Double"))
        fdt_PayDetails.Columns.Add("Apply", Type.GetType("System.Double"))
        fdt_PayDetails.Columns.Add("Type", Type.GetType(" System.String"))
        fdt_PayDetails.Columns.Add("Inv #", Type.GetType("System.String"))
        fdt_PayDetails.Columns.Add("ID", Type.GetType("System.Guid"))
        fdt_PayDetails.Columns.Add("PreviousApplied", Type.GetType("System.Double"))

    End Sub

    ''' <summary>
    ''' Use User-Defined settings to adjust the page layout
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_GetPaymentSettings()
        Dim ls_SettingStr As String
        Dim ls_UID As String
        Dim la_SavedSettings() As String

        ls_UID = UCase(Session("gs_UserID"))
        ls_SettingStr = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "Payment_DisplaySettings", 0, True, ls_UID)

        'NOTE: The sequence of the values in the sa_SavedSettings is crucial
        la_SavedSettings = Split(ls_SettingStr, Chr(254))
        'Payment_DisplaySettings: PayMethodSel\ViewBy\Client_ID\Project_ID

        If UBound(la_SavedSettings) >= 0 Then
            ' Element 0 is stored as a list index and element 1 as an item value. A value not in
            ' the list gives index -1, which clears the selection.
            ddPayMethod.SelectedIndex = CInt(la_SavedSettings(0))
            If la_SavedSettings.Length > 1 Then
                ddViewBy.SelectedIndex = ddViewBy.Items.IndexOf(ddViewBy.Items.FindByValue(la_SavedSettings(1)))
                ' The handler runs with Nothing for sender and e, so it must not use them.
                ddViewBy_SelectedIndexChanged(Nothing, Nothing)
            End If
        End If
        ' The row count is a separate setting, and the current index is the default when none is
        ' saved.
        ddRows.SelectedIndex = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_PAYMENT", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper))


        If UBound(la_SavedSettings) > 1 Then
            txtInv_ClientID.Text = la_SavedSettings(2)
        End If
        If UBound(la_SavedSettings) > 2 Then
            txtProjectID.Text = la_SavedSettings(3)
        End If
    End Sub

    ' This will refresh the grid based on the selected items
    Private Sub RefreshGridP()

        ' The ddViewBy items must stay in the order Client, Project, Invoice, ReferenceNum. Any
        ' other index loads no grid.
        If ddViewBy.SelectedIndex = 0 Then
            GridPLoad(BQENUMS.BQWS_ViewBY.Client, False)
        ElseIf ddViewBy.SelectedIndex = 1 Then
            GridPLoad(BQENUMS.BQWS_ViewBY.Project, False)
        ElseIf ddViewBy.SelectedIndex = 2 Then
            GridPLoad(BQENUMS.BQWS_ViewBY.Invoice, False)
        ElseIf ddViewBy.SelectedIndex = 3 Then
            GridPLoad(BQENUMS.BQWS_ViewBY.ReferenceNum, False)
        End If
        UIChange(True)
    End Sub

    ' Set the Div Visibility
    Private Sub UIChange(ByVal Visible As Boolean)
        divPreviousPayment.Style.Item("visibility") = "hidden"
        divPreviousPayment.Style.Item("display") = "none"
    End Sub

    ' Get the numeric value of the Payment Method based on the selected Payment Method
    Private Function PaymentMethod() As Integer
        ' Display text maps to the method codes the data layer receives. Text not listed falls to
        ' 1, the same code as CHECK.
        Select Case ddPayMethod.SelectedItem.Text.Trim.ToUpper
            Case "CASH"
                Return 2
            Case "CHECK"
                Return 1
            Case "CREDIT"
                Return 3
            Case "CREDIT CARD"
                Return 7
            Case "DEBIT"
                Return 6
            Case "EFT"
                Return 8
            Case "MONEY ORDER"
                Return 9
            Case "WRITEOFF"
                Return 4
            Case "OTHER"
                Return 5
            Case "USE RETAINER"
                Return 10
            Case "NSF"
                Return 11
            Case "PAYPAL"
                Return 12
            ' Case expressions are evaluated only when earlier ones fail to match, so
            ' Session("CMainCheck") must be set for any text not matched above.
            Case "E-" & Session("CMainCheck").ToString.ToUpper
                Return 13
            Case "WIRE TRANSFER"
                Return 14
            Case Else
                Return 1
        End Select
    End Function


    'Update able to delete the record in Payment grid which contains check number
    Private Sub DeletePayment(ByVal IsVoid As String, Optional ByVal isInEditMode As Boolean = False)
        If Session("PrevPayID") = Nothing Then Exit Sub

        Obj_DL_Payment.PreviousPayId = Session("PrevPayID")
        ' The backup is taken before anything is removed so that fp_SaveEditPayment can reinsert
        ' the rows.
        If isInEditMode Then
            fp_CopyEditPayment()
        End If
        'Copy the Payment
        If IsVoid Then
            ' Both branches read gridPreviousPayments.SelectedItem, so a row must be selected.
            ' Void copies the payment first, while Delete passes cell 12 of the selected row.
            Obj_DL_Payment.CopyPayment()
            Obj_DL_Payment.DeleteP("Void", "0", isInEditMode)
            Dim message As String = gridPreviousPayments.SelectedItem.Cells(3).Text.Trim + ":" + gridPreviousPayments.SelectedItem.Cells(1).Text.Trim + ":" + gridPreviousPayments.SelectedItem.Cells(4).Text.Trim + ":" + gridPreviousPayments.SelectedItem.Cells(5).Text.Trim + ""
            WriteToEventLogFile(Session("gs_UserID").ToString, "Payment", "Voided", message)
        Else
            Obj_DL_Payment.DeleteP("Deleted", gridPreviousPayments.SelectedItem.Cells(12).Text, isInEditMode)
            WriteToEventLogFile(Session("gs_UserID").ToString, "Payment", "Delete", (Me.txtInv_ClientID.Text.Trim & ":" & Me.txtProjectID.Text.Trim))
        End If
        Dim PreviousPayment As Object = Session("PrevPayID")
        ' Disbursements are deleted for both void and delete.
        Obj_DL_Payment.DeletePaymentDisbursement(PreviousPayment)

        fp_GetLinkedFilesCount()

        ' Only outside edit mode, a non-empty ReturnMessage is shown and the PayID in ViewState is
        ' dropped.
        If isInEditMode = False AndAlso Not Obj_DL_Payment.ReturnMessage.Equals(String.Empty) Then
            Me.ViewState("PayID") = Nothing
            Session("HasLinkedFiles") = False
            Page.ClientScript.RegisterClientScriptBlock(GetType(Payment), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & Obj_DL_Payment.ReturnMessage & "','MID'); </script>")
        End If

        If isInEditMode Then
            ' Marking edit mode makes fp_SaveEditPayment restore the backup on a later save.
            Me.ViewState("fb_IsInEditMode") = True
            Page.ClientScript.RegisterStartupScript(GetType(Payment), "MakeBufferDirty", "<script language=Javascript> isBufferDirty = -1; gi_DirtyBufferCustomMessageNum = 1; </script>")
        End If
        txtPreviousPayment.Text = String.Empty
        lnkDelete.Enabled = False
        lnkDeleteAndReenter.Enabled = False
        ' This blocks the request thread for four seconds before the grids reload.
        System.Threading.Thread.Sleep(4000)
        RefreshGridP()

        ' Previous payments reload only for the Client and Project views.
        If ddViewBy.SelectedIndex = 0 Then
            GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Client)
        ElseIf ddViewBy.SelectedIndex = 1 Then
            GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Project)
        End If
        fp_Cancel(False)
    End Sub

    'Method to backup the existing data when edit mode
    Private Function fp_CopyEditPayment() As Boolean

        Try
            Dim PaymentID As String = ""
            PaymentID = Session("PrevPayID").ToString
            ' Single quotes are doubled so the ID stays inside the SQL literal.
            Dim lo_SqlString As String = "SELECT * FROM TransactionTable WHERE TransactionTable.PayID ='" & PaymentID.ToString.Replace("'", "''") & "';"
            fdt_TransactionTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lo_SqlString, True)
            ' The backups live in ViewState so they survive postbacks. ViewState travels with the
            ' page, so its size grows with the number of rows.
            Me.ViewState("dt_TransactionTable") = fdt_TransactionTable
            lo_SqlString = "SELECT * FROM Payment WHERE Payment.PayID ='" & PaymentID.ToString.Replace("'", "''") & "';"
            fdt_PaymentTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lo_SqlString, True)
            Me.ViewState("dt_PaymentTable") = fdt_PaymentTable
            Return True
        Catch ex As Exception
            Alert.Show(ex.Message, "", False, "", Page.Title)
            Return False
        End Try

    End Function

    'Method to update Payment and Transaction table 
    Private Function fp_SaveEditPayment() As Boolean
        Try
            ' A missing flag compares equal to False, so outside edit mode there is nothing to
            ' restore and the method reports success.
            If Me.ViewState("fb_IsInEditMode") = False Then
                Return True
            End If
            ' Edit mode without both backups returns False without writing anything.
            If Me.ViewState("dt_PaymentTable") Is Nothing OrElse Me.ViewState("dt_TransactionTable") Is Nothing Then
                Return False
            End If
            Dim lo_SqlString As String = ""
            Dim lo_DataSet As New DataSet
            Dim lo_DataAdapter As OleDbDataAdapter = Nothing
            Dim lo_CmBuilder As OleDbCommandBuilder

            ' 1=2 returns no rows but gives the table's schema, which the command builder needs to
            ' generate the INSERT.
            lo_SqlString = "SELECT * FROM TransactionTable WHERE 1=2"
            lo_DataAdapter = New OleDbDataAdapter(lo_SqlString, CType(Session("cnGlobal"), OleDbConnection))
            lo_CmBuilder = New OleDbCommandBuilder(lo_DataAdapter)
            lo_DataAdapter.Fill(lo_DataSet, "TransactionTable")
            Dim intRow As Integer = 0
            For intRow = 0 To CType(Me.ViewState("dt_TransactionTable"), DataTable).Rows.Count - 1
                ' Rows are copied by position through ItemArray, so the backup's columns must
                ' match the current column order. Added rows are inserted by Update.
                Dim rowValues() As Object = CType(Me.ViewState("dt_TransactionTable"), DataTable).Rows(intRow).ItemArray
                lo_DataSet.Tables("TransactionTable").Rows.Add(rowValues)
            Next
            ' Each Update is a separate write, so if the Payment insert fails, the transaction
            ' rows written here remain.
            lo_DataAdapter.Update(lo_DataSet, "TransactionTable")

            ' Clear empties the rows but keeps the TransactionTable schema, and Payment is added
            ' as a second table.
            lo_DataSet.Clear()
            lo_SqlString = "SELECT * FROM Payment WHERE 1=2"
            lo_DataAdapter = New OleDbDataAdapter(lo_SqlString, CType(Session("cnGlobal"), OleDbConnection))
            lo_CmBuilder = New OleDbCommandBuilder(lo_DataAdapter)
            lo_DataAdapter.Fill(lo_DataSet, "Payment")
            For intRow = 0 To Me.ViewState("dt_PaymentTable").Rows.Count - 1
                Dim rowValues() As Object = Me.ViewState("dt_PaymentTable").Rows(intRow).ItemArray
                lo_DataSet.Tables("Payment").Rows.Add(rowValues)
            Next
            lo_DataAdapter.Update(lo_DataSet, "Payment")
            Me.ViewState("fb_IsInEditMode") = False
            Me.ViewState("dt_PaymentTable") = Nothing
            Me.ViewState("dt_TransactionTable") = Nothing
            Me.ViewState("fb_IsInEditMode") = False
            Return True
        Catch ex As Exception
            Alert.Show(ex.Message, "", False, "", Page.Title)
            Return False
        End Try
    End Function

    'Method to get security for Payment screen for the user accessing
    Private Sub GetPaymentSecurity(ByVal UID As String)

        Dim s_SettingStr As String
        Dim j As Short
        Dim k As Short
        Dim la_Security(11) As Byte

        For j = 0 To 11
            la_Security(j) = "1"
        Next

        Session("PaymentSecurity") = String.Empty
        Session("giPayment_SkipEmployeeControl") = True
        Dim ls_Str As String = String.Empty
        ' For a supervisor, or with security off, eleven 1s grant every flag, and
        ' giPayment_SkipEmployeeControl stays True from just above.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" OrElse Session("gb_SecurityOn") = False Then
            ' If the user is a supervisor set all of the security controls
            Session("PaymentSecurity") = "11111111111"
            Exit Sub
        End If


        'Payment Security Retriveing
        s_SettingStr = gf_GetSecuritySettings(14, UID, Session("cnGlobal"), True, False)

        ' An empty flag between separators becomes 1, which means allowed. Replace does not rescan
        ' overlapping matches, so "|||" becomes "|1||" after one pass and "|1|1|" after the next.
        s_SettingStr = s_SettingStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        'Append Zeros ("1") to match new security loop up table
        If s_SettingStr.Length <= 22 Then
            While s_SettingStr.Length < 22
                s_SettingStr = s_SettingStr + "1|"
            End While
        End If

        ' When the string starts with "|", this drops both the leading separator and the last
        ' character, so "|1|0|" becomes "1|0".
        If Left(s_SettingStr, 1) = "|" Then s_SettingStr = Mid(s_SettingStr, 2, s_SettingStr.Length - 2)


        ' Flags sit at even positions, so stepping by 2 skips the separators: "1|0|1" yields
        ' "101". la_Security holds 12 entries, and past the twelfth the assignment, the read and
        ' the append all fail inside their Try blocks, so at most 12 flags reach ls_Str.
        For j = 0 To Len(Trim(s_SettingStr)) - 1 Step 2
            Try
                ' The flag is reset first so that a failed Substring leaves it at 1 rather than at
                ' the previous position's value.
                la_Security(k) = "1"
            Catch
            End Try
            ' This is in case the string is shorter than expected, but it should have been
            ' appended with zeros in the Add New User procedure
            Try
                la_Security(k) = s_SettingStr.Substring(j, 1)
            Catch
            End Try
            Try
                ls_Str = ls_Str & la_Security(k)
            Catch
            End Try
            k += 1
        Next

        ' Flag positions used on this page are 0 screen access, 1 edit, 2 delete and void, 3 add,
        ' 4 client/project selection, 5 previous payments grid, 6 print and 10 skip employee
        ' control. Substring(10, 1) needs at least 11 flags.
        Session("PaymentSecurity") = ls_Str


        If gs_ProdFlavor = "BAS" OrElse gs_ProdFlavor = "LITE" Then
            Session("giPayment_SkipEmployeeControl") = True
        Else
            Session("giPayment_SkipEmployeeControl") = CBool(ls_Str.Substring(10, 1))
        End If

        ' Response.End raises ThreadAbortException, so nothing later in this request runs.
        If ls_Str.Substring(0, 1) = "0" Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
    End Sub

    'Method to set security for Payment screen for the user accessing
    Private Sub SetPaymentSecurity()
        If Session("gb_SecurityOn") = False Then Exit Sub
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Sub

        Dim s_Security As String = DirectCast(Session("PaymentSecurity"), String)

        If s_Security Is Nothing Then Exit Sub
        ' If the first position of the string contains zero then kick the user out of 
        ' this screen
        If s_Security.Substring(0, 1) = "0" Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' The edit flag applies only while a previous payment is selected, and the add flag only
        ' while none is.
        If gridPreviousPayments.SelectedIndex >= 0 Then
            ' Set the edit security
            If s_Security.Substring(1, 1) = "1" Then
                lnkSave.Enabled = True
                lnkDeleteAndReenter.Enabled = True
            Else
                lnkDeleteAndReenter.Enabled = False
                lnkSave.Enabled = False
            End If
        End If

        ' Set the delete/void security
        If s_Security.Substring(2, 1) = "1" Then
            lnkDelete.Enabled = True
            lnkVoid.Enabled = True
        Else
            lnkDelete.Enabled = False
            lnkVoid.Enabled = False
            lnkVoid.Attributes.Remove("onclick")
        End If
        If gridPreviousPayments.SelectedIndex = -1 Then
            ' Set the add security
            If s_Security.Substring(3, 1) = "1" Then 'allow save on this code for new
                lnkSave.Enabled = True
            Else
                ' Without add permission, a payment in edit mode keeps its amount box and save
                ' link.
                If Me.ViewState("fb_IsInEditMode") = False Then
                    txtAmount.Enabled = False
                    lnkSave.Enabled = False
                End If
            End If
        End If


        ' Set the ClientID/ProjectID security
        If s_Security.Substring(4, 1) = "0" Then
            ' All this code needs to do is disable all of the controls for selecting a Client/Project
            ' after the FPOM is being shown to the user.  Code is added to this function in several 
            ' locations to disable all of the controls for a user if the security layer is set for all
            ' the controls to be disabled.
            ' Set the default view by to Project, disable all of the Project Controls
            ddViewBy.SelectedIndex = 1
            ddViewBy.Enabled = False
            txtInv_ClientID.Enabled = False
            chkShowActiveClientOnly.Enabled = False
            chkShowActiveProjectIDonly.Enabled = True
            txtProjectID.Enabled = True
            lstclient.Enabled = False
        Else
            ddViewBy.Enabled = True
            txtInv_ClientID.Enabled = True
            chkShowActiveClientOnly.Enabled = True
            chkShowActiveProjectIDonly.Enabled = True
            txtProjectID.Enabled = True
            lstclient.Enabled = True
        End If

        ' Set the Previous Payment Grid View security and also the Payment
        If s_Security.Substring(5, 1) = "1" Then
            gridPreviousPayments.Enabled = True
        Else
            gridPreviousPayments.Enabled = False
            ' Returning false stops the image's default action after the alert.
            imgbtnPaymentgrid.Attributes.Add("onclick", "JavaScript:alert('You do not have permission to access this Feature.Please contact your System Administrator.');return false;")
        End If

        ' Set the Print Payment screen value
        If s_Security.Substring(6, 1) = "1" Then
            lnkPrint.Enabled = True
        Else
            lnkPrint.Enabled = False
        End If
        ' return Form which ever Form calling this Form to save the payment voucher from credit Memo
        If Not Request.QueryString("PaymentcalledFrom") Is Nothing AndAlso Request.QueryString("PaymentcalledFrom").ToUpper = "CREDITMEMO" Then
            If s_Security.Substring(3, 1) = "1" Then
                lnkSave.Enabled = True
            Else
                If Me.ViewState("fb_IsInEditMode") = False Then
                    txtAmount.Enabled = False
                    lnkSave.Enabled = False
                End If
            End If
        End If
        ' BAS and LITE always skip employee control.
        If gs_ProdFlavor = "BAS" OrElse gs_ProdFlavor = "LITE" Then
            Session("giPayment_SkipEmployeeControl") = True
        Else
            Session("giPayment_SkipEmployeeControl") = CBool(s_Security.Substring(10, 1))
        End If
    End Sub
#End Region

End Class
End Namespace
