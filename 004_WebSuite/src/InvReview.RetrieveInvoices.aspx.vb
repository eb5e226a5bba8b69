Imports System.Data.OleDb
Imports System.IO.File
Imports System.Web.Configuration
Imports System.Web.UI.WebControls
Imports System.Web.HttpUtility
Imports System.Web.UI
Imports BQTimeLock2015Netx64
Imports BQTimeLock2015Netx64.mdlGVariables
Imports WebSuite.mdlGProc
Imports WebSuite.mdlGDataAccess
Imports BQTimeLock2015Netx64.mdlGExchange
Imports System.Text
Partial Public Class InvReview
    Inherits BasePage
    ''' <summary>
    ''' Builds the invoice review list. It turns the filter controls and one-shot session flags into
    ''' a WHERE fragment, counts the matching invoice numbers, then reads one aggregated row per
    ''' invoice into the session table "dtIR" and binds it to gridIR. Passing lb_RetriveVoid as True
    ''' forces an extra pass over TransactionArchive even when the show-void box is clear. Archive
    ''' passes reuse the same SQL with the table name swapped by text replace.
    ''' </summary>
    Private Sub fp_RetrieveInvoices(Optional ByVal lb_RetriveVoid As Boolean = False)
        Dim ls_DBName As String
        Dim ls_Whereclause As String = String.Empty
        Dim ls_ExecSQL As String = ""
        Dim lo_SelectCommand As OleDbDataAdapter
        Dim lo_DataSet As DataSet
        Dim lrow_record As DataRow
        Dim lo_Reader As IDataReader = Nothing
        Dim joint As IDataReader
        Dim li_Row As Integer = 0
        Dim li_RowNo As Integer
        Dim lb_Void As Boolean = False
        Dim lb_VoidInvsOnly As Boolean = False

        Try
            ' These are cleared before any query runs. That way a failed or empty retrieval cannot
            ' leave the contract type or transaction id of an earlier selection in the session.
            lnkMemorize.Visible = False
            Session("IR_ContractType") = Nothing
            Session("IR_TransID") = Nothing


            ' ls_DBName is spliced into every table-qualified column below. On an archive pass it
            ' becomes TransactionArchive, and the SQL already built is rewritten by a text
            ' replace.
            ls_DBName = "TransactionTable"
            ' A True value from the caller wins; otherwise the checkbox decides. Only a True value
            ' here leads to the archive pass at the end of the read loop.
            If lb_RetriveVoid = False Then
                lb_RetriveVoid = chkShowVoidInvoices.Checked
            End If
            If lb_VoidInvsOnly = False Then
                lb_VoidInvsOnly = chkVoidInvoicesOnly.Checked
            End If

            ' A print condition is added only when exactly one of the two boxes is checked: 'Y'
            ' for unprinted, 'B' for printed. With both checked or both clear, no print condition
            ' is added.
            If (chkUnprinted.Checked = True And chkPrinted.Checked = False) Then
                ls_Whereclause = "(" + ls_DBName + ".TransactionInvSendBillFlag = 'Y') "
            End If
            If (chkUnprinted.Checked = False And chkPrinted.Checked = True) Then
                ls_Whereclause = "(" + ls_DBName + ".TransactionInvSendBillFlag = 'B') "
            End If

            ' The builder is recreated for each filter group, so ids from an earlier group never
            ' leak into the next IN list.
            Dim sb As System.Text.StringBuilder

            'Project Manager Grid
            If chkPM.Checked = True AndAlso getEmplyeeIds IsNot Nothing Then
                sb = New System.Text.StringBuilder

                ' Each entry is expected as "id|.description", and only the text before "|." is
                ' quoted. Entries without the marker are skipped. If no entry is well formed, no
                ' employee condition is added at all.
                For li_Row = 0 To getEmplyeeIds.Length - 1
                    Dim id As String
                    id = getEmplyeeIds(li_Row).ToString
                    If id.Length > 0 AndAlso id.IndexOf("|.") <> -1 Then
                        sb.Append("'" + ff_SqlText(id.Substring(0, id.IndexOf("|."))) + "',")
                    End If
                Next

                Dim empIdsStr As String = sb.ToString
                ' Example: entries "E1|.x" and "E2|.y" give "'E1','E2',". After the cut below this
                ' yields "(Project.EmployeeID IN ( 'E1','E2')) ".
                If empIdsStr.Length > 0 Then
                    '*** Add a conjunction if required
                    If ls_Whereclause <> "" Then
                        ls_Whereclause &= " AND "
                    End If
                    ls_Whereclause &= "(Project.EmployeeID IN ( "

                    ls_Whereclause &= empIdsStr

                    ' Dropping the last character removes the trailing comma. The builder text
                    ' always ends with a comma when it is non-empty, and the ids are the last text
                    ' appended before this cut.
                    ls_Whereclause = ls_Whereclause.Substring(0, ls_Whereclause.Length - 1)
                    ls_Whereclause &= ")) "
                End If
            End If
            ' Same pattern as the project manager filter, matched against Project.ProjectID. Every
            ' kept entry includes its quotes, so the Trim in the length test never turns a kept
            ' entry into an empty list.
            If Not getProjectIds Is Nothing Then
                If chkProj.Checked = True Then

                    sb = New System.Text.StringBuilder
                    If Not getProjectIds Is Nothing Then

                        For li_Row = 0 To getProjectIds.Length - 1
                            Dim id As String
                            id = getProjectIds(li_Row).ToString
                            If id.Length > 0 AndAlso id.IndexOf("|.") <> -1 Then
                                sb.Append("'" + ff_SqlText(id.Substring(0, id.IndexOf("|."))) + "',")
                            End If
                        Next
                        Dim projectIdsStr As String
                        projectIdsStr = sb.ToString
                        '*** Add a conjunction if required
                        If projectIdsStr.Trim.Length > 0 Then
                            If ls_Whereclause <> "" Then
                                ls_Whereclause &= " AND "
                            End If

                            ls_Whereclause &= "(Project.ProjectID IN ("

                            ls_Whereclause &= projectIdsStr

                            ls_Whereclause = ls_Whereclause.Substring(0, ls_Whereclause.Length - 1)
                            ls_Whereclause &= ")) "
                        End If
                    End If

                End If
            End If

            ' Project groups come from the selected lbPG items rather than a stored id array. A
            ' group matches through a subquery on ProjectGroupDetail, so a project qualifies when
            ' it belongs to any selected group.
            If chkPG.Checked = True Then
                sb = New System.Text.StringBuilder

                For li_Row = 0 To lbPG.Items.Count - 1

                    If lbPG.Items(li_Row).Selected Then
                        Dim id As String
                        id = lbPG.Items(li_Row).Text

                        ' Each selected item's text must contain "|. " (with a space). Otherwise
                        ' IndexOf returns -1, Substring throws ArgumentOutOfRangeException, and
                        ' the outer Catch reports it and ends the retrieval.
                        sb.Append("'" + ff_SqlText(id.Substring(0, id.IndexOf("|. "))) + "',")


                    End If

                Next

                Dim pgIdsStr As String = sb.ToString

                '*** Add a conjunction if required
                If pgIdsStr.Length > 0 Then
                    If ls_Whereclause <> "" Then
                        ls_Whereclause &= " AND "
                    End If

                    ' Example: groups G1 and G2 selected give " (Project.ProjectID IN (SELECT
                    ' ProjectGroupDetail.ProjectID FROM ProjectGroupDetail  WHERE
                    ' ProjectGroupDetail.PGID  IN ('G1','G2'))) ". The three closing parentheses
                    ' close the IN list, the subquery and the outer group.
                    ls_Whereclause &= " (Project.ProjectID IN (SELECT ProjectGroupDetail.ProjectID FROM ProjectGroupDetail "

                    ls_Whereclause &= " WHERE ProjectGroupDetail.PGID "
                    ls_Whereclause &= " IN ("
                    ls_Whereclause &= pgIdsStr

                    ls_Whereclause = ls_Whereclause.Substring(0, ls_Whereclause.Length - 1)
                    ls_Whereclause &= "))) "

                End If
            End If

            ' The client filter mirrors the project filter, matching Project.ClientID directly
            ' against the ids taken from getClientIds.
            If getClientIds IsNot Nothing Then
                If chkClient.Checked = True Then
                    If Not getClientIds Is Nothing Then
                        sb = New System.Text.StringBuilder
                        For li_Row = 0 To getClientIds.Length - 1
                            Dim id As String
                            id = getClientIds(li_Row).ToString
                            If id.Length > 0 AndAlso id.IndexOf("|.") <> -1 Then
                                sb.Append("'" + ff_SqlText(id.Substring(0, id.IndexOf("|."))) + "',")
                            End If
                        Next
                        Dim clientIdsStr As String
                        clientIdsStr = sb.ToString
                        '*** Add a conjunction if required
                        If clientIdsStr.Length > 0 Then
                            If ls_Whereclause <> "" Then
                                ls_Whereclause &= " AND "
                            End If

                            ls_Whereclause &= "(Project.ClientID IN ("

                            ls_Whereclause &= clientIdsStr

                            ls_Whereclause = ls_Whereclause.Substring(0, ls_Whereclause.Length - 1)

                            ls_Whereclause &= ")) "
                        End If

                    End If
                End If
            End If
            ' Client groups work like project groups, resolving client ids through a subquery on
            ' ClientGroupDetail. Only selected items containing "|." are considered.
            If chkCG.Checked = True Then
                sb = New System.Text.StringBuilder

                For li_Row = 0 To lbCG.Items.Count - 1

                    If lbCG.Items(li_Row).Selected Then
                        Dim id As String
                        id = lbCG.Items(li_Row).Text
                        If id.Length > 0 AndAlso id.IndexOf("|.") <> -1 Then
                            sb.Append("'" + ff_SqlText(id.Substring(0, id.IndexOf("|. "))) + "',")
                        End If


                    End If


                Next

                Dim cgIdsStr As String = sb.ToString


                '*** Add a conjunction if required
                If cgIdsStr.Length > 0 Then
                    If ls_Whereclause <> "" Then
                        ls_Whereclause &= " AND "
                    End If

                    ls_Whereclause &= " (Project.ClientID IN (SELECT ClientGroupDetail.ClientID FROM ClientGroupDetail "

                    ls_Whereclause &= " WHERE ClientGroupDetail.CGID "
                    ls_Whereclause &= " IN ("
                    ls_Whereclause &= cgIdsStr
                    ls_Whereclause = ls_Whereclause.Substring(0, ls_Whereclause.Length - 1)
                    ls_Whereclause &= "))) "

                End If
            End If

            Dim ldt_DateFrom As String
            Dim ldt_DateTo As String

            ' The range covers whole days. The start gets 00:00:00 and the end 23:59:59, so
            ' invoices dated at any time on the end day are included.
            If chkDated.Checked = True Then

                'date filter
                ldt_DateFrom = txtDateFrom.Text
                ldt_DateTo = txtDateTo.Text

                '*** Add a conjunction if required
                If ls_Whereclause <> "" Then
                    ls_Whereclause &= " AND "
                End If

                ls_Whereclause &= "(" & ls_DBName & ".InvoiceDate "
                ' SQL Server gets quoted date literals, and any other provider gets #-delimited
                ' ones. The second argument to ff_SqlDate picks between doubling quotes and
                ' rejecting '#'.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_Whereclause &= "BETWEEN '" & ff_SqlDate(MakeUSDATE(ldt_DateFrom, False), False)
                    ls_Whereclause &= " 00:00:00' AND '" & ff_SqlDate(MakeUSDATE(ldt_DateTo, False), False) & " 23:59:59') "
                Else
                    ls_Whereclause &= "BETWEEN #" & ff_SqlDate(MakeUSDATE(ldt_DateFrom, False), True)
                    ls_Whereclause &= " 00:00:00# AND #" & ff_SqlDate(MakeUSDATE(ldt_DateTo, False), True) & " 23:59:59#) "

                End If

            End If

            ' Invoice numbers come from three sources in priority order. First a one-shot number
            ' stored in the session by the submitted-invoice view, then text typed in txtInvNo,
            ' then the selected lbInvNo entries. Typed text containing "Selected" is treated as a
            ' label rather than a number and falls through to the list.
            If chkInv.Checked = True Then
                If Session("ShowSubmitted") = True Then
                    ' When ShowSubmitted is set but no number is stored, no invoice filter is
                    ' added, because the other two branches are skipped. A stored number is
                    ' consumed here, so it filters only this retrieval.
                    If Session("ShowSubmittedInvNum") <> "" Then
                        If ls_Whereclause <> "" Then
                            ls_Whereclause &= " AND "
                        End If
                        ls_Whereclause += "(" + ls_DBName + ".TransactionInvNum = '" & ff_SqlText(CStr(Session("ShowSubmittedInvNum"))) & "') "
                        Session("ShowSubmittedInvNum") = ""
                    End If
                ElseIf txtInvNo.Text <> "" AndAlso txtInvNo.Text.Contains("Selected") = False Then
                    If ls_Whereclause <> "" Then
                        ls_Whereclause &= " AND "
                    End If
                    ' Single quotes are doubled inline, as ff_SqlText does, for an exact match on
                    ' one typed invoice number.
                    ls_Whereclause &= "(" & ls_DBName & ".TransactionInvNum = '" & txtInvNo.Text.Replace("'", "''") & "') "
                Else
                    sb = New System.Text.StringBuilder

                    For li_Row = 0 To lbInvNo.Items.Count - 1
                        If lbInvNo.Items(li_Row).Selected Then


                            Dim ls_InvoiceNumber As String
                            ls_InvoiceNumber = lbInvNo.Items(li_Row).Text
                            If ls_InvoiceNumber.Length > 0 Then
                                sb.Append("'" + ff_SqlText(ls_InvoiceNumber) + "',")
                            End If

                        End If ' selected
                    Next
                    ' The selection is cleared after reading, so the next retrieval only uses
                    ' these picks if the user selects them again.
                    lbInvNo.ClearSelection()

                    Dim invIdsStr As String = sb.ToString
                    '*** Add a conjunction if required
                    If invIdsStr.Length > 0 Then
                        If ls_Whereclause <> "" Then
                            ls_Whereclause &= " AND "
                        End If

                        ls_Whereclause &= "(" + ls_DBName + ".TransactionInvNum IN ("

                        ls_Whereclause &= invIdsStr

                        ls_Whereclause = ls_Whereclause.Substring(0, ls_Whereclause.Length - 1)
                        ls_Whereclause &= "))"
                    End If
                End If
            End If

            ' A draft condition is always appended, and so is the late-fee condition below. From
            ' here on ls_Whereclause is never empty, so each later "<> """ test adds AND.
            If chkDraftInv.Checked = True Then
                ' Late-fee creation is disabled while viewing drafts and otherwise follows the
                ' session permission. IsDraftInvs records the current mode in the session.
                lnkCalLateFee.Enabled = False
                Session("IsDraftInvs") = True
                If ls_Whereclause <> "" Then
                    ls_Whereclause &= " AND "
                End If

                ' -1 is the stored true value. Non-draft mode also accepts NULL, so rows that were
                ' never flagged count as final invoices.
                ls_Whereclause &= "(" & ls_DBName & ".IsDraft = -1 ) "
            Else
                lnkCalLateFee.Enabled = Session("AllowCreateLateFeeInvoices_IR")
                Session("IsDraftInvs") = False
                If ls_Whereclause <> "" Then
                    ls_Whereclause &= " AND "
                End If

                ls_Whereclause &= "(" & ls_DBName & ".IsDraft = 0 OR " & ls_DBName & ".IsDraft Is Null) "
            End If

            ' Late-fee invoices and ordinary invoices are never mixed. When checked, only
            ' IsLateFeeInvoice = -1 is shown; when clear, only 0 or NULL. The table name here is
            ' literal text and is renamed by the replace on archive passes.
            If chkShowLateFeeInv.Checked = True Then
                If ls_Whereclause <> "" Then
                    ls_Whereclause &= " AND "
                End If

                ls_Whereclause &= "(TransactionTable.IsLateFeeInvoice = -1 ) "
            Else
                If ls_Whereclause <> "" Then
                    ls_Whereclause &= " AND "
                End If

                ls_Whereclause &= "(TransactionTable.IsLateFeeInvoice = 0 OR TransactionTable.IsLateFeeInvoice Is Null) "
            End If


            ' In the submitted-invoice view, non-supervisors get the SQL fragment stored in
            ' Session("ApprovedBy") appended unchanged, and the list can be narrowed to one
            ' submitter. Both flags are reset at the end, so this filter applies to a single
            ' retrieval.
            If Session("ShowSubmitted") = True Then

                If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                    If ls_Whereclause <> "" Then
                        ls_Whereclause &= " AND "
                    End If

                    ls_Whereclause += Session("ApprovedBy")
                End If
                If Session("ShowSubmittedEmpID").ToString.Length > 0 Then
                    If ls_Whereclause <> "" Then
                        ls_Whereclause &= " AND "
                    End If

                    ls_Whereclause &= " (TransactionTable.SubmittedBy = '" & ff_SqlText(CStr(Session("ShowSubmittedEmpID"))) & "') "
                End If
                Session("ShowSubmittedEmpID") = ""
                Session("ShowSubmitted") = False
            End If


            ' The first query only counts distinct invoice numbers, to decide whether to warn
            ' about truncation. With no optional filters it reads "WHERE
            ' ((TransactionTable.IsDraft = 0 OR TransactionTable.IsDraft Is Null)  AND
            ' (TransactionTable.IsLateFeeInvoice = 0 OR TransactionTable.IsLateFeeInvoice Is Null)
            ' AND (TransactionTable.TransactionInvNum)<>'0') GROUP BY ...".
            ls_ExecSQL = "SELECT " & ls_DBName & ".TransactionInvNum "

            ls_ExecSQL &= "FROM Project INNER JOIN (Payment RIGHT JOIN " & ls_DBName & " ON Payment.PayID = " & ls_DBName & ".PayID) "
            ls_ExecSQL &= "ON Project.ProjectID = " & ls_DBName & ".ProjectID "
            ' The "(" opened here is closed by the ")" after <>'0' below. It groups the whole user
            ' filter with the invoice-number test, ahead of the optional employee restriction.
            ls_ExecSQL &= "WHERE (" & ls_Whereclause & " "


            If ls_Whereclause <> "" Then
                ls_ExecSQL &= " AND "
            End If
            ' Without the all-employees permission, only invoices on projects whose EmployeeID
            ' equals the current user are counted. Invoice number '0' is excluded in both cases.
            If Session("AllowRUDAllEmpData_IR") = False Then
                ls_ExecSQL &= "(" & ls_DBName & ".TransactionInvNum)<>'0') AND (Project.EmployeeID ='" & ff_SqlText(CStr(Session("gs_Userid"))) & "') "
            Else
                ls_ExecSQL += "(" & ls_DBName & ".TransactionInvNum)<>'0') "
            End If
            ls_ExecSQL &= "GROUP BY " & ls_DBName & ".TransactionInvNum "
            ls_ExecSQL &= "ORDER BY " & ls_DBName & ".TransactionInvNum DESC; "

            lo_SelectCommand = New OleDbDataAdapter(ls_ExecSQL, Session("gs_Connectstring").ToString)
            lo_DataSet = New DataSet
            ' maxRecords of 5001 caps how many rows are loaded. Only whether the count passes 2000
            ' matters, so the exact total is never needed.
            lo_SelectCommand.Fill(lo_DataSet, 0, 5001, "Temp")
            lo_SelectCommand.Dispose()
            lo_SelectCommand = Nothing

            fi_Rows = lo_DataSet.Tables("Temp").Rows.Count

            ' Above 2000 invoices, a modal alert is registered as a client script block. fi_Rows
            ' is capped at 2000, the same limit the read loop applies.
            If fi_Rows > 2000 Then
                Dim lnotice As String
                lnotice = "There are over ten thousand invoices. " + Session("gs_MyProductName") + " will display the "
                lnotice &= "first 2000. Please use filters to narrow down your query results."
                fi_Rows = 2000
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Invoice Review','" & lnotice & "'); </script>")
            End If
            ' The second query returns one row per invoice number. Sum totals amounts, taxes and
            ' payments across the invoice's lines, while Min and Max pick one representative value
            ' for each descriptive field.
            ls_ExecSQL = "SELECT " & ls_DBName & ".TransactionInvNum, Min(" & ls_DBName & ".InvoiceDate) AS cTransactionDate, "
            ls_ExecSQL &= "Max(" & ls_DBName & ".ApprovalStatus) AS cApprovalStatus,"
            ls_ExecSQL &= "Max(" & ls_DBName & ".SubmittedBy) AS cSubmittedBy,"
            ls_ExecSQL &= "Max(" & ls_DBName & ".ApprovedBy) AS cApprovedBy,  "
            ls_ExecSQL &= "Max(" & ls_DBName & ".LastPrintedOn) AS cLastPrintedOn, "
            ls_ExecSQL &= "Max(" & ls_DBName & ".LastEmailedOn) AS cLastEmailedOn, "
            ls_ExecSQL &= "Max(" & ls_DBName & ".ReferenceNum) AS cReferenceNum, "
            ls_ExecSQL &= "Max(" & ls_DBName & ".RFNumber) AS cRFNumber, "
            ls_ExecSQL &= "Max(" & ls_DBName & ".ProjectID) AS cProjectID, Max(Project.ProjectName) AS "
            ' On SQL Server, TransactionID and ClassID are converted to VARCHAR(40) before Max.
            ' Other providers take Max of the column as stored.
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                ls_ExecSQL &= "cProjectName, Sum(" & ls_DBName & ".TransactionInvBillAmt) AS cNetAmount, Max(CONVERT(VARCHAR(40)," & ls_DBName & ".TransactionID)) AS cTransactionID, "
            Else
                ls_ExecSQL &= "cProjectName, Sum(" & ls_DBName & ".TransactionInvBillAmt) AS cNetAmount, Max(" & ls_DBName & ".TransactionID) AS cTransactionID, "
            End If
            ls_ExecSQL &= " Min(" & ls_DBName & ".TransactionInvSendBillFlag) AS cTransactionInvSendBillFlag, Min(" & ls_DBName & ".QBLinkID) AS cQBLinkID, "
            ls_ExecSQL &= " Max(" & ls_DBName & ".TransactionInvBillAmt) as cMaxAmt, Max(" & ls_DBName & ".EmployeeID) as cMaxEmpID,"
            ls_ExecSQL &= "Min(" & ls_DBName & ".TransactionJointInv) AS cTransactionJointInv,MAX(" & ls_DBName & ".LateFeeAmt) AS cTransactionLateFeeAmt, Sum(" & ls_DBName & ".TransactionPayLateFeeRecd) as cTransactionLateFeeRecd, Sum(" & ls_DBName & ".TransactionPayAmtApplied) "
            ls_ExecSQL &= "AS TotPaid,  Max(Project.ProjectInvoiceType) AS cProjectInvoiceType, Max(Project.ProjectMIType) "
            ls_ExecSQL &= "AS cProjectMIType, Max(Project.ProjectInvoiceFile) AS cProjectInvoiceFile, Max(Project.ProjectMIFile) "
            ls_ExecSQL &= "AS cProjectMIFile, Max(Project.ProjectStatementType) AS cProjectStatementType, "
            ls_ExecSQL &= "Max(Project.ProjectStatementFile) AS cProjectStatementFile, Max(Project.ProjectIRateDays) as cProjectIRateDays, "
            ls_ExecSQL &= "Max(Project.ProjectIRate) as cProjectIRate, Max(Project.ProjectConType) as cProjectConType, "
            ls_ExecSQL &= "Min(" & ls_DBName & ".TransactionManInv) as cTransactionManInv,  Max(Project.ProjectJointInvType) AS cProjectJointInvType, "
            ls_ExecSQL &= "Max(Project.ProjectJointInvFile) AS cProjectJointInvFile, Min(Project.Email_Invoice) as cEmail_Invoice, Max(Project.ClientID) as cClientID, "
            ' cAmount is service plus expense. If either sum is NULL, the SQL addition gives NULL,
            ' which the read loop stores as 0.
            ls_ExecSQL &= "(Sum(" & ls_DBName & ".ServiceAmt) + Sum(" & ls_DBName & ".ExpAmt)) AS cAmount, "
            ls_ExecSQL &= "Sum(" & ls_DBName & ".ServiceAmt) AS cServiceAmt , Sum(" & ls_DBName & ".ExpAmt) AS cExpAmt, "
            ls_ExecSQL &= "Max(TransactionTable.TransactionInvDiscount) AS cTransactionInvDiscount, "
            ls_ExecSQL &= "Sum(" & ls_DBName & ".MainServiceTaxAmt) AS cMST, Sum(" & ls_DBName & ".MainExpenseTaxAmt) AS cMET, (Sum(" & ls_DBName & ".MainServiceTaxAmt)+Sum(" & ls_DBName & ".MainExpenseTaxAmt)) AS cTotalTax, MAX(Project.EmployeeID) AS ProjectManager,  "
            ls_ExecSQL &= "SUM(TransactionTable.RetainageAmount) AS cRetainageAmount, SUM(TransactionTable.RetainagePayAmt) AS cRetainagePayAmt, SUM(TransactionTable.FixedFee) AS cFixedFee, MAX(IsDraft) AS cIsDraft,  "
            ls_ExecSQL &= "MIN(TransactionTable.IsLateFeeInvoice) AS IsLateFeeInvoice, "
            ls_ExecSQL &= "MAX(TransactionTable.ProjectPO) AS cProjectPO, "
            ls_ExecSQL &= " MAX(Other1) AS cOther1,MAX(Other2) AS cOther2,MAX(Other3) AS cOther3,MAX(Other4) AS cOther4,MAX(Other5) AS cOther5, "
            If UCase(Session("gs_DataProvider")).ToUpper = "SQL" Then
                ls_ExecSQL &= "MAX(CONVERT(VARCHAR(40),TransactionTable.ClassID)) as ClassID,"
            Else
                ls_ExecSQL &= "MAX(TransactionTable.ClassID) As ClassID,"
            End If
            ls_ExecSQL &= "MAX(TransactionTable.ARAccountID) As ARAccountID,"
            ls_ExecSQL &= "MAX(TransactionTable.CustomInvoiceNumber) AS CustomInvoiceNumber "
            ' The EmployeeControl join is added only when security is on, the user is not
            ' SUPERVISOR and the skip flag is False. It keeps only projects listed for the user
            ' with ControlType 1. Otherwise the FROM matches the count query.
            If Session("giIR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                ls_ExecSQL &= " FROM EmployeeControl  "
                ls_ExecSQL &= " INNER JOIN (Project INNER JOIN (Payment RIGHT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID) "
                ls_ExecSQL &= " ON Project.ProjectID = TransactionTable.ProjectID ) ON EmployeeControl.ControlID = Project.ProjectID "
                ' This WHERE ends with "AND (", so the closing parenthesis after <>'0' below
                ' completes the group in both branches.
                ls_ExecSQL &= " WHERE EmployeeControl.ControlType=1 AND EmployeeControl.EmployeeID='" & ff_SqlText(CStr(Session("gs_UserID"))) & "'" & " AND (" & ls_Whereclause & " "

                If ls_Whereclause <> "" Then
                    ls_ExecSQL &= " AND "
                End If
            Else
                ls_ExecSQL &= "FROM Project INNER JOIN (Payment RIGHT JOIN " & ls_DBName & " ON Payment.PayID = " & ls_DBName & ".PayID) "
                ls_ExecSQL &= "ON Project.ProjectID = " & ls_DBName & ".ProjectID "
                ls_ExecSQL &= "WHERE (" & ls_Whereclause & " "


                If ls_Whereclause <> "" Then
                    ls_ExecSQL &= " AND "
                End If
            End If
            If Session("AllowRUDAllEmpData_IR") = False Then
                ls_ExecSQL &= "(" & ls_DBName & ".TransactionInvNum)<>'0') AND (Project.EmployeeID ='" & ff_SqlText(CStr(Session("gs_UserID"))) & "') "
            Else
                ls_ExecSQL &= "(" & ls_DBName & ".TransactionInvNum)<>'0') "
            End If


            ls_ExecSQL &= " GROUP BY " & ls_DBName & ".TransactionInvNum "
            ls_ExecSQL &= " ORDER BY " & ls_DBName & ".TransactionInvNum DESC; "


            ' dtIR comes from the session and is emptied once, before the pass loop. An archive
            ' pass in show-void mode therefore appends void rows after the active ones.
            dtIR = Session("dtIR")
            dtIR.Rows.Clear()

            Dim RowCount As Integer
            ' Each pass runs the current SQL. The first uses TransactionTable; later passes use
            ' TransactionArchive after the text replace at the bottom. Exit While ends the loop
            ' once no archive pass remains.
            While 1
                RowCount = 0
                Try


                    lo_Reader = gf_ExecuteReader(ls_ExecSQL, Session("cnGlobal"))

                    ' RowCount is reset on each pass, so each pass reads at most 2000 invoices.
                    ' Rows later skipped by the filters still count toward this limit.
                    While lo_Reader.Read
                        RowCount += 1
                        If RowCount > 2000 Then
                            Exit While

                        End If

                        ' Columns are addressed both by position and by name. The numbered
                        ' positions must match the layout of the session table.
                        lrow_record = dtIR.NewRow()
                        lrow_record.Item("Row") = li_RowNo
                        ' li_RowNo grows for every row created, including rows later skipped, and
                        ' it keeps counting across passes. Row values can therefore have gaps.
                        li_RowNo += 1
                        lrow_record.Item(0) = "-1"
                        lrow_record.Item(1) = "0"
                        lrow_record.Item(6) = lo_Reader.Item("cNetAmount")
                        If IsDBNull(lrow_record.Item(6)) Then lrow_record.Item(6) = 0
                        lrow_record.Item(12) = lo_Reader.Item("TotPaid")
                        If IsDBNull(lrow_record.Item(12)) Then lrow_record.Item(12) = 0
                        ' Item(13) is the open balance, net billed minus paid. Balances under one
                        ' cent either way become 0; for example 100.004 - 100 = 0.004 is stored as
                        ' 0.
                        lrow_record.Item(13) = CDbl(lrow_record.Item(6)) - CDbl(lrow_record.Item(12))
                        If IsDBNull(lrow_record.Item(13)) Then lrow_record.Item(13) = 0
                        If Math.Abs(CDbl(lrow_record.Item(13))) < 0.01 Then
                            lrow_record.Item(13) = 0
                        End If
                        ' ISO without ISC drops balances of 0 or less, keeping outstanding
                        ' invoices. ISC without ISO drops balances of 0.01 or more, keeping
                        ' settled and credit invoices. With both or neither checked, every row is
                        ' kept.
                        If chkISO.Checked And Not chkISC.Checked Then
                            If lrow_record.Item(13) <= 0 Then
                                ' The row was never added to dtIR. Rejecting its changes and
                                ' jumping past Rows.Add discards it.
                                lrow_record.RejectChanges()
                                GoTo SkipItem
                            End If
                        ElseIf chkISO.Checked = False And chkISC.Checked Then
                            If lrow_record.Item(13) >= 0.01 Then
                                lrow_record.RejectChanges()
                                GoTo SkipItem
                            End If
                        End If
                        ' When every line's bill amount is NULL, the Max is NULL and the invoice
                        ' is not listed.
                        If IsDBNull(lo_Reader.Item("cMaxAmt")) Then
                            lrow_record.RejectChanges()
                            GoTo SkipItem
                        End If

                        lrow_record.Item("Late Fee") = 0

                        lrow_record.Item(7) = lo_Reader.Item("cTransactionID").ToString

                        lrow_record.Item(8) = lo_Reader.Item("cTransactionInvSendBillFlag") & ""

                        lrow_record.Item(9) = lo_Reader.Item("cTransactionJointInv") & ""

                        lrow_record.Item(11) = ""

                        lrow_record.Item(2) = lo_Reader.Item("TransactionInvNum") & ""
                        If Not IsDBNull(lo_Reader.Item("cTransactionDate")) Then lrow_record.Item(3) = lo_Reader.Item("cTransactionDate")
                        lrow_record.Item(4) = lo_Reader.Item("cProjectID") & ""
                        lrow_record.Item("ProjectIRateDays") = lo_Reader.Item("cProjectIRateDays") & ""
                        lrow_record.Item("ProjectIRate") = lo_Reader.Item("cProjectIRate") & ""
                        ' A joint invoice shows "JOINT INV" instead of a project name, and later
                        ' also in place of the project id.
                        If lo_Reader.Item("cTransactionJointInv") Then
                            lrow_record.Item(5) = "JOINT INV"
                        Else
                            lrow_record.Item(5) = lo_Reader.Item("cProjectName") & ""
                        End If
                        lrow_record.Item("ProjectConType") = lo_Reader.Item("cProjectConType") & ""
                        ' Item(15) holds the report type and Item(16) the template file. Defaults
                        ' are set first, then overridden in order by the manual, joint and
                        ' late-fee rules below, so the last matching rule wins.
                        lrow_record.Item(15) = lo_Reader.Item("cProjectInvoiceType") & ""
                        If lrow_record.Item(15) = "" Then
                            lrow_record.Item(15) = "Standard"
                        End If
                        lrow_record.Item(16) = lo_Reader.Item("cProjectInvoiceFile") & ""
                        ' The fs_ fields are reassigned on every row, so after the loop they hold
                        ' the last row's values.
                        fs_ProjectInvoiceFile = lrow_record.Item(16)
                        lrow_record.Item(19) = lo_Reader.Item("cProjectJointInvType") & ""
                        If lrow_record.Item(19) = "" Then
                            lrow_record.Item(19) = "Standard"
                        End If
                        lrow_record.Item(20) = lo_Reader.Item("cProjectJointInvFile") & ""
                        lrow_record.Item(17) = lo_Reader.Item("cProjectStatementType") & ""
                        If lrow_record.Item(17) = "" Then
                            lrow_record.Item(17) = "Standard"
                        End If
                        lrow_record.Item(18) = lo_Reader.Item("cProjectStatementFile") & ""
                        fs_ProjectMIFile = lo_Reader.Item("cProjectMIFile") & ""
                        fs_JointInvFile = lo_Reader.Item("cProjectJointInvFile") & ""
                        fs_ProjectStatementFile = lo_Reader.Item("cProjectStatementFile") & ""

                        lrow_record.Item(22) = lo_Reader.Item("cClientID") & ""
                        lrow_record.Item(23) = lo_Reader.Item("cMaxEmpID") & ""
                        lrow_record.Item("IsManualInv") = 0
                        ' Manual invoices use the project's MI type, or "Custom" when it is empty.
                        ' They use the MI file, falling back to ViewState "gs_ManualInvDef", and
                        ' IsManualInv becomes -1.
                        If lo_Reader.Item("cTransactionManInv") = True Then
                            If lo_Reader.Item("cProjectMIType") & "" = "" Then
                                lrow_record.Item(15) = "Custom"
                            Else
                                lrow_record.Item(15) = lo_Reader.Item("cProjectMIType")
                            End If
                            lrow_record.Item(16) = fs_ProjectMIFile
                            If Trim(lrow_record.Item(16)) = "" Then
                                lrow_record.Item(16) = ViewState("gs_ManualInvDef")
                            End If
                            lrow_record.Item("IsManualInv") = -1
                        End If

                        If Not IsDBNull(lo_Reader.Item("cTransactionLateFeeAmt")) Then
                            lrow_record.Item("Late Fee") = lo_Reader.Item("cTransactionLateFeeAmt")
                        Else
                            lrow_record.Item("Late Fee") = "0"
                        End If

                        If Not IsDBNull(lo_Reader.Item("cTransactionLateFeeRecd")) Then
                            lrow_record.Item("LateFeeRecd") = lo_Reader.Item("cTransactionLateFeeRecd")
                            ' Late Fee ends up as the charged fee minus what was received. For
                            ' example, a 25.00 fee with 10.00 received shows 15.00; with no
                            ' receipts it stays the charged fee.
                            lrow_record.Item("Late Fee") = CDec(lrow_record.Item("Late Fee")) - lo_Reader.Item("cTransactionLateFeeRecd")
                        Else
                            lrow_record.Item("LateFeeRecd") = "0"
                        End If

                        'Retrieve the projects of a joint invoice
                        If lo_Reader.Item("cTransactionJointInv") Then
                            Dim sb1 As New System.Text.StringBuilder
                            Dim sql As String
                            sql = "SELECT ProjectID FROM TransactionTable WHERE PayID IS NULL AND TransactionInvNum = '" & ff_SqlText(lo_Reader.Item("TransactionInvNum").ToString) & "';"
                            Try
                                joint = mdlGDataAccess.gf_ExecuteReader(sql, Session("cnGlobal"))

                                While joint.Read
                                    If sb1.Length = 0 Then
                                        sb1.Append(joint(0).ToString)
                                    Else
                                        sb1.Append(" | " & joint(0).ToString)
                                    End If

                                End While
                            Catch ex As Exception
                            Finally

                                gp_CloseReader(joint)
                            End Try
                            If lrow_record.Item("ProjIDJoint") = "" Then
                                lrow_record.Item("ProjIDJoint") = sb1
                            End If
                            lrow_record.Item(4) = "JOINT INV"
                            lrow_record.Item(16) = fs_JointInvFile
                            If Trim(lrow_record.Item(16)) = "" Then
                                lrow_record.Item(16) = ViewState("gs_JointInvDef")
                            End If
                            lrow_record.Item(24) = ""
                        End If
                        lrow_record.Item(21) = lo_Reader.Item("cEmail_Invoice") & ""
                        ' The date column is stored as short-date text. The due-date calculation
                        ' below reads cTransactionDate from the reader, not this formatted value.
                        If Not IsDBNull(lrow_record.Item(3)) Then lrow_record.Item(3) = Format(lrow_record.Item(3), "short date")

                        'Retrieve Void Status
                        If lb_Void Then
                            lrow_record.Item("IsVoid") = -1
                        Else
                            lrow_record.Item("IsVoid") = 0
                        End If

                        'Retrieve Invoice IsDraft
                        lrow_record.Item("IsDraft") = lo_Reader.Item("cIsDraft")

                        lrow_record.Item(29) = lo_Reader.Item("cAmount")
                        If IsDBNull(lrow_record.Item(29)) Then lrow_record.Item(29) = 0
                        lrow_record.Item(30) = lo_Reader.Item("cMST")
                        If IsDBNull(lrow_record.Item(30)) Then lrow_record.Item(30) = 0
                        lrow_record.Item(31) = lo_Reader.Item("cMET")
                        If IsDBNull(lrow_record.Item(31)) Then lrow_record.Item(31) = 0
                        lrow_record.Item(32) = lo_Reader.Item("cTotalTax")
                        If IsDBNull(lrow_record.Item(32)) Then lrow_record.Item(32) = 0
                        Dim ladt_TransDate As Date
                        If Not IsDBNull(lo_Reader.Item("cTransactionDate")) Then ladt_TransDate = lo_Reader.Item("cTransactionDate")
                        ' ff_getDueDate receives the joint flag, the project and client ids and
                        ' the invoice date. Item(34) then holds days past due: a due date ten days
                        ' before today gives 10, and a due date of today or later gives 0.
                        If lo_Reader.Item("cTransactionJointInv") Then
                            lrow_record.Item(33) = ff_getDueDate(True, lo_Reader.Item("cProjectID") & "", lo_Reader.Item("cClientID") & "", ladt_TransDate)
                        Else
                            lrow_record.Item(33) = ff_getDueDate(False, lo_Reader.Item("cProjectID") & "", lo_Reader.Item("cClientID") & "", ladt_TransDate)

                        End If

                        If DateDiff(DateInterval.Day, lrow_record.Item(33), Today) > 0 Then
                            lrow_record.Item(34) = DateDiff(DateInterval.Day, lrow_record.Item(33), Today)
                        Else
                            lrow_record.Item(34) = 0
                        End If


                        lrow_record.Item("ProjectManager") = lo_Reader.Item("ProjectManager")


                        ' IIf evaluates both branches, so the reader value is read either way. A
                        ' NULL reads as "" through ToString and is replaced by "0".
                        lrow_record.Item("Retainage") = IIf(lo_Reader.Item("cRetainageAmount").ToString.Trim = "", "0", lo_Reader.Item("cRetainageAmount"))
                        lrow_record.Item("RetainagePaid") = IIf(lo_Reader.Item("cRetainagePayAmt").ToString.Trim = "", "0", lo_Reader.Item("cRetainagePayAmt"))
                        lrow_record.Item("FixedFee") = IIf(lo_Reader.Item("cFixedFee").ToString.Trim = "", "0", lo_Reader.Item("cFixedFee"))
                        lrow_record.Item("ApprovalStatus") = lo_Reader.Item("cApprovalStatus") & ""
                        lrow_record.Item("SubmittedBy") = lo_Reader.Item("cSubmittedBy") & ""
                        lrow_record.Item("ApprovedBy") = lo_Reader.Item("cApprovedBy") & ""
                        lrow_record.Item("LastPrintedOn") = lo_Reader.Item("cLastPrintedOn") & ""
                        lrow_record.Item("LastEmailedOn") = lo_Reader.Item("cLastEmailedOn") & ""
                        lrow_record.Item("ReferenceNum") = lo_Reader.Item("cReferenceNum") & ""
                        lrow_record.Item("RFNumber") = lo_Reader.Item("cRFNumber") & ""
                        lrow_record.Item("ProjectPO") = lo_Reader.Item("cProjectPO") & ""
                        lrow_record.Item("ServiceAmt") = lo_Reader.Item("cServiceAmt")
                        If IsDBNull(lrow_record.Item("ServiceAmt")) Then lrow_record.Item("ServiceAmt") = 0
                        lrow_record.Item("ExpAmt") = lo_Reader.Item("cExpAmt")
                        If IsDBNull(lrow_record.Item("ExpAmt")) Then lrow_record.Item("ExpAmt") = 0

                        lrow_record.Item("TransactionInvDiscount") = lo_Reader.Item("cTransactionInvDiscount")

                        If IsDBNull(lrow_record.Item("TransactionInvDiscount")) Then lrow_record.Item("TransactionInvDiscount") = 0

                        lrow_record.Item("IsLateFeeInvoice") = IIf(IsDBNull(lo_Reader.Item("IsLateFeeInvoice")), 0, lo_Reader.Item("IsLateFeeInvoice"))
                        ' Late-fee invoices always use the Standard type. When InvFile is still
                        ' empty, they also get the finance-charge template path set here.
                        If lrow_record.Item("IsLateFeeInvoice") = -1 Then
                            lrow_record.Item(15) = "Standard"
                            If lrow_record.Item("InvFile") & "" = "" Then
                                fs_ProjectInvoiceFile = "Manual Invoices\Finance Charge Invoice.rpc"
                                lrow_record.Item(16) = fs_ProjectInvoiceFile
                            End If
                        End If
                        lrow_record.Item("ProjectIRateDays") = lo_Reader.Item("cProjectIRateDays") & ""
                        ' InvFile is filled from ff_GetInvoiceTemplate when no earlier step set
                        ' it. The late-fee branch above sets only Item(16), not InvFile.
                        If lrow_record.Item("InvFile") & "" = "" Then
                            lrow_record.Item("InvFile") = ff_GetInvoiceTemplate(lo_Reader.Item("cProjectID") & "", lo_Reader.Item("TransactionInvNum"))
                        End If


                        lrow_record.Item("Other1") = lo_Reader.Item("cOther1") & ""
                        lrow_record.Item("Other2") = lo_Reader.Item("cOther2") & ""
                        lrow_record.Item("Other3") = lo_Reader.Item("cOther3") & ""
                        lrow_record.Item("Other4") = lo_Reader.Item("cOther4") & ""
                        lrow_record.Item("Other5") = lo_Reader.Item("cOther5") & ""
                        lrow_record.Item("CustomInvoiceNumber") = lo_Reader.Item("CustomInvoiceNumber") & ""


                        ' ClassID and ARAccountID keep DBNull. The text columns above instead use
                        ' & "" to turn NULL into an empty string.
                        If Not IsDBNull(lo_Reader.Item("ClassID")) Then
                            lrow_record.Item("ClassID") = lo_Reader.Item("ClassID")
                        Else
                            lrow_record.Item("ClassID") = DBNull.Value
                        End If
                        If Not IsDBNull(lo_Reader.Item("ARAccountID")) Then
                            lrow_record.Item("ARAccountID") = lo_Reader.Item("ARAccountID")
                        Else
                            lrow_record.Item("ARAccountID") = DBNull.Value
                        End If


                        ' Only rows that pass every filter reach this line; skipped rows jump to
                        ' SkipItem.
                        dtIR.Rows.Add(lrow_record)

SkipItem:
                    End While
                Catch Ex As Exception
                    ' A failure while reading is reported without ending the method. Finally
                    ' closes the reader, and the rows added so far are still bound below.
                    gp_ExceptionHandler(Ex, False, "")
                Finally
                    gp_CloseReader(lo_Reader)
                End Try

                ' The table is stored back in the session only when it has rows.
                If Not dtIR Is Nothing Then
                    If dtIR.Rows.Count > 0 Then
                        Session("dtIR") = dtIR
                    End If
                End If

                ' Binding resets the grid to the first page with nothing selected. It runs after
                ' every pass, so the grid is bound again after an archive pass.
                gridIR.CurrentPageIndex = 0
                gridIR.SelectedIndex = -1
                BindGrid(gridIR, CType(Session("dtIR"), DataTable))
                gridIR.SelectedIndex = -1
                fp_FillInvNoGridColumn()
                fp_ApplyColorCode()

                ' Void-only mode drops the active rows just bound and reruns the query against
                ' TransactionArchive, so only archived invoices remain.
                If lb_VoidInvsOnly Then
                    If Not dtIR Is Nothing Then
                        dtIR.Rows.Clear()
                    End If
                    ls_DBName = "TransactionArchive"
                    ' Replace rewrites every occurrence of the table name as plain text, including
                    ' the FROM, the join conditions and the literal TransactionTable filters.
                    ls_ExecSQL = ls_ExecSQL.Replace("TransactionTable", "TransactionArchive")
                    ls_Whereclause = ls_Whereclause.Replace("TransactionTable", "TransactionArchive")
                    lb_VoidInvsOnly = False
                    lb_Void = True
                    Continue While
                ElseIf lb_RetriveVoid Then
                    If Not dtIR Is Nothing Then
                        If chkVoidInvoicesOnly.Checked Then
                            dtIR.Rows.Clear()
                        End If
                    End If
                    ls_DBName = "TransactionArchive"
                    ls_ExecSQL = ls_ExecSQL.Replace("TransactionTable", "TransactionArchive")
                    ls_Whereclause = ls_Whereclause.Replace("TransactionTable", "TransactionArchive")
                    lb_RetriveVoid = False
                    lb_Void = True
                    Continue While
                End If
                Exit While
            End While



        Catch ex As Exception
            ' Errors outside the read loop, such as those raised while building filters or running
            ' the count query, are reported here and end the retrieval.
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(lo_Reader)
        End Try
    End Sub

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a '...' SQL literal; for example "AB'C"
    ''' becomes "AB''C". Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function ff_SqlText(ByVal ls_Value As String) As String
        If ls_Value Is Nothing Then Return String.Empty
        Return ls_Value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' For #-delimited dates, text containing '#' throws FormatException, which the caller's
    ''' handler reports; other text is returned unchanged. Otherwise single quotes are doubled for a
    ''' '...' literal. Nothing gives an empty string.
    ''' </summary>
    Private Shared Function ff_SqlDate(ByVal ls_Date As String, ByVal lb_HashDelimited As Boolean) As String
        If ls_Date Is Nothing Then Return String.Empty
        If lb_HashDelimited Then
            If ls_Date.IndexOf("#"c) <> -1 Then
                Throw New FormatException("Invalid date.")
            End If
            Return ls_Date
        End If
        Return ls_Date.Replace("'", "''")
    End Function




End Class
