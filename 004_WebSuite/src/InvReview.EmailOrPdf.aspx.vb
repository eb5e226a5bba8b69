Imports System.Web.UI.WebControls

Partial Public Class InvReview
    Inherits BasePage

#Region "Email"

    ''' <summary>
    ''' strOption picks the recipient rule, and pToEmailOrToPDF picks the output ("EMAIL" or "PDF").
    ''' For each checked grid row, the routine reads the cached DataRow. When emailing, it also
    ''' looks up the recipient and builds the email line. It then picks a report template from the
    ''' invoice type, the project contract type and the void checkbox, and passes it to
    ''' gp_PrintReport with a selection formula for that invoice number. In PDF mode only the
    ''' checked row that is also the grid's selected row is handled, and the loop stops after it.
    ''' After the loop, a combined email is sent when gbAttachInvtoSingleEmail was set.
    ''' </summary>
    Private Sub fp_EmailInvoices_OrCreatePDF(ByVal skipEmailFlagCheck As Boolean, Optional ByVal strOption As String = "Client", Optional ByVal pToEmailOrToPDF As String = "EMAIL")
        'strOption decides logic to be used for 'To' Email Selection
        Dim lblnIsVoidinRetainers As Boolean
        Dim lblnIsVoid As Boolean
        Dim lblnVoidCIInv As Boolean
        Dim lrdTemp As IDataReader = Nothing
        Dim llstReportSettings As Hashtable
        Dim larrTransactions() As DataRow
        Dim lintCount As Integer
        Dim lintRecordCount As Integer
        Dim lintSelectedCount As Integer
        Dim Check As Boolean
        Dim lstrClientId As String = ""
        Dim lstrTemplateName As String = ""
        Dim lstrToEmailAddress As String = ""
        Dim lstrEmailFlag As String = ""
        Dim strEmailContent As String = ""
        Dim lstrmessage As String = ""
        Dim lstrWhereClause As String = ""
        Dim lstrWhereClause1 As String = ""
        Dim lstrWhereClause4 As String = ""
        Dim lstrWhereClause5 As String = ""
        Dim lstrWhereClause7 As String = ""
        Dim lstrWhereClause8 As String = ""
        Dim lstrWhereClause9 As String = ""
        Dim lstrWhereClause10 As String = ""
        Dim lstrWhereClause11 As String = ""
        Dim lstrUserIds(0) As String
        Dim lstrPwds(0) As String
        Dim lstrInvNum As String = ""
        Dim lstrInvoiceNum As String = ""
        Dim lstrIsLateFeeInv As String = ""
        Dim lstrIsManualInv As String = ""
        Dim lstrprojectConType As String = ""
        Dim lstrProjectId As String = ""
        Dim lstrInvFile As String = ""
        Dim lstrInvType As String = ""
        Dim lstrTransInvNum As String = ""
        Dim lstrTransTable As String = ""
        Dim lstrPrevTrans As String = ""
        Dim lcnGlobal As OleDbConnection
        Dim lstrSQL As String = ""
        Dim lblnSkipIR As Boolean
        Dim lstrCoName As String
        Dim lstrEmailFileName As String
        Check = False

        ' Between 1 and 10 checked rows are allowed. The limit applies to PDF output as well as
        ' email.
        lintSelectedCount = fp_getGridSelectedItemsCount()
        lcnGlobal = Session.Item("cnGlobal")
        llstReportSettings = New Hashtable

        If lintSelectedCount = 0 Then
            Alert.Show("Please select atleast one invoice record.", "", False, "", Me.Page.Title)
            Exit Sub
        ElseIf lintSelectedCount > 10 Then
            Alert.Show("You can email only 10 invoices at a time.", "", False, "", Me.Page.Title)
            Exit Sub
        End If

        ' The session UniqueKeyInvoice value is reset to 0 at the start of every run.
        Session("UniqueKeyInvoice") = 0

        ' Example: hdnMultipleSelected "3", hdnAttachMultiple "true" and option "Client" set the
        ' single-email flag and store "Client" in gs_EmailstrOption. A count of 1, a value of
        ' "false" or the "No Preview" option clears the flag instead. Integer.Parse and CBool need
        ' these hidden fields to hold a number and a Boolean string, which
        ' fp_resetMultipleInvEmail restores.
        If Integer.Parse(hdnMultipleSelected.Value) > 1 AndAlso CBool(hdnAttachMultiple.Value) AndAlso strOption <> "No Preview" Then
            gbAttachInvtoSingleEmail = True
            gs_EmailstrOption = strOption
        Else
            gbAttachInvtoSingleEmail = False
        End If

        For lintCount = 0 To gridIR.Items.Count - 1
            ' Only checked rows are processed; unchecked rows take the Else branch and continue.
            If CType(gridIR.Items(lintCount).Cells(1).FindControl("chkSelected"), CheckBox).Checked Then
                If pToEmailOrToPDF = "PDF" Then
                    ' In PDF mode, a checked row that is not the grid's SelectedIndex is skipped.
                    If gridIR.SelectedIndex <> lintCount Then Continue For
                End If
                lintRecordCount = gridIR.Items(lintCount).ItemIndex

                ' Grid cell 27 holds the key matched against the Row column of the cached
                ' Session("dtIR") table.
                larrTransactions = CType(Session("dtIR"), DataTable).Select("Row=" & gridIR.Items(lintCount).Cells(27).Text)

                ' The extracted values live in variables declared outside the loop, so they are
                ' replaced only when a matching DataRow is found.
                If Not larrTransactions Is Nothing Then
                    If larrTransactions.Count > 0 Then
                        lstrTransInvNum = larrTransactions(0)("TransactionID") & ""
                        lstrTransTable = larrTransactions(0)("TransactionJointInv") & ""
                        lstrprojectConType = larrTransactions(0)("ProjectConType") & ""
                        ' In HOST mode, a template text containing the [[CIOP]] token marks the
                        ' row as a custom invoice ("CI"), overriding the stored InvType.
                        If Session("Mode") = "HOST" Then
                            If CType(gridIR.Items(lintCount).FindControl("txtInvoiceTemplate"), TextBox).Text.Contains("[[CIOP]]") Then
                                lstrInvType = "CI"
                            Else
                                lstrInvType = larrTransactions(0)("InvType") & ""
                            End If
                        Else
                            lstrInvType = larrTransactions(0)("InvType") & ""
                        End If

                        lstrEmailFlag = larrTransactions(0)("EmailFlag") & ""

                        '   Extract data for Fixed, Hourly...
                        lstrInvNum = larrTransactions(0)("Inv#") & ""
                        lstrIsManualInv = larrTransactions(0)("IsManualInv") & ""
                        lstrIsLateFeeInv = larrTransactions(0)("IsLateFeeInvoice") & ""
                        lstrInvFile = larrTransactions(0)("InvFile") & ""
                        lstrEmailFlag = larrTransactions(0)("EmailFlag") & ""

                    End If
                End If

                If pToEmailOrToPDF = "EMAIL" Then
                    ' With skipEmailFlagCheck False, only rows whose EmailFlag is "-1" are
                    ' emailed. The others jump to NextInvoice and print nothing. The link click
                    ' handlers in this class pass True.
                    If skipEmailFlagCheck = False Then
                        If lstrEmailFlag <> "-1" Then
                            GoTo NextInvoice
                        End If
                    End If
                    'Retrieve ClientID and ProjectId info for this particular Line Number
                    lstrSQL = "SELECT TransactionTable.ClientID,TransactionTable.ProjectID, TransactionTable.TransactionInvNum FROM TransactionTable WHERE TransactionTable.TransactionID='" & Replace(lstrTransInvNum, "'", "''") & "';"
                    lrdTemp = gf_ExecuteReader(lstrSQL, Session.Item("cnGlobal"))
                    lstrToEmailAddress = ""
                    ' When no transaction row is found, the recipient stays empty and the reader
                    ' is closed after the FillToEmail label. The client and project IDs keep
                    ' whatever the previous row set.
                    If lrdTemp.Read Then
                        ' Read errors are swallowed. Finally closes the reader so the variable can
                        ' be reused for the next query.
                        Try
                            lstrClientId = lrdTemp.Item("ClientID") & ""
                            lstrProjectId = lrdTemp.Item("ProjectID") & ""
                            lstrInvoiceNum = lrdTemp.Item("TransactionInvNum") & ""
                        Catch ex As Exception
                        Finally
                            gp_CloseReader(lrdTemp)
                        End Try

                        'Retrieve to EmailAddress 
                        Select Case strOption
                            ' Client and No Preview send to the project's client contact when
                            ' SendInvToContact is non-zero and the contact has a non-empty email.
                            ' Otherwise they fall back to the client's ClientEmail, including when
                            ' the project has no joined contact or the lookup fails. Only the
                            ' query text is chosen here; it runs in the shared read below.
                            Case "Client", "No Preview"
                                lstrSQL = "SELECT SendInvToContact,Project.CliConID,CliConEmail FROM Project INNER JOIN ClientContact "
                                lstrSQL = lstrSQL & "ON Project.CliConID=ClientContact.CliConID WHERE Project.ProjectID='" & Replace(lstrProjectId, "'", "''") & "';"
                                Try
                                    lrdTemp = gf_ExecuteReader(lstrSQL, Session.Item("cnGlobal"))
                                    If lrdTemp.Read Then
                                        ' AndAlso short-circuits, so the string comparison is
                                        ' never made on a DBNull email.
                                        If lrdTemp.Item("SendInvToContact") <> 0 AndAlso Not lrdTemp.Item("CliConEmail") Is DBNull.Value AndAlso lrdTemp.Item("CliConEmail") <> "" Then
                                            lstrSQL = "SELECT CliConEmail AS ClientEmail FROM ClientContact WHERE CliConID='" & Replace(lrdTemp.Item("CliConID") & "", "'", "''") & "'"
                                        Else
                                            lstrSQL = "SELECT ClientEmail FROM Client WHERE ClientID='" & Replace(lstrClientId, "'", "''") & "'"
                                        End If
                                    Else
                                        lstrSQL = "SELECT ClientEmail FROM Client WHERE ClientID='" & Replace(lstrClientId, "'", "''") & "'"
                                    End If
                                Catch ex As Exception
                                    lstrSQL = "SELECT ClientEmail FROM Client WHERE ClientID='" & Replace(lstrClientId, "'", "''") & "'"
                                Finally
                                    gp_CloseReader(lrdTemp)
                                End Try
                            ' Each lookup aliases its email column as ClientEmail, so the shared
                            ' read below can use one column name.
                            Case "Client Manager"
                                lstrSQL = "SELECT Employee.EmpEmail as ClientEmail FROM Employee INNER JOIN Client ON Employee.EmployeeID = Client.EmployeeID"
                                lstrSQL = lstrSQL & " WHERE ClientID='" & Replace(lstrClientId, "'", "''") & "'"
                            Case "Project Manager"
                                lstrSQL = "SELECT Employee.EmpEmail as ClientEmail FROM Employee INNER JOIN Project ON Employee.EmployeeID = Project.EmployeeID"
                                lstrSQL = lstrSQL & " WHERE ProjectID='" & Replace(lstrProjectId, "'", "''") & "'"
                            ' Other leaves the recipient empty and skips the email lookup by
                            ' jumping to FillToEmail.
                            Case "Other"
                                lstrToEmailAddress = ""
                                Check = False
                                GoTo FillToEmail
                            Case "Job Role"
                        End Select

                        ' Runs whichever query the option chose and takes the ClientEmail of the
                        ' first row as the recipient. No row, or any error, leaves the address
                        ' empty.
                        Try
                            lrdTemp = gf_ExecuteReader(lstrSQL, Session.Item("cnGlobal"))
                            If lrdTemp.Read Then
                                lstrToEmailAddress = lrdTemp.Item("ClientEmail") & ""
                            End If
                        Catch ex As Exception
                        Finally
                            gp_CloseReader(lrdTemp)
                        End Try
                    End If
                End If
' Reached by falling through, or from the Other option's jump.
FillToEmail:
                If pToEmailOrToPDF = "EMAIL" Then
                    ' Closes the reader again to cover the path where the transaction lookup found
                    ' no row and the reader was left open.
                    gp_CloseReader(lrdTemp)

                    lstrCoName = Session.Item("gs_CoName")

                    ' Example: recipient R, invoice 1001, company C and project P give "R", two
                    ' tabs, then " Invoice No. 1001 from C for P". In PDF mode this content stays
                    ' an empty string.
                    strEmailContent = lstrToEmailAddress & Microsoft.VisualBasic.ControlChars.Tab + Microsoft.VisualBasic.ControlChars.Tab

                    lstrSQL = "SELECT ProjectName FROM Project WHERE ProjectID='" & Replace(lstrProjectId, "'", "''") & "';"
                    ' The project name comes from a scalar query on the project ID fetched above.
                    ' The Other option still runs that transaction lookup first, so its content
                    ' also names the invoice and project.
                    strEmailContent = strEmailContent & " Invoice No. " & lstrInvoiceNum & " from " & lstrCoName & " for " & gf_ExecuteQueryScalar(lstrSQL, Session.Item("cnGlobal"))
                End If

                ' The No Preview option sets the flag passed as lblnSkipIR to every gp_PrintReport
                ' call.
                If strOption = "No Preview" Then
                    lblnSkipIR = True
                Else
                    lblnSkipIR = False
                End If

                ' A TransactionJointInv of "-1" forces the contract type to JOINT, so the joint
                ' templates are used whatever the project's own type.
                If lstrTransTable = "-1" Then
                    lstrprojectConType = "JOINT"
                End If

                ' A blank invoice type is treated as STANDARD, and the HOST mode marker CI becomes
                ' CUSTOM INVOICES. Any type that matches none of the cases below prints nothing.
                If Trim(UCase(lstrInvType)) = "" Then
                    lstrInvType = "STANDARD"
                End If

                If Trim(UCase(lstrInvType)) = "CI" Then
                    lstrInvType = "CUSTOM INVOICES"
                End If

                'Only want to set the list of reports the first time through
                If llstReportSettings.Count = 0 Then
                    ' Fixed, percentage, recurring and capped recurring invoice keys default to
                    ' the fixed template; the hourly-style keys default to the hourly template.
                    llstReportSettings.Add("ls_REPORTS_FIXEDINV", gf_GetSettings(lcnGlobal, "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_HOURLYINV", gf_GetSettings(lcnGlobal, "REPORTS_HOURLYINV", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_HNTEINV", gf_GetSettings(lcnGlobal, "REPORTS_HNTEINV", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_MARKETINGINV", gf_GetSettings(lcnGlobal, "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_OVERHEADINV", gf_GetSettings(lcnGlobal, "REPORTS_OVERHEADINV", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_PERCENTAGEINV", gf_GetSettings(lcnGlobal, "REPORTS_PERCENTAGEINV", "Fixed Invoices\Fixed Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_RECURRINGINV", gf_GetSettings(lcnGlobal, "REPORTS_RECURRINGINV", "Fixed Invoices\Fixed Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_RNTEINV", gf_GetSettings(lcnGlobal, "REPORTS_RNTEINV", "Fixed Invoices\Fixed Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_MANUALINV", gf_GetSettings(lcnGlobal, "REPORTS_MANUALINV", "Manual Invoices\Manual Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_JOINTINV", gf_GetSettings(lcnGlobal, "REPORTS_JOINTINV", "Joint Invoices\Joint Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_COSTPLUSINV", gf_GetSettings(lcnGlobal, "REPORTS_COSTPLUSINV", "Cost Plus Invoices\Cost Plus(by emp title).rpc", False, ""))

                    llstReportSettings.Add("ls_REPORTS_FIXEDST", gf_GetSettings(lcnGlobal, "REPORTS_FIXEDST", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_HOURLYST", gf_GetSettings(lcnGlobal, "REPORTS_HOURLYST", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_HNTEST", gf_GetSettings(lcnGlobal, "REPORTS_HNTEST", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_MARKETINGST", gf_GetSettings(lcnGlobal, "REPORTS_MARKETINGST", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_OVERHEADST", gf_GetSettings(lcnGlobal, "REPORTS_OVERHEADST", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_PERCENTAGEST", gf_GetSettings(lcnGlobal, "REPORTS_PERCENTAGEST", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_RECURRINGST", gf_GetSettings(lcnGlobal, "REPORTS_RECURRINGST", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_RNTEST", gf_GetSettings(lcnGlobal, "REPORTS_RNTEST", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
                    llstReportSettings.Add("ls_REPORTS_MANUALST", gf_GetSettings(lcnGlobal, "REPORTS_MANUALST", "Billing\Statement(by project).rpt", False, ""))

                    llstReportSettings.Add("ls_REPORTS_RETAINERINVOICE", gf_GetSettings(lcnGlobal, "REPORTS_RETAINERINVOICE", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
                End If

                ' Three invoice types are handled. STANDARD uses configured templates per contract
                ' type, CUSTOM uses the row's own InvFile, and CUSTOM INVOICES uses the grid's
                ' template text.
                Select Case UCase(lstrInvType)

                    Case "STANDARD"

                        ' The void checkbox sends the report to TransactionArchive with a fixed
                        ' void template, instead of TransactionTable with the configured template.
                        If CType(gridIR.Items(lintCount).FindControl("chkIsVoid"), CheckBox).Checked = True Then
                            lblnIsVoidinRetainers = True
                        Else
                            lblnIsVoidinRetainers = False
                        End If

                        ' Each contract type maps to a settings key. The non-void formula filters
                        ' TransactionTable by invoice number and a null PayID.
                        Select Case lstrprojectConType.ToUpper()
                            Case "JOINT"
                                If Not lblnIsVoidinRetainers Then
                                    ' Example: invoice 1001 gives
                                    ' {TransactionTable.TransactionInvNum} = '1001' AND
                                    ' (isNull({TransactionTable.PayID})).
                                    lstrWhereClause5 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\" & llstReportSettings.Item("ls_REPORTS_JOINTINV"), lstrWhereClause5, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    ' Void joint invoices ignore the configured key and always use
                                    ' Joint Void Invoice.rpc from the Joint Invoices folder.
                                    lstrWhereClause5 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Joint Invoices\Joint Void Invoice.rpc", lstrWhereClause5, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If
                            ' Hourly uses REPORTS_HOURLYINV. The hourly void template here is
                            ' shared by the hourly, not-to-exceed, marketing, overhead,
                            ' percentage, recurring and capped recurring types.
                            Case "HOURLY"
                                If Not lblnIsVoidinRetainers Then
                                    lstrWhereClause1 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\" & llstReportSettings.Item("ls_REPORTS_HOURLYINV"), lstrWhereClause1, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause1 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc", lstrWhereClause1, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If

                            ' Hourly not-to-exceed reads REPORTS_HNTEINV, whose default is the
                            ' same hourly template.
                            Case "HOURLY NOT TO EXCEED"
                                If Not lblnIsVoidinRetainers Then
                                    lstrWhereClause4 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\" & llstReportSettings.Item("ls_REPORTS_HNTEINV"), lstrWhereClause4, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause4 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc", lstrWhereClause4, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If

                            ' Marketing reads REPORTS_MARKETINGINV, which also defaults to the
                            ' hourly template.
                            Case "MARKETING"
                                If Not lblnIsVoidinRetainers Then
                                    lstrWhereClause10 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\" & llstReportSettings.Item("ls_REPORTS_MARKETINGINV"), lstrWhereClause10, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause10 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc", lstrWhereClause10, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If

                            ' Overhead reads REPORTS_OVERHEADINV with the hourly default.
                            Case "OVERHEAD"
                                If Not lblnIsVoidinRetainers Then
                                    lstrWhereClause7 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\" & llstReportSettings.Item("ls_REPORTS_OVERHEADINV"), lstrWhereClause7, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause7 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc", lstrWhereClause7, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If

                            ' Percentage reads REPORTS_PERCENTAGEINV, whose default is the fixed
                            ' template. A voided percentage invoice uses the hourly void template.
                            Case "PERCENTAGE"
                                If Not lblnIsVoidinRetainers Then
                                    lstrWhereClause8 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\" & llstReportSettings.Item("ls_REPORTS_PERCENTAGEINV"), lstrWhereClause8, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause8 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc", lstrWhereClause8, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If

                            ' Recurring reads REPORTS_RECURRINGINV, with the fixed default for
                            ' live invoices and the hourly void template for voided ones.
                            Case "RECURRING"
                                If Not lblnIsVoidinRetainers Then
                                    lstrWhereClause9 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\" & llstReportSettings.Item("ls_REPORTS_RECURRINGINV"), lstrWhereClause9, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause9 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc", lstrWhereClause9, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If

                            ' Capped recurring reads the REPORTS_RNTEINV key, which defaults to
                            ' the fixed template.
                            Case "RECURRING WITH CAP"
                                If Not lblnIsVoidinRetainers Then
                                    lstrWhereClause11 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\" & llstReportSettings.Item("ls_REPORTS_RNTEINV"), lstrWhereClause11, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause11 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc", lstrWhereClause11, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If

                            ' Both cost-plus contract types share REPORTS_COSTPLUSINV and the
                            ' cost-plus void template.
                            Case "COST + PERCENTAGE", "COST + FIXED FEE"
                                If Not lblnIsVoidinRetainers Then
                                    lstrWhereClause1 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\" & llstReportSettings.Item("ls_REPORTS_COSTPLUSINV"), lstrWhereClause1, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause1 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Cost Plus Invoices\Cost Plus Void Invoice.rpc", lstrWhereClause1, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If


                            ' Any other contract type, including an empty one, falls back to
                            ' REPORTS_FIXEDINV and the fixed void template.
                            Case Else
                                If Not lblnIsVoidinRetainers Then
                                    lstrWhereClause = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\" & llstReportSettings.Item("ls_REPORTS_FIXEDINV"), lstrWhereClause, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Fixed Invoices\Fixed Void Invoice.rpc", lstrWhereClause, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If
                        End Select

                    ' A CUSTOM invoice that is not void prints from the file named in the row's
                    ' InvFile, under InvoicesPath. A voided one uses manual-invoice void templates
                    ' when IsManualInv is "-1", and otherwise the contract-type void templates
                    ' used for STANDARD.
                    Case "CUSTOM"
                        If CType(gridIR.Items(lintCount).FindControl("chkIsVoid"), CheckBox).Checked = True Then
                            lblnIsVoid = True
                        Else
                            lblnIsVoid = False
                        End If
                        If Not lblnIsVoid Then
                            ' Trim drops surrounding spaces from the stored file name before it is
                            ' joined to the path.
                            lstrTemplateName = Trim(lstrInvFile)
                            lstrmessage = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                        "(isNull({TransactionTable.PayID}))"
                            gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\" & Trim(lstrTemplateName), lstrmessage, 0,
                                           lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")

                        Else
                            'void invoices
                            If lstrIsManualInv = "-1" Then
                                lstrWhereClause = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                       "(isNull({TransactionArchive.PayID}))"

                                ' Only an IsLateFeeInvoice of exactly "0" picks the manual void
                                ' template. Any other value, including an empty one, picks the
                                ' finance charge void template.
                                If lstrIsLateFeeInv = "0" Then
                                    lstrEmailFileName = "Manual Invoices\Manual Void Invoice.rpc"
                                Else
                                    lstrEmailFileName = "Manual Invoices\Finance Charge Void Invoice.rpc"
                                End If
                                gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\" & lstrEmailFileName, lstrWhereClause, 0,
                                               lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")

                            Else

                                ' Uses the same contract-type mapping as the STANDARD void
                                ' branches, always against TransactionArchive.
                                Select Case lstrprojectConType.ToUpper()
                                    Case "JOINT"
                                        lstrWhereClause5 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                            "(isNull({TransactionArchive.PayID}))"
                                        gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Joint Invoices\Joint Void Invoice.rpc", lstrWhereClause5, 0,
                                                       lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                    Case "HOURLY"
                                        lstrWhereClause1 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                        "(isNull({TransactionArchive.PayID}))"
                                        gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc", lstrWhereClause1, 0,
                                                       lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                    Case "HOURLY NOT TO EXCEED"
                                        lstrWhereClause4 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                        "(isNull({TransactionArchive.PayID}))"
                                        gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc", lstrWhereClause4, 0,
                                                       lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                    Case "MARKETING"
                                        lstrWhereClause10 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                        "(isNull({TransactionArchive.PayID}))"
                                        gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc", lstrWhereClause10, 0,
                                                       lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                    Case "OVERHEAD"
                                        lstrWhereClause7 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                        "(isNull({TransactionArchive.PayID}))"
                                        gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc", lstrWhereClause7, 0,
                                                       lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                    Case "PERCENTAGE"
                                        lstrWhereClause8 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                        "(isNull({TransactionArchive.PayID}))"
                                        gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc", lstrWhereClause8, 0,
                                                       lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                    Case "RECURRING"
                                        lstrWhereClause9 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                        "(isNull({TransactionArchive.PayID}))"
                                        gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc", lstrWhereClause9, 0,
                                                       lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                    Case "RECURRING WITH CAP"
                                        lstrWhereClause11 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                        "(isNull({TransactionArchive.PayID}))"
                                        gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc", lstrWhereClause11, 0,
                                                       lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                    Case "COST + PERCENTAGE", "COST + FIXED FEE"
                                        lstrWhereClause1 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                        "(isNull({TransactionArchive.PayID}))"
                                        gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Cost Plus Invoices\Cost Plus Void Invoice.rpc", lstrWhereClause1, 0,
                                                       lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                    Case Else
                                        lstrWhereClause = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                        "(isNull({TransactionArchive.PayID}))"
                                        gp_PrintReport(pToEmailOrToPDF, Session.Item("InvoicesPath") & "\Fixed Invoices\Fixed Void Invoice.rpc", lstrWhereClause, 0,
                                                       lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End Select

                            End If
                        End If

                    ' CUSTOM INVOICES comes only from the HOST mode [[CIOP]] check. Every contract
                    ' type prints the same template file, and the branches differ only in whether
                    ' the formula targets TransactionTable or TransactionArchive.
                    Case "CUSTOM INVOICES"
                        If CType(gridIR.Items(lintCount).FindControl("chkIsVoid"), CheckBox).Checked = True Then
                            lblnVoidCIInv = True
                        Else
                            lblnVoidCIInv = False
                        End If

                        'Replace the [[CIOP]] text by the path of this database's own custom invoice templates
                        lstrEmailFileName = CType(gridIR.Items(lintCount).FindControl("txtInvoiceTemplate"), TextBox).Text.Replace("[[CIOP]]", Session.Item("gs_CustomInvoicesPath") & "\" & "Custom Invoices\" & Session.Item("DBID"))

                        ' Example: template text "[[CIOP]]\Inv.rpc", with custom invoice path R
                        ' and DBID 7, becomes "R\Custom Invoices\7\Inv.rpc". It is passed as the
                        ' full report path, without InvoicesPath in front.
                        Select Case lstrprojectConType.ToUpper()
                            Case "JOINT"
                                ' The void state picks the table: TransactionArchive for voided
                                ' rows, TransactionTable otherwise.
                                If Not lblnVoidCIInv Then
                                    lstrWhereClause5 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause5, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause5 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause5, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If
                            Case "HOURLY"
                                If Not lblnVoidCIInv Then
                                    lstrWhereClause1 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause1, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause1 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause1, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If
                            Case "HOURLY NOT TO EXCEED"
                                If Not lblnVoidCIInv Then
                                    lstrWhereClause4 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause4, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause4 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause4, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If
                            Case "MARKETING"
                                If Not lblnVoidCIInv Then
                                    lstrWhereClause10 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause10, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause10 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause10, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If
                            Case "OVERHEAD"
                                If Not lblnVoidCIInv Then
                                    lstrWhereClause7 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause7, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause7 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause7, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If
                            Case "PERCENTAGE"
                                If Not lblnVoidCIInv Then
                                    lstrWhereClause8 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause8, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause8 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause8, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If
                            Case "RECURRING"
                                If Not lblnVoidCIInv Then
                                    lstrWhereClause9 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause9, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause9 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause9, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If
                            Case "RECURRING WITH CAP"
                                If Not lblnVoidCIInv Then
                                    lstrWhereClause11 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause11, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause11 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause11, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If
                            Case "COST + PERCENTAGE", "COST + FIXED FEE"
                                If Not lblnVoidCIInv Then
                                    lstrWhereClause1 = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause1, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause1 = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause1, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If
                            Case Else
                                If Not lblnVoidCIInv Then
                                    lstrWhereClause = "{TransactionTable.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionTable.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                Else
                                    lstrWhereClause = "{TransactionArchive.TransactionInvNum} = '" & lstrInvNum & "' AND " &
                                                "(isNull({TransactionArchive.PayID}))"
                                    gp_PrintReport(pToEmailOrToPDF, lstrEmailFileName, lstrWhereClause, 0,
                                                   lstrUserIds, lstrPwds, strEmailContent, False, "", False, Nothing, lblnSkipIR, False, "", lstrInvNum, "")
                                End If
                        End Select

                End Select
' Reached after printing, or from the EmailFlag skip.
NextInvoice:

                ' PDF mode stops after the first row it handles.
                If pToEmailOrToPDF = "PDF" Then Exit For
            Else

                Continue For
            End If
        Next

        ' gbAttachInvtoSingleEmail was set from the hidden fields at the start of this call. When
        ' it is set, gp_PrintReportNET_MultiInv is called once, after every row has been handled.
        If gbAttachInvtoSingleEmail AndAlso strOption <> "No Preview" Then
            gp_PrintReportNET_MultiInv()
        End If

    End Sub

#End Region


End Class
