Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.SessionState

Imports System.Text.RegularExpressions

Imports BQTimeLock.clsGeneral
Imports BQTimeLock.clsBLClient
Imports BQTimeLock.clsProjectGroup
Imports BQTimeLock.clsBLVault


Partial Public Class CollectionInvoices
    Inherits BasePage

    ''' <summary>
    ''' IR = Invoice Review
    ''' </summary>
    Private Sub fp_RetrieveInvoices(Optional ByVal lb_SchemaOnly As Boolean = False)

        Dim ls_SQL As String
        Dim ls_Where As String
        Dim MaxData As Integer

        If (Session("Collection_AllowRead_IR") = False) OrElse ((mdlGProc.gf_GetSingleSecuritySetting(SecurityModuleID.InvoiceReview, 0) = False) Or (Session("MainSecurity_IR") = False)) Then
            Alert.Show("you do not have permission to view invoices.", "", False, "", Me.Page.Title)
            Return
        End If

        'Set the number of transactions to bring back.
        MaxData = 30001

        ' Fills in missing dates so the date clause always has both ends: both boxes empty gives
        ' today to today, and a single filled box is copied into the empty one. For example, only
        ' To set to 5/31 gives a range of 5/31 to 5/31.
        If txtDateFrom1.Text = "" AndAlso txtDateTo1.Text = "" Then
            txtDateFrom1.Text = Date.Today.ToShortDateString()
        End If
        If txtDateFrom1.Text = "" Then
            txtDateFrom1.Text = txtDateTo1.Text
        End If
        If txtDateTo1.Text = "" Then
            txtDateTo1.Text = txtDateFrom1.Text
        End If

        ' CDate parses the text under the current culture and throws if it cannot be read as a
        ' date, so a malformed date box stops the method here.
        Dim dtFrom As String = MakeUSDATE(CDate(Me.txtDateFrom1.Text), False)
        Dim dtTo As String = MakeUSDATE(CDate(Me.txtDateTo1.Text), False)


        'If the schema only is requested, we don't need to load anything.
        If lb_SchemaOnly Then
            ls_Where += "(TransactionTable.IsLateFeeInvoice <> -1 AND TransactionTable.IsLateFeeInvoice <> 0) "

        Else
            ' Print state is filtered only when exactly one of the two boxes is checked: unprinted
            ' alone keeps send-bill flag 'Y', printed alone keeps 'B'. Both or neither checked
            ' adds no clause.
            If chkUnprinted.Checked = True And chkPrinted.Checked = False Then
                ls_Where = "(TransactionTable.TransactionInvSendBillFlag = 'Y') "
            End If
            If chkUnprinted.Checked = False And chkPrinted.Checked = True Then
                ls_Where = "(TransactionTable.TransactionInvSendBillFlag = 'B') "
            End If

            ' A draft clause is always appended, so from here on ls_Where is never empty in this
            ' branch. Draft mode keeps only IsDraft = -1; otherwise the clause keeps 0 or null.
            If chkDraftInv.Checked = True Then
                fbIsDraftInvs = True
                If Not ls_Where = "" Then
                    ls_Where += " AND "
                End If

                ls_Where += "(TransactionTable.IsDraft = -1 ) "
            Else
                fbIsDraftInvs = False
                If Not ls_Where = "" Then
                    ls_Where += " AND "
                End If
                ls_Where += "(TransactionTable.IsDraft = 0 OR TransactionTable.IsDraft Is Null) "
            End If

            ' Late-fee mode writes its filter directly. Otherwise it writes the CREATEJOIN
            ' placeholder, which is rewritten after the full SQL string is assembled.
            If chkShowLateFeeInv.Checked = True Then
                fbIsLateFeeInvs = True
                If Not ls_Where = "" Then
                    ls_Where += " AND "
                End If

                ls_Where += "(TransactionTable.IsLateFeeInvoice = -1 ) "
            Else
                If Not ls_Where = "" Then
                    ls_Where += " AND "
                End If
                ls_Where += "(CREATEJOIN) "
                fbIsLateFeeInvs = False
            End If


            ' The range filter is added only when both From and To have text. cmbViewBy.Text is
            ' matched against session-held labels, and the first equal case wins; a label that
            ' matches no case adds nothing. Quotes are doubled so they stay inside the literal.
            ' BETWEEN compares as text and is inclusive, so From A100 and To A199 also takes
            ' A1000.
            If Not Me.txtFrom.Text.Trim = "" AndAlso Not txtTo.Text = "" Then
                Select Case cmbViewBy.Text


                    Case (Session("Client_CustomLabel"))
                        If Not ls_Where = "" Then
                            ls_Where += " AND "
                        End If
                        ls_Where += " (Project.ClientID " & _
                                            "BETWEEN '" & Me.txtFrom.Text.Trim.Replace("'", "''") & "' " & _
                                           "AND '" & Me.txtTo.Text.Trim.Replace("'", "''") & "') "

                    Case (Session("gs_Project_CusLabels_0"))
                        If Not ls_Where = "" Then
                            ls_Where += " AND "
                        End If
                        ls_Where += " (TransactionTable.ProjectID " & _
                                            "BETWEEN '" & Me.txtFrom.Text.Trim.Replace("'", "''") & "' " & _
                                           "AND '" & Me.txtTo.Text.Trim.Replace("'", "''") & "') "
                    Case (Session("gs_Project_CusLabels_0") & " Manager")
                        If Not ls_Where = "" Then
                            ls_Where += " AND "
                        End If
                        ls_Where += " (Project.EmployeeID " & _
                                            "BETWEEN '" & Me.txtFrom.Text.Trim.Replace("'", "''") & "' " & _
                                           "AND '" & Me.txtTo.Text.Trim.Replace("'", "''") & "') "

                    Case (Session("Client_CustomLabel") & " Manager")
                        If Not ls_Where = "" Then
                            ls_Where += " AND "
                        End If
                        ls_Where += " (Project.ClientID IN ( SELECT ClientID FROM Client WHERE EmployeeID " & _
                                            "BETWEEN '" & Me.txtFrom.Text.Trim.Replace("'", "''") & "' " & _
                                           "AND '" & Me.txtTo.Text.Trim.Replace("'", "''") & "')) "
                    Case (Session("Client_CustomLabel") & " Group")
                        If Not ls_Where = "" Then
                            ls_Where += " AND "
                        End If
                        ls_Where += " (Project.ClientID IN ( SELECT ClientID FROM ClientGroupDetail WHERE CGID " & _
                                            "BETWEEN '" & Me.txtFrom.Text.Trim.Replace("'", "''") & "' " & _
                                           "AND '" & Me.txtTo.Text.Trim.Replace("'", "''") & "')) "
                    Case (Session("gs_Project_CusLabels_0") & " Group")
                        If Not ls_Where = "" Then
                            ls_Where += " AND "
                        End If
                        ls_Where += " (Project.ProjectID IN ( SELECT ProjectID FROM ProjectGroupDetail WHERE PGID " & _
                                            "BETWEEN '" & Me.txtFrom.Text.Trim.Replace("'", "''") & "' " & _
                                           "AND '" & Me.txtTo.Text.Trim.Replace("'", "''") & "')) "

                End Select
            End If

            If Not ls_Where = "" Then
                ls_Where += " AND "
            End If

            ' The SQL provider delimits dates with quotes; any other provider gets # delimiters
            ' around the same MakeUSDATE output.
            Select Case UCase(Session("gs_DataProvider"))
                Case ("SQL")
                    ls_Where += _
                                  "((TransactionTable.InvoiceDate) " & _
                                  "Between '" & MakeUSDATE(CDate(txtDateFrom1.Text), False) & _
                                  "' And '" & MakeUSDATE(CDate(txtDateTo1.Text), False) & "')"

                Case Else
                    ls_Where += _
                                  "((TransactionTable.InvoiceDate) " & _
                                  "Between #" & MakeUSDATE(CDate(txtDateFrom1.Text), False) & _
                                  "# And #" & MakeUSDATE(CDate(txtDateTo1.Text), False) & "#)"
            End Select
        End If

        ' Results are grouped by invoice number, so each output row is one invoice built from its
        ' transaction rows. Project columns are constant within an invoice, so Max simply picks
        ' that value. TOP caps the result at 30001 invoices. TotalAmount sums service plus expense
        ' amounts across the invoice's rows.
        ls_SQL = "SELECT TOP " & MaxData & " " &
                        "SUM(TransactionTable.ServiceAmt+TransactionTable.ExpAmt) AS TotalAmount,SUM(TransactionTable.MainServiceTaxAmt) AS MainServiceTaxAmt,SUM(TransactionTable.MainExpenseTaxAmt) AS MainExpenseTaxAmt,SUM(TransactionTable.MainServiceTaxAmt+TransactionTable.MainExpenseTaxAmt) AS TotalTaxAmt,"

        ls_SQL += "TransactionTable.TransactionInvNum As [Inv#], Min(TransactionTable.InvoiceDate) AS [Date], Min(TransactionTable.TransactionDate) AS cTransactionDate, " &
                  "Max(TransactionTable.ProjectID) AS [Project ID],'' as JointProjectID, Max(Project.ProjectName) AS [Project Name], " &
                  "Max(TransactionTable.InvRetainerAmtApplied) AS InvRetainerAmtApplied, " &
                  "Max(TransactionTable.TransactionInvDiscount) AS TransactionInvDiscount, " &
                  "SUM(TransactionTable.ServiceAmt) AS ServiceAmt, " &
                  "SUM(TransactionTable.ExpAmt) AS ExpAmt, Sum(TransactionTable.TransactionInvBillAmt) AS Amount,"
        ' TransactionID is the smallest ID among the invoice's non-payment rows (PayID null);
        ' payment rows contribute null, which MIN ignores. On SQL Server the value is converted to
        ' text first.
        If Session("gs_DataProvider").ToUpper() = "SQL" Then
            ls_SQL += "MIN(CASE WHEN TransactionTable.PayID IS NULL THEN CONVERT(VARCHAR(40),TransactionTable.TransactionID) ELSE NULL END) AS TransactionID, "
        Else
            ls_SQL += "MIN(IIF(TransactionTable.PayID IS NULL,TransactionTable.TransactionID,NULL)) as TransactionID,"
        End If
        ls_SQL += "" &
                  " Min(TransactionTable.TransactionInvSendBillFlag) AS TransactionInvSendBill, Min(TransactionTable.QBLinkID) AS QBLinkID, " &
                  " Max(TransactionTable.TransactionInvBillAmt) as cMaxAmt, Max(TransactionTable.EmployeeID) as [Emp ID]," &
                  "Min(TransactionTable.TransactionJointInv) AS TransactionJointInv, "

        'Balance treats a missing paid amount as zero.
        If Session("gs_DataProvider").ToUpper() = "SQL" Then
            ' With billed rows of 100 and 50 and applied amounts of null and 40, Balance is 150 -
            ' 40 = 110. On SQL Server, Paid is a plain SUM and is null when every applied amount
            ' is null. The other provider's Paid counts nulls as 0.
            ls_SQL += "SUM(TransactionTable.TransactionPayAmtApplied) as Paid,Sum(TransactionTable.TransactionInvBillAmt) - SUM(CASE WHEN TransactionTable.TransactionPayAmtApplied IS NULL THEN 0 ELSE TransactionTable.TransactionPayAmtApplied END) AS Balance, Max(Project.ProjectInvoiceType) AS InvType, Max(Project.ProjectMIType) "
        Else
            ls_SQL += "Sum(IIf(TransactionTable.TransactionPayAmtApplied Is NULL, 0, TransactionTable.TransactionPayAmtApplied)) AS Paid,Sum(TransactionTable.TransactionInvBillAmt) - Sum(IIf(TransactionTable.TransactionPayAmtApplied Is NULL, 0, TransactionTable.TransactionPayAmtApplied))  AS  Balance, Max(Project.ProjectInvoiceType) AS InvType, Max(Project.ProjectMIType) "
        End If
        ' The ProjectMIType alias begins here because both branches above end on
        ' Max(Project.ProjectMIType). Those branch strings and this one must stay in step.
        ls_SQL += "AS ProjectMIType, Max(Project.ProjectInvoiceFile) AS InvFile, Max(Project.ProjectMIFile) " &
                  "AS ProjectMIFile, Max(Project.ProjectStatementType) AS StatementType, " &
                  "Max(Project.ProjectStatementFile) AS StatementFile, Max(Project.ProjectIRateDays) as cProjectIRateDays, " &
                  "Max(Project.ProjectIRate) as cProjectIRate, Max(Project.ProjectConType) as ProjectConType, " &
                  "Min(TransactionTable.TransactionManInv) as ManInv,  Max(Project.ProjectJointInvType) AS JointInvType, " &
                  "Max(Project.ProjectJointInvFile) AS JointInvFile, Min(Project.Email_Invoice) as EmailFlag, Max(Project.ClientID) as [Client ID], " &
                  "Max(Project.EmployeeID) AS ProjectManager, " &
                  "SUM(TransactionTable.RetainageAmount) AS RetainageAmount, " &
                  "SUM(TransactionTable.FixedFee) AS FixedFee, " &
                  "SUM(TransactionTable.RetainagePayAmt) AS RetainagePayAmt, " &
                  "MAX(Project.ProjectStatus) AS ProjectStatus, " &
                  "MAX(TransactionTable.ProjectPO) AS ProjectPO, " &
                  "'' AS [Due Date],0 AS [Days Past Due], "

        ' Linked is 1 when any of the four link IDs is present on any row of the invoice, and 0
        ' otherwise. Jet tests the group maxima inside SWITCH, while the other form takes Max of a
        ' per-row CASE. Both yield the same flag.
        If Session("gs_DataProvider").ToUpper = "JET" Then
            ls_SQL += "SWITCH(Not (MAX(TransactionTable.QBLinkID) Is Null AND MAX(TransactionTable.ptlinkid) Is Null AND  MAX(TransactionTable.MYOBLinkID) Is Null AND MAX(TransactionTable.SBAlinkID) Is Null),1, (MAX(TransactionTable.QBLinkID) Is Null AND MAX(TransactionTable.ptlinkid) Is Null AND  MAX(TransactionTable.MYOBLinkID) Is Null AND MAX(TransactionTable.SBAlinkID) Is Null),0) AS Linked,MIN(TransactionTable.HasLinkedFiles) AS HasLinkedFiles,"
        Else
            ls_SQL += "Linked = Max(CASE WHEN TransactionTable.QBLinkID IS NULL AND TransactionTable.ptlinkid Is Null AND  TransactionTable.MYOBLinkID Is Null AND TransactionTable.SBAlinkID Is Null THEN 0 ELSE 1 END),MIN(TransactionTable.HasLinkedFiles) AS HasLinkedFiles, "
        End If
        If Session("gs_DataProvider").ToUpper() = "SQL" Then
            ls_SQL += "Max(CONVERT(VARCHAR(40),Project.TermID)) as TermID "
        Else
            ls_SQL += "Max(Project.TermID) as TermID "
        End If

        ls_SQL += ", Max(TransactionTable.ApprovalStatus) as ApprovalStatus,Max(TransactionTable.SubmittedBy) as SubmittedBy," &
                  "Max(TransactionTable.ApprovedBy) as ApprovedBy, " &
                  "MIN(TransactionTable.IsLateFeeInvoice) AS IsLateFeeInvoice, " &
                  "Min(TransactionTable.LastPrintedOn) AS LastPrintedOn, " &
                  "Min(TransactionTable.LastEmailedOn) AS LastEmailedOn," &
                  "Min(TransactionTable.ReferenceNum) AS ReferenceNum, " &
                  "Min(TransactionTable.RFNumber) AS RFNumber," &
                    "'' AS PayInv,"

        If Session("gs_DataProvider").ToUpper() = "SQL" Then
            ls_SQL += "MIN(cast(TransactionTable.LinkedTransactionID AS varchar(255))) AS LinkedTransactionID "

        Else
            ls_SQL += "MIN(TransactionTable.LinkedTransactionID) AS LinkedTransactionID "

        End If
        'employee control
        If Session("giCollection_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            ' The RIGHT JOIN to Payment keeps every transaction row, including those with no
            ' payment. The inner joins drop transactions whose project is missing.
            ls_SQL &= " FROM EmployeeControl  " &
                " INNER JOIN (Project INNER JOIN (Payment RIGHT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID) " &
                " ON Project.ProjectID = TransactionTable.ProjectID ) ON EmployeeControl.ControlID = Project.ProjectID "

            ' The parenthesis opened before ls_Where is closed by the ")" inside the
            ' invoice-number clause below. Both branches must keep that pairing or the WHERE
            ' clause will not parse.
            ls_SQL = ls_SQL & _
             " WHERE EmployeeControl.ControlType=1 AND EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'" & _
              " AND (" & ls_Where & " "

            If ls_Where <> "" Then
                ls_SQL += " AND "
            End If

            ' Without the all-employee-data right, results are further limited to projects whose
            ' EmployeeID is the current user. Invoice number '0' is excluded in every case.
            If Session("Collection_AllowRUDAllEmpData_IR") <> False Then
                ls_SQL += "(TransactionTable.TransactionInvNum)<>'0') "
            Else
                ls_SQL += "(TransactionTable.TransactionInvNum)<>'0') AND (Project.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
            End If
        Else
            ' This is the same join without the EmployeeControl restriction. The WHERE text
            ' follows the same parenthesis pairing as the branch above.
            ls_SQL += "FROM Project INNER JOIN  "
            ls_SQL += " (Payment RIGHT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID) "
            ls_SQL += "ON Project.ProjectID = TransactionTable.ProjectID "
            ls_SQL += "WHERE (" & ls_Where & " "

            If ls_Where <> "" Then
                ls_SQL += " AND "
            End If
            If Session("Collection_AllowRUDAllEmpData_IR") = False Then
                ls_SQL += "(TransactionTable.TransactionInvNum)<>'0') AND (Project.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
            Else
                ls_SQL += "(TransactionTable.TransactionInvNum)<>'0') "
            End If

        End If

        ls_SQL += " GROUP BY TransactionTable.TransactionInvNum " & _
         " ORDER BY TransactionTable.TransactionInvNum DESC; "

        ' Outside late-fee mode, the placeholder is first turned into the late-fee test. That text
        ' is then replaced with the non-late-fee test, so the net filter is IsLateFeeInvoice = 0
        ' or null.
        If fbIsLateFeeInvs = False Then
            ls_SQL = ls_SQL.Replace("(CREATEJOIN)", "(TransactionTable.IsLateFeeInvoice = -1 )")
            ls_SQL = ls_SQL.Replace("(TransactionTable.IsLateFeeInvoice = -1 )", "(TransactionTable.IsLateFeeInvoice = 0 OR TransactionTable.IsLateFeeInvoice is null)")
            dtIR = gf_GetDataTable2(Session("cnGlobal"), ls_SQL, True)
        Else
            dtIR = gf_GetDataTable2(Session("cnGlobal"), ls_SQL, True)
        End If

        ' A Nothing result leaves the session table and the grid as they were.
        If IsNothing(dtIR) Then
            Exit Sub
        End If

        ' The raw result is stored before filtering because fp_ApplyOpen_ClosedInvoiceFilters may
        ' overwrite this session entry with a filtered copy. The grid is then bound from the
        ' session entry, not from dtIR.
        Session("Collection_dtIR") = dtIR

        fp_ApplyOpen_ClosedInvoiceFilters(DirectCast(Session("Collection_dtIR"), DataTable))
        ' Paging and selection are reset so the new result opens on its first page with no stale
        ' selected row.
        Me.gridIRCC.CurrentPageIndex = 0
        Me.gridIRCC.SelectedIndex = -1
        BindGrid(gridIRCC, DirectCast(Session("Collection_dtIR"), DataTable))
        Me.gridIRCC.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Items and PageCount still describe the previous binding at this point. If that page showed
    ''' at most one item and is not the first page, the grid steps back one page, so page 3 holding
    ''' a single row becomes page 2. A Nothing table skips DataBind.
    ''' </summary>
    Private Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable)
        grid.DataSource = Nothing
        grid.DataSource = pTable
        If grid IsNot Nothing AndAlso grid.Items.Count <= 1 AndAlso (grid.CurrentPageIndex <= grid.PageCount And grid.CurrentPageIndex > 0) Then
            grid.CurrentPageIndex = grid.CurrentPageIndex - 1
        End If

        If pTable IsNot Nothing Then
            grid.DataSource = pTable

            grid.DataBind()
        End If

    End Sub


    ''' <summary>
    ''' Open-only keeps invoices whose Amount minus Paid exceeds 0.01, with a null Paid counted as 0
    ''' and converted to Double. Closed-only keeps a difference of 0.01 or less. For example, Amount
    ''' 100 and Paid 99.995 leave 0.005, so the invoice is closed. Both or neither boxes checked
    ''' leave the table unfiltered.
    ''' </summary>
    Private Sub fp_ApplyOpen_ClosedInvoiceFilters(ByVal dtIR As DataTable)
        Dim dvIR As DataView = dtIR.DefaultView
        Dim ls_Filter As String = String.Empty
        If Me.chkISO.Checked = True And Me.chkISC.Checked = False Then
            ls_Filter = "Amount-(CONVERT(IIF(paid IS NULL ,0,Paid),'System.Double')) > 0.01"
        End If

        If Me.chkISO.Checked = False And Me.chkISC.Checked = True Then
            ls_Filter = "Amount-Paid <= 0.01"
        End If

        Try
            If ls_Filter <> String.Empty Then
                ' RowFilter is set on the table's shared DefaultView. ToTable copies only the
                ' visible rows into a new table for the session. If the expression fails against
                ' the data, the catch puts the unfiltered table back.
                dvIR.RowFilter = ls_Filter
                Session("Collection_dtIR") = dvIR.ToTable
            End If
        Catch ex As Exception
            'revert filter
            Session("Collection_dtIR") = dtIR
        End Try
    End Sub

    ''' <summary>
    ''' Builds an empty IR table with the grid's column layout and stores it in the same session
    ''' entry that fp_RetrieveInvoices fills, replacing whatever was there. Columns added without a
    ''' type hold strings.
    ''' </summary>
    Private Sub fp_CreateGridTable()

        'Open the table
        Dim dt As New DataTable("IR")

        'Create the columns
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
            ' ProjIDJoint defaults to an empty string, so new rows get "" instead of DBNull.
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
        End With

        'Set Session Variable so other procedures can see it
        Session("Collection_dtIR") = dt

    End Sub


    ''' <summary>
    ''' After sorting or paging, each grid item's template invoice box is refilled. Cell 27 holds
    ''' the item's Row value, which is looked up in the session table to get its Inv#.
    ''' </summary>
    Private Sub fp_FillInvNoGridColumn()
        Dim drArr() As DataRow
        Dim dt As DataTable
        Dim RowCount As Integer

        dt = Session("Collection_dtIR")

        'Fill the invoice number column when sorting/paging, etc
        For RowCount = 0 To gridIRCC.Items.Count - 1

            ' The cell text is spliced into a Select expression. An empty cell gives an unparsable
            ' filter, and a Row with no match leaves drArr empty, so drArr(0) throws.
            drArr = dt.Select("Row=" & gridIRCC.Items(RowCount).Cells(27).Text)

            fp_SetTemplateCellValue(RowCount, "txtInvoiceNo", drArr(0).Item("Inv#"))

        Next
    End Sub

    ''' <summary>
    ''' Grid item rowID is located by its UniqueID, in which items are numbered from ctl03. Numbers
    ''' below 10 are zero-padded, so rowID 0 becomes ctl03, 6 becomes ctl09 and 7 becomes ctl10. A
    ''' control that is not found is left alone.
    ''' </summary>
    Private Sub fp_SetTemplateCellValue(ByVal rowID As Integer, ByVal controlName As String, ByVal value As Object)
        Dim txtCtl As TextBox

        If rowID < 7 Then
            txtCtl = DirectCast(FindControl("gridIRCC$ctl0" & CStr(rowID + 3) & "$" & controlName), TextBox)

        Else
            txtCtl = DirectCast(FindControl("gridIRCC$ctl" & CStr(rowID + 3) & "$" & controlName), TextBox)

        End If

        If Not txtCtl Is Nothing Then
            txtCtl.Text = value
        End If
    End Sub


    ''' <summary>
    ''' A non-joint invoice takes the project's TermID, and a joint invoice takes the client's.
    ''' Because TrueNum is always True, the ElseIf covers every joint case.
    ''' </summary>
    Private Function ff_getDueDate(ByVal isJoint As Boolean, ByVal Proj As String, ByVal client As String, ByVal invDate As DateTime) As DateTime
        Dim Term As String
        Dim SQL As String = ""
        Dim GraceDays As Integer
        Dim TrueNum As Boolean = True

        If isJoint = False Then
            SQL = "Select TermID from Project Where ProjectID='" & Replace(Proj, "'", "''") & "'"
        ElseIf isJoint = TrueNum Then
            SQL = "Select TermID from Client Where ClientID='" & Replace(client, "'", "''") & "'"
        End If

        Term = gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))

        ' A Nothing term compares equal to "" in VB, so a missing term falls back to 30 days. An
        ' invoice dated 1 March with no term is therefore due 31 March; otherwise the term's grace
        ' days are added.
        If Term <> "" Then
            GraceDays = gf_GetGraceDays(Term)
            Return DateAdd(DateInterval.Day, GraceDays, DateTime.Parse(invDate))
        Else
            Return DateAdd(DateInterval.Day, 30, DateTime.Parse(invDate))
        End If
    End Function

End Class
