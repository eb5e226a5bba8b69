' Runs when a row of gridIR is selected. It finds the matching DataRow in the DataTable cached in
' Session("dtIR"), copies the row's invoice fields into ViewState and Session, and enables or
' disables the row's edit cells and the action links. Those settings depend on the user's
' permission flags, approval, void and draft state, and the closing date in
' Session("gs_ClosingDate"). It then picks the invoice template path. ff_GetInvoiceTemplate
' supplies that path from database lookups tried in a fixed order. ff_funGetNextInvNo builds the
' next unused invoice number from a prefix, a zero-padded counter and a postfix, checking each
' candidate against TransactionTable.
#Region "Imports..."
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.DBNull
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.HttpContext
Imports System.Web.UI.Page
Imports System.Web.UI.HtmlControls
Imports System.Collections.Generic
Imports System.Linq
Imports System.Net.Mail
Imports System.Configuration.ConfigurationManager

#End Region
Partial Public Class InvReview
    Inherits BasePage


#Region "class level variables..."
    'transaction Invoice Templates

#End Region

#Region "Form routines..."


    ''' <summary>
    ''' Every grid lookup below goes through gridIR.SelectedIndex, so a row must already be
    ''' selected. Results go into Session keys prefixed IR_, which the template helpers and later
    ''' steps read back.
    ''' </summary>
    Private Sub fp_FloodSessionVariables()
        ' With On Error Resume Next, a runtime error skips to the next statement instead of
        ' leaving the method. Later steps still run with whatever state was already set, for
        ' example when no cached row matches.
        On Error Resume Next
        Dim txtEditNetAmnt As TextBox = DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtEditNetAmnt"), TextBox)

        Dim arrDRTransaction() As DataRow
        Dim dtTranasaction As DataTable = DirectCast(Session("dtIR"), DataTable)
        ' Cell 27 of the selected grid item holds the value of the cached table's Row column, so
        ' the filter "Row=<n>" returns the one transaction shown in that grid row.
        arrDRTransaction = dtTranasaction.Select("Row=" & gridIR.Items(gridIR.SelectedIndex).Cells(27).Text)

        ' The net amount is editable only for late-fee invoices (IsLateFeeInvoice "-1") whose
        ' TransactionInvSendBill is not "B". In that case an onblur handler calls the client-side
        ' OnAmount_Change. Every other row gets a read-only box with no handler.
        If arrDRTransaction(0)("IsLateFeeInvoice") = "-1" And arrDRTransaction(0)("TransactionInvSendBill") <> "B" Then
            DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtEditNetAmnt"), TextBox).ReadOnly = False
            txtEditNetAmnt.Attributes.Add("onblur", "javascript:OnAmount_Change(this)")
        Else
            txtEditNetAmnt.Attributes.Remove("onblur")
            DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtEditNetAmnt"), TextBox).ReadOnly = True
        End If

        'set the session variables...
        ViewState("fs_InvoiceNo") = DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceNo"), TextBox).Text
        ' Appending "" turns a DBNull TransactionID into an empty string instead of failing the
        ' assignment.
        ViewState("lsTransID") = arrDRTransaction(0)("TransactionID") & ""
        ' The whole array of matched rows is stored in Session, not just the first row.
        Session("IR_SelectedRow") = arrDRTransaction

        ' An approved invoice (ApprovalStatus "2") locks its invoice number and the update, print
        ' and memo links, unless Session allows editing approved invoices.
        If Session("AllowEditingofApprovedInvoice_IR") = False _
                And arrDRTransaction(0)("ApprovalStatus").ToString = "2" Then
            DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceNo"), TextBox).Enabled = False
            lnkUpdateInvNo.Enabled = False
            lnkMarkPrinted.Enabled = False
            lnkMemo.Enabled = False
        End If

        ' IsVoid and IsDraft are read through implicit conversion, so the stored column values
        ' must convert to Boolean and Integer.
        Dim bEvaluateVoidStatus As Boolean = arrDRTransaction(0)("IsVoid")
        Dim iEvaluateDraftStatus As Integer = arrDRTransaction(0)("IsDraft")
        Session("IsVoidInv") = bEvaluateVoidStatus
        Session("IsLateFeeInvoice") = CBool(arrDRTransaction(0)("IsLateFeeInvoice"))
        'set 'MarkPrinted' link button
        If iEvaluateDraftStatus <> -1 Then
            If Session("AllowToPostInvoices_IR") = True Then
                lnkMarkPrinted.Enabled = Not bEvaluateVoidStatus
            End If
        End If
        ' Missing either the update permission or the billing permission disables MarkPrinted,
        ' whatever was decided above.
        If Session("AllowUpdate_IR") = False Or Session("AllowToBill_BR") = False Then
            lnkMarkPrinted.Enabled = False
        End If

        ' The PDF prompt is wired only for enabled MarkPrinted links on rows not marked "B". With
        ' Mode "" and a product flavor other than "Basic", drafts (IsDraft -1) lose the prompt and
        ' others get it. Mode "" with flavor "Basic" falls to the ElseIf, where "" <> "HOST"
        ' holds, so the prompt is added. In HOST mode the onclick attribute is left as it was.
        If arrDRTransaction(0)("TransactionInvSendBill") <> "B" AndAlso lnkMarkPrinted.Enabled Then
            If Session("Mode") = "" AndAlso TimeLockRegLic.gs_ProdFlavorFullName <> "Basic" Then
                If iEvaluateDraftStatus <> -1 Then
                    lnkMarkPrinted.Attributes.Add("onclick", "javascript:JS_showMsgToConvertToPdf(this);")
                Else
                    lnkMarkPrinted.Attributes.Remove("onclick")
                End If
            ElseIf Session("Mode") <> "HOST" Then
                lnkMarkPrinted.Attributes.Add("onclick", "javascript:JS_showMsgToConvertToPdf(this);")
            End If
        End If

        ' The Session copies below are what the template-selection block reads. InvType and
        ' InvFile get "" appended so null columns compare as empty strings.
        Session("IR_ContractType") = arrDRTransaction(0)("ProjectConType")
        Session("IR_InvNum") = arrDRTransaction(0)("Inv#")
        Session("IR_TransID") = arrDRTransaction(0)("TransactionID")
        Session("IR_IsJointInv") = CBool(arrDRTransaction(0)("TransactionJointInv"))
        Session("IR_IsManualInv") = CBool(arrDRTransaction(0)("IsManualInv"))
        Session("IR_ProjectInvoiceType") = arrDRTransaction(0)("InvType") & ""
        Session("IR_ProjectInvoiceFile") = arrDRTransaction(0)("InvFile") & ""


        Dim liCompare As Integer
        ' liCompare is 0 when no closing date is set or the invoice date falls after it. An
        ' invoice dated on or before the closing date gives 1, meaning a closed period.
        If Session("gs_ClosingDate").ToString.Trim = "" OrElse CDate(DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceDate"), TextBox).Text) > CDate(Session("gs_ClosingDate")) Then
            liCompare = 0
        Else
            liCompare = 1
        End If
        ' ''- Added this check to prevent users from reversing standalone invoices
        If liCompare <> 0 Or (arrDRTransaction(0)("TransactionInvSendBill").ToString.Trim.ToUpper = "B" And Session("AllowEditingOfPostedInvoice") = False) Then
            lnkUpdateInvNo.Enabled = False
            ' The date test is repeated to tell the two reasons apart. A closed period disables
            ' reverse and void and drops their click handlers. The "B"-only case leaves reverse
            ' governed by the reverse permission.
            If Session("gs_ClosingDate").ToString.Trim <> "" AndAlso CDate(DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceDate"), TextBox).Text) <= CDate(Session("gs_ClosingDate")) Then
                lnkReverse.Enabled = False
                lnkReverse.Attributes.Remove("onclick")
                lnkVoid.Enabled = False
                lnkVoid.Attributes.Remove("onclick")
            Else
                lnkReverse.Enabled = Session("AllowtoReverseInvs_IR")
            End If
            lnkMemo.Enabled = False
            lnkCalLateFee.Enabled = False
        End If

        ' Forcing a late-fee invoice's type to "Standard" makes the next block re-resolve its
        ' template even when InvFile is already filled.
        If Session("IsLateFeeInvoice") = True Then
            Session("IR_ProjectInvoiceType") = "Standard"
        End If

        ' A template is resolved only when the row has no file or is Standard, and only if a
        ' contract type exists. The type is then recorded as "Custom", whichever path supplies the
        ' file.
        If Session("IR_ProjectInvoiceFile") = "" Or Session("IR_ProjectInvoiceType") = "Standard" Then
            If Session("IR_ContractType") <> "" Then
                Session("IR_ProjectInvoiceType") = "Custom"
                ' A manual invoice uses the fixed finance-charge template when it is a late-fee
                ' invoice, and the REPORTS_MANUALINV setting otherwise.
                If Session("IR_IsManualInv") = True Then ' Manual Invoices
                    If Session("IsLateFeeInvoice") = True Then
                        Session("IR_ProjectInvoiceFile") = "Manual Invoices\Finance Charge Invoice.rpc"
                    Else
                        Session("IR_ProjectInvoiceFile") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                            "REPORTS_MANUALINV", _
                                            "", False, "") & ""
                    End If
                    lnkWorkFlow.Attributes.Add("href", _
                                       "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & _
                                       Session("IR_InvNum").ToString & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
                    ' This Exit Sub, like the one in the joint branch, returns before the cell
                    ' enabling at the end of the method and before the final workflow link is
                    ' written.
                    Exit Sub
                ElseIf Session("IR_IsJointInv") = True Then ' JointInvoices
                    Session("IR_ProjectInvoiceFile") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                            "REPORTS_JOINTINV", _
                                                            "", False, "") & ""
                    lnkWorkFlow.Attributes.Add("href", _
                                       "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & _
                                       Session("IR_InvNum").ToString & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
                    Exit Sub
                ElseIf Not Me.gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate") Is Nothing Then
                    If DirectCast(Me.gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text.Trim = "" Then
                        Session("IR_ProjectInvoiceFile") = ff_GetInvoiceTemplate(arrDRTransaction(0)("Project ID"), arrDRTransaction(0)("Inv#"))
                    Else
                        Session("IR_ProjectInvoiceFile") = DirectCast(Me.gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text
                    End If
                Else
                    Session("IR_ProjectInvoiceFile") = ff_GetInvoiceTemplate(arrDRTransaction(0)("Project ID"), arrDRTransaction(0)("Inv#"))
                End If
            End If
        End If


        ' Cells 35 to 39 of the selected row are enabled or disabled together, depending on
        ' whether posted invoices may be edited.
        If Session("AllowEditingOfPostedInvoice") = False Then
            Me.gridIR.Items(gridIR.SelectedIndex).Cells(35).Enabled = False
            Me.gridIR.Items(gridIR.SelectedIndex).Cells(36).Enabled = False
            Me.gridIR.Items(gridIR.SelectedIndex).Cells(37).Enabled = False
            Me.gridIR.Items(gridIR.SelectedIndex).Cells(38).Enabled = False
            Me.gridIR.Items(gridIR.SelectedIndex).Cells(39).Enabled = False
        Else
            Me.gridIR.Items(gridIR.SelectedIndex).Cells(35).Enabled = True
            Me.gridIR.Items(gridIR.SelectedIndex).Cells(36).Enabled = True
            Me.gridIR.Items(gridIR.SelectedIndex).Cells(37).Enabled = True
            Me.gridIR.Items(gridIR.SelectedIndex).Cells(38).Enabled = True
            Me.gridIR.Items(gridIR.SelectedIndex).Cells(39).Enabled = True
        End If

        dtTranasaction.Dispose()
        arrDRTransaction = Nothing

        ' The invoice number is passed through JavaScriptStringEncode because it is placed inside
        ' a quoted string in the window.open call.
        If Session("IR_InvNum") <> "" Then
            lnkWorkFlow.Attributes.Add("href", _
                                        "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & _
                                        System.Web.HttpUtility.JavaScriptStringEncode(Session("IR_InvNum").ToString) & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
        End If
    End Sub


#End Region

#Region "Misc. routine..."

    ''' <summary>
    ''' Checks are tried in a fixed order, and the first one that yields a path returns. Joint
    ''' invoice first, then manual invoice, then a custom project template, then the project's
    ''' contract type. Any exception returns the hourly template. Quotes in the IDs are doubled so
    ''' they fit inside the SQL string literals.
    ''' </summary>
    Private Function ff_GetInvoiceTemplate(ByVal pProjectID As String, ByVal pInvNum As String) As String
        Dim lsFileName As String = ""
        Dim lsSQL As String = ""
        Dim sContractType As String = ""
        Dim lsIsJointInv As String = ""
        Dim lsIsManInv As String = ""
        Dim lsProjectInvoiceFile As String = ""

        'Set the default invoice template
        lsFileName = "Hourly Invoices\Hourly Invoice.rpc"

        Try

            'check if Joint invoices are being used
            lsSQL = "SELECT TransactionJointInv FROM TransactionTable WHERE (PayID IS NULL) AND (ProjectID = '" & Replace(pProjectID, "'", "''") & "') "
            lsSQL = lsSQL & "AND (TransactionInvNum = '" & Replace(pInvNum, "'", "''") & "');"
            ' Only the unpaid transaction (PayID IS NULL) for this project and invoice number is
            ' read. A value of "-1" marks it as a joint invoice.
            lsIsJointInv = gf_ExecuteQueryScalar(lsSQL, Current.Session("cnGlobal"))

            ' A joint invoice uses the project's custom joint template when one is set with type
            ' Custom. An empty result returns the standard joint template.
            If lsIsJointInv = "-1" Then
                lsSQL = "SELECT ProjectJointInvFile FROM Project WHERE (ProjectJointInvType = 'Custom') AND "
                lsSQL = lsSQL & "(ProjectID = '" & Replace(pProjectID, "'", "''") & "');"
                lsFileName = gf_ExecuteQueryScalar(lsSQL, Current.Session("cnGlobal"))
                'if the file name for the custom joint invoice template is left blank, use the template for standard joint invoices
                If lsFileName <> "" Then Return lsFileName
                Return "Joint Invoices\Joint Invoice.rpc"
            End If

            'check if Manual invoice is being used
            lsSQL = "SELECT TransactionManInv FROM TransactionTable WHERE (PayID IS NULL) AND (ProjectID = '" & Replace(pProjectID, "'", "''") & "') "
            lsSQL = lsSQL & "AND (TransactionInvNum = '" & Replace(pInvNum, "'", "''") & "');"
            lsIsManInv = gf_ExecuteQueryScalar(lsSQL, Current.Session("cnGlobal"))
            ' Manual invoices follow the same pattern as joint ones, using the project's custom
            ' manual-invoice file or the standard manual template.
            If lsIsManInv = "-1" Then
                lsSQL = "SELECT ProjectMIFile FROM Project WHERE (ProjectMIType = 'Custom') AND "
                lsSQL = lsSQL & "(ProjectID = '" & Replace(pProjectID, "'", "''") & "');"
                lsFileName = gf_ExecuteQueryScalar(lsSQL, Current.Session("cnGlobal"))
                'if the file name for the custom manual invoice template is left blank, use the template for standard manual invoices
                If lsFileName <> "" Then Return lsFileName
                Return "Manual Invoices\Manual Invoice.rpc"
            End If

            'check if custom invoices are being used otherwise, set the template to standard wherever there is standard invoice
            lsSQL = "SELECT ProjectInvoiceFile FROM Project WHERE (ProjectInvoiceType = 'Custom') AND "
            lsSQL = lsSQL & "(ProjectID = '" & Replace(pProjectID, "'", "''") & "');"
            lsProjectInvoiceFile = gf_ExecuteQueryScalar(lsSQL, Current.Session("cnGlobal"))

            ' A project whose ProjectInvoiceType is Custom and whose file is non-empty returns
            ' that file before the contract type is consulted.
            If lsProjectInvoiceFile <> "" Then Return lsProjectInvoiceFile

            lsSQL = "SELECT ProjectConType FROM Project WHERE ProjectID = '" & Replace(pProjectID, "'", "''") & "';"
            sContractType = gf_ExecuteQueryScalar(lsSQL, Current.Session("cnGlobal"))

            ' An empty contract type returns the plain hourly template. An unknown non-empty type
            ' reaches Case Else and gets the "(acc sum)" hourly template instead.
            If sContractType = "" Then Return "Hourly Invoices\Hourly Invoice.rpc"
            ' Matching uses the upper-cased contract type, so "Retainer" reaches the RETAINER
            ' case. Each case reads a named setting through gf_GetSettings, with a template path
            ' passed beside the key. Several recurring types share the REPORTS_FIXEDINV key.
            Select Case sContractType.ToUpper

                Case "FIXED"
                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")

                Case "HOURLY"
                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HOURLYINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")

                Case "HOURLY NOT TO EXCEED"
                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HNTEINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")

                Case "MARKETING"
                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")

                Case "OVERHEAD"
                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_OVERHEADINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")

                Case "PERCENTAGE"
                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_PERCENTAGEINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                Case "RECURRING"
                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                Case "RECURRING WITH CAP"
                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                Case "RECURRING + EXPENSE"
                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                Case "RETAINER"
                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RNTEINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                Case "COST + FIXED FEE", "COST + PERCENTAGE"
                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_COSTPLUSINV", "Cost Plus Invoices\Cost Plus(by emp title).rpc", False, "")
                Case "RECURRING + HOURLY"
                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RECURRINGPLUSHOURLYINV", "Cost Plus Invoices\Cost Plus(by emp title).rpc", False, "")
                Case Else
                    Return "Hourly Invoices\Hourly Invoice(acc sum).rpc"
            End Select
        Catch ex As Exception
            Return "Hourly Invoices\Hourly Invoice.rpc"
        End Try
    End Function

    ''' <summary>
    ''' Returns the next free number in the form prefix{digits}postfix, or an empty string on any
    ''' exception.
    ''' </summary>
    Private Function ff_funGetNextInvNo(ByVal ProjectID As String) As String
        Dim llUpdateOk As Boolean
        Dim lsNextInvNo As String = String.Empty
        Dim lsLastInvNo As String
        Dim liLoop As Int16
        Dim liNewLen As Integer
        Dim liOrigLen As Integer
        Dim lsPrefix As String
        Dim lsPostFix As String
        Dim lsNum As String
        Dim lsOutInvNo As String
        Dim lsSql As String
        Dim lsNewInvNum As String
        Dim lsOutInvNoNoLeadingZero As String
        Dim GetLastRef As String = String.Empty

        Try
            ' Projects flagged UseCustomInvNum = -1 supply their own prefix, counter and postfix.
            ' Every other project parses Session("LastInvNum").
            Dim daProject As New OleDbDataAdapter("SELECT InvPrefix, InvNum, InvPostFix FROM Project WHERE ProjectID='" & ProjectID.Trim.Replace("'", "''") & "' AND UseCustomInvNum=-1", CType(Session("cnGlobal"), OleDbConnection))
            Dim dtProject As New DataTable("Project")
            daProject.Fill(dtProject)

            If dtProject.Rows.Count > 0 Then
                lsPrefix = dtProject.Rows(0)("InvPrefix").ToString
                lsNum = dtProject.Rows(0)("InvNum").ToString
                lsPostFix = dtProject.Rows(0)("InvPostFix").ToString
            Else
                lsLastInvNo = Session("LastInvNum")
                ' The session value must hold braces around the counter. For "INV-{0098}-A", the
                ' prefix is "INV-", the counter "0098" and the postfix "-A". A value without
                ' braces throws and yields an empty result.
                lsPrefix = lsLastInvNo.Substring(0, lsLastInvNo.IndexOf("{"))
                lsNum = lsLastInvNo.Substring(lsLastInvNo.IndexOf("{") + 1, lsLastInvNo.IndexOf("}") - lsLastInvNo.IndexOf("{") - 1)
                lsPostFix = lsLastInvNo.Substring(lsLastInvNo.IndexOf("}") + 1)
            End If

            ' The original counter length fixes how many digits the padded number should have.
            liOrigLen = lsNum.Length

            Do
                ' The counter is parsed as Int64 and written back as a string, which drops its
                ' zeros: "0098" becomes "99". A non-numeric counter throws.
                lsNum = Convert.ToInt64(lsNum) + 1
                lsOutInvNo = ""
                ' Continuing the example, 4 - 2 gives 2 padding zeros. Once the number outgrows
                ' the original length, liNewLen goes negative, the loop adds nothing, and no
                ' padding is used.
                liNewLen = liOrigLen - lsNum.Length 'Calculate the number of leading zeros Subtract  the number of digits entered from the total number of digits allowed by the sequence
                For liLoop = 0 To liNewLen - 1 'Add leading zeros
                    lsOutInvNo = lsOutInvNo & "0"
                Next
                lsNewInvNum = lsPrefix & lsNum & lsPostFix
                lsOutInvNoNoLeadingZero = lsPrefix & lsOutInvNo & lsNum & lsPostFix
                ' Both spellings, "INV-99-A" and "INV-0099-A", are checked, so a number already
                ' used with or without padding is skipped.
                GetLastRef = gf_ExecuteQueryScalar("SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum ='" & lsNewInvNum.Replace("'", "''") & "' OR TransactionInvNum ='" & lsOutInvNoNoLeadingZero.Replace("'", "''") & "';", Session("cnGlobal"))

                ' An empty lookup means neither spelling exists, so the loop stops with
                ' "INV-{0099}-A". Otherwise it tries 100, and so on.
                If GetLastRef = "" Then
                    llUpdateOk = False
                    lsNextInvNo = lsPrefix & "{" & lsOutInvNo & lsNum & "}" & lsPostFix
                Else
                    llUpdateOk = True
                End If
            Loop While llUpdateOk = True

            ' Only custom-numbered projects save their counter here. It is saved with the zero
            ' padding, so the next call pads to the saved length.
            If dtProject.Rows.Count > 0 Then
                'Update last invoice number field
                lsSql = "UPDATE Project SET InvNum = '" & lsOutInvNo & lsNum & "' WHERE ProjectID = '" & ProjectID.Trim.Replace("'", "''") & "';"
                gf_ExecuteQuery(Session("cnGlobal"), lsSql)
            End If
            dtProject.Dispose()
            daProject.Dispose()

        Catch ex As Exception
            ' Any failure in the lookup, parsing or update returns an empty string, which the
            ' caller must treat as no number available.
            lsNextInvNo = String.Empty
        End Try

        Return lsNextInvNo.Trim
    End Function


#End Region
End Class
