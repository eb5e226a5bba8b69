' Builds the data behind the vendor bill items screen: a combined list of activities and expenses
' that can be picked as line items, and the grid of entries already attached to one vendor bill.
' fp_FillActExpItems builds one UNION query and stores its result in Session("VBActivityExpense");
' the query's clauses depend on the data provider, the security settings and the project's control
' items. fp_fillGridVendorBillItems unions expense log and time entry rows for the bill, adds a
' computed Amount column and totals it into Session("VBTotAmt"). It then binds the grid and calls
' fp_BindSubmitImages and fp_ColorCoding, which read the bound grid items, so they must run after
' DataBind. fp_BindShowSubmitImageForVB chooses the bill-level status image from the same four
' status codes the rows use.
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BridgeSuite

Partial Public Class frmVendorBills
    Inherits BasePage
#Region "Global Variables"
#End Region

#Region "Private Functions"

    'Fill list box items ( Activities & Expense ).
    Private Sub fp_FillActExpItems()
        Dim dt As New DataTable
        Dim ls_Sql As String
        Dim ls_ProjCtrlItems As String
        ' The Jet branch joins text with & and handles nulls with iif/isnull, while the other
        ' branch uses + with ISNULL and CONVERT. Each branch yields one string per row in the form
        ' "id |. description |. Service |. cost rate", and a null rate becomes '0', so readers of
        ' the list must split on " |. ".
        If UCase(Session("gs_DataProvider")) = "JET" Then
            ls_Sql = "SELECT Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. ' & 'Service'  " & _
                        "& ' |. ' & iif(isnull(Activity.AC_CostRate),'0',Activity.AC_CostRate) as ID FROM Activity "
        Else
            ls_Sql = "SELECT Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + 'Service' " & _
                        "+ ' |. ' + CONVERT(VARCHAR(40),ISNULL(Activity.AC_CostRate,0)) as ID FROM Activity  "
        End If

        'user control

        If Session("giVB_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ' The restricted path runs only when employee control is not skipped, security is on
            ' and the user is not SUPERVISOR. Every other user takes the admin branch below.
            ls_ProjCtrlItems = gf_GetProjectCtrlItems(2, Me.txtProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
            ' If project-on-employee control is off, or the project returns no control items, only
            ' activities assigned to the user through EmployeeControl type 2 are listed. Otherwise
            ' an activity must appear in both the user's list and this project's ProjectControl
            ' list.
            If Session("giVB_AllowPConEC") = False Or ls_ProjCtrlItems = "" Then
                ls_Sql = ls_Sql + " INNER JOIN EmployeeControl ON Activity.ActivityID= EmployeeControl.ControlID "
                ls_Sql += " WHERE (EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND (EmployeeControl.ControlType=2) "
                ls_Sql += "AND (Activity.IsInActive<>-1)"
            Else
                ls_Sql = ls_Sql + " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                ls_Sql = ls_Sql + " INNER JOIN ProjectControl ON Activity.ActivityID = ProjectControl.ControlID "

                ls_Sql += " WHERE (EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND (EmployeeControl.ControlType=2) "
                ls_Sql += " AND (Activity.IsInActive<>-1) "
                ' Quotes in the project id are doubled so the id stays inside the string literal.
                ls_Sql += " AND (ProjectControl.Controltype=2 AND ProjectControl.ProjectID='" & Replace(Me.txtProj.Text.Trim, "'", "''") & "') "
            End If
        Else    'Admin..
            ls_ProjCtrlItems = gf_GetProjectCtrlItems(2, Me.txtProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
            ' A result other than "" or "0" means the project limits its activities, so only its
            ' ProjectControl type 2 entries are listed. Otherwise every active activity is listed.
            If Not ls_ProjCtrlItems = "" And Not ls_ProjCtrlItems = "0" Then
                ls_Sql += " WHERE (Activity.IsInActive <> -1) AND ActivityID IN(SELECT ControlID FROM ProjectControl WHERE ProjectControl.ProjectID='" & Replace(Me.txtProj.Text.Trim, "'", "''") & "' AND ProjectControl.ControlType=2) "
            Else
                ls_Sql += " WHERE (Activity.IsInActive <> -1) "

            End If

        End If
        Dim sFilters As String
        ' The per-user ACTIVITY_FILTERS setting is inserted into the IN list unchanged, so it must
        ' already hold comma-separated, quoted ids. It applies only when chkFilters is checked and
        ' the setting is non-empty. Every branch above ends in a WHERE clause, so appending AND is
        ' valid.
        sFilters = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_FILTERS", "", True, UCase(Session("gs_UserID")))
        If Me.chkFilters.Checked = True Then
            If sFilters <> "" Then
                ls_Sql += " AND Activity.ActivityID IN (" & sFilters & ") "
            End If
        End If
        ' UNION, not UNION ALL, drops duplicate strings. The expense half below repeats the
        ' activity logic with control type 3 and the Expense table.
        ls_Sql += " UNION "

        If UCase(Session("gs_DataProvider")) = "JET" Then
            ls_Sql += "SELECT Expense.ExpID & ' |. ' & Expense.ExpDescription & ' |. ' & 'Expense' & ' |. ' & iif(isnull(Expense.ExpCost),'0',Expense.ExpCost) AS ID FROM Expense "
        Else
            ls_Sql += "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + 'Expense' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Expense.ExpCost,0)) AS ID FROM Expense "

        End If

        If Session("giVB_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ls_ProjCtrlItems = gf_GetProjectCtrlItems(3, Me.txtProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
            If Session("giVB_AllowPConEC") = False Or ls_ProjCtrlItems = "" Then
                'user control
                ls_Sql += " INNER JOIN EmployeeControl ON Expense.ExpID= EmployeeControl.ControlID "
                ls_Sql += " WHERE (EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND (EmployeeControl.ControlType=3) "
                ls_Sql += "AND  (Expense.IsInActive<>-1) "
            Else
                ls_Sql = ls_Sql + " INNER JOIN EmployeeControl ON Expense.ExpID= EmployeeControl.ControlID "
                ls_Sql = ls_Sql + " INNER JOIN ProjectControl ON Expense.ExpID = ProjectControl.ControlID "

                ls_Sql += " WHERE (EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND (EmployeeControl.ControlType=3) "
                ls_Sql += " AND (Expense.IsInActive<>-1) "
                ls_Sql += " AND (ProjectControl.Controltype=3 AND ProjectControl.ProjectID='" & Replace(Me.txtProj.Text.Trim, "'", "''") & "') "
            End If
        Else    'Admin..
            ls_ProjCtrlItems = gf_GetProjectCtrlItems(3, Me.txtProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
            If Not ls_ProjCtrlItems = "" And Not ls_ProjCtrlItems = "0" Then
                ls_Sql += " WHERE ((Expense.IsInActive <> -1) AND ExpID IN(SELECT ControlID FROM ProjectControl WHERE ProjectControl.ProjectID='" & Replace(Me.txtProj.Text.Trim, "'", "''") & "' AND ProjectControl.ControlType=3)) "
            Else
                ls_Sql += " WHERE (Expense.IsInActive <> -1) "

            End If

        End If

        ' EXPENSE_FILTERS is appended after the expense WHERE clause, so it narrows only the
        ' second SELECT of the union.
        sFilters = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EXPENSE_FILTERS", "", True, UCase(Session("gs_UserID")))

        If Me.chkFilters.Checked = True Then
            If sFilters <> "" Then
                ls_Sql += " AND Expense.ExpID IN (" & sFilters & ") "
            End If
        End If

        ' The list is kept in session rather than bound here, so other handlers on the page can
        ' read it.
        dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ls_Sql, 1, 50, 1000, True)
        Session("VBActivityExpense") = dt
    End Sub

    Private Sub fp_fillGridVendorBillItems(ByVal sVendorBillID As String, Optional ByVal PageNumber As Integer = 0)
        Dim sSql As String = String.Empty
        Dim sSortExpr As String
        Dim dt As DataTable
        Dim jCtr As Integer
        Dim dcolAmount As DataColumn
        Dim gVendorBill As Guid
        Dim sVendorBillGuid As String = String.Empty

        ' Only text that parses as a GUID is used. Empty or invalid input leaves sVendorBillGuid
        ' empty, and both halves then get WHERE 1=2, which binds an empty grid with the full
        ' column set. Format "D" gives hyphenated digits without braces; the braces are added
        ' below.
        If sVendorBillID <> "" AndAlso Guid.TryParse(sVendorBillID, gVendorBill) Then
            sVendorBillGuid = gVendorBill.ToString("D")
        End If

        ' The total is cleared so the loop below starts fresh instead of adding to the previous
        ' bind's sum.
        Session("VBTotAmt") = Nothing

        If UCase(Session("gs_DataProvider")) = "JET" Then
            ' Both halves of the UNION ALL must list the same columns in the same order. Expense
            ' rows are tagged IsService and Type '0' and time entries '1', and ItemID matches the
            ' "id |. kind" prefix of the item list strings.
            sSql = "SELECT ExpenseLog.ELID as gID, ExpenseLog.ExpID & ' |. '& 'Expense' as ItemID,'0' as IsService, ExpenseLog.ProjectID as ProjectID, " & _
                        "ExpenseLog.ELDescription as Description, ExpenseLog.ELCost as Cost, " & _
                        "ExpenseLog.ELDate as dDate, ExpenseLog.ELUnits as Units, ExpenseLog.ELBilled AS BillStatus,  " & _
                        "ExpenseLog.VendorBillID as VendorBillID, ExpenseLog.ELMemo as bMemo,'0' AS Type, ExpenseLog.ELBillable as Billable,ExpenseLog.ELXtra AS Xtra,ApprovedBy,ApprovalStatus, ELPosted as Approved, EmployeeID , Classification,ELMarkUp as MarkUp " & _
                        ",IncomeAccountID,ExpenseAccountID,ClassID " & _
                        ",PurchaseTaxRate " & _
                        "FROM ExpenseLog "
        Else
            sSql = "SELECT ExpenseLog.ELID as gID, ExpenseLog.ExpID + ' |. '+ 'Expense' as ItemID,'0' as IsService, ExpenseLog.ProjectID as ProjectID, " & _
                      "ExpenseLog.ELDescription as Description, ExpenseLog.ELCost as Cost, " & _
                      "ExpenseLog.ELDate as dDate, ExpenseLog.ELUnits as Units, ExpenseLog.ELBilled AS BillStatus,  " & _
                      "ExpenseLog.VendorBillID as VendorBillID, ExpenseLog.ELMemo as bMemo,'0' AS Type,ExpenseLog.ELBillable as Billable, ExpenseLog.ELXtra AS Xtra, ApprovedBy,ApprovalStatus, ELPosted as Approved, EmployeeID , Classification, ELMarkUp as MarkUp " & _
                      ",IncomeAccountID,ExpenseAccountID,ClassID " & _
                      ",PurchaseTaxRate " & _
                      "FROM ExpenseLog "

        End If

        If sVendorBillGuid = "" Then
            sSql += "WHERE 1=2 "    'display blank grid...
        Else
            sSql += "WHERE ExpenseLog.VendorBillID ="
            ' SQL compares against a quoted, braced GUID string, while Jet needs the {guid {...}}
            ' literal form.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = sSql + " '{" & sVendorBillGuid & "}' "
            Else 'JET
                sSql = sSql + " {guid {" & sVendorBillGuid & "}} "
            End If
        End If

        If UCase(Session("gs_DataProvider")) = "JET" Then
            sSql += "UNION ALL "

            sSql += "SELECT TimeEntry.TEID as gID, TimeEntry.ActivityID & ' |. '& 'Service' as ItemID,'1' as IsService,TimeEntry.ProjectID as " & _
                        "ProjectID, TimeEntry.TEDescription as Description,  " & _
                        "TimeEntry.TECostRate as Cost, TimeEntry.TEDate as dDate, " & _
                        "TimeEntry.aHours as Units, TimeEntry.TEBillStatus AS BillStatus, " & _
                        "TimeEntry.VendorBillID as  VendorBillID, TimeEntry.TEMemo as bMemo, '1' AS Type, TimeEntry.TEBill as Billable,TimeEntry.TEXtraWork AS Xtra,ApprovedBy, ApprovalStatus, TEPosted as Approved,EmployeeID,Classification,0 as MarkUp"
            sSql += ",IncomeAccountID,ExpenseAccountID,ClassID  "
            ' Time entries have no purchase tax rate or markup, so constants stand in for them.
            ' The tax rate is typed as a number (CDBL(0) in Jet, 0.00 otherwise) so it lines up
            ' with the expense column.
            sSql += ",CDBL(0) As PurchaseTaxRate "
            sSql += " FROM TimeEntry "

        Else
            sSql += "UNION ALL "

            sSql += "SELECT TimeEntry.TEID as gID, TimeEntry.ActivityID + ' |. '+ 'Service' as ItemID,'1' as IsService,TimeEntry.ProjectID as " & _
                        "ProjectID, TimeEntry.TEDescription as Description,  " & _
                        "TimeEntry.TECostRate as Cost, TimeEntry.TEDate as dDate, " & _
                        "TimeEntry.aHours as Units, TimeEntry.TEBillStatus AS BillStatus, " & _
                        "TimeEntry.VendorBillID as  VendorBillID, TimeEntry.TEMemo as bMemo, '1' AS Type, TimeEntry.TEBill as Billable,TimeEntry.TEXtraWork AS Xtra,ApprovedBy, ApprovalStatus, TEPosted as Approved,EmployeeID,Classification,0 as MarkUp"
            sSql += ",IncomeAccountID,ExpenseAccountID,ClassID  "
            sSql += ",0.00 As PurchaseTaxRate "
            sSql += " FROM TimeEntry "
        End If
        If sVendorBillGuid = "" Then    'display blank grid...
            sSql += "WHERE 1=2;"
        Else
            sSql += "WHERE TimeEntry.VendorBillID ="
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = sSql + "'{" & sVendorBillGuid & "}' "
            Else 'JET
                sSql = sSql + "{guid {" & sVendorBillGuid & "}};"
            End If
        End If
        dt = Nothing

        ' PageNumber and a page size of 10 are passed with the session's MaximumRecords. A Nothing
        ' result skips binding and leaves the grid as it was.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, PageNumber, 10, Session("MaximumRecords"), True)
        If Not dt Is Nothing Then

            sSortExpr = ""
            ' ELUnits and aHours are text columns in the company database, so Units reads as text:
            ' Convert makes the product a number.
            sSortExpr = "Convert(Units, 'System.Double')*Cost"
            ' The DataTable computes Amount per row. For example, Units "2.5" and Cost 40 give
            ' Amount 100.
            dcolAmount = New DataColumn("Amount", Type.GetType("System.Double"), sSortExpr)  'need compute...
            dt.Columns.Add(dcolAmount)

            ' The total sums Amount over every row in dt and is shown in the current culture's
            ' currency format.
            For jCtr = 0 To dt.Rows.Count - 1
                Session("VBTotAmt") += dt.Rows(jCtr).Item("Amount")
            Next
            Me.lblTotalVBAmount.Visible = True
            Me.lblTotalVBAmount.Text = "Total Amount: " & Format(Session("VBTotAmt"), "C")

            If PageNumber = 0 Then
                gridVendorBillsItems.CurrentPageIndex = 0
            Else
                gridVendorBillsItems.CurrentPageIndex = PageNumber
            End If
            ' This matches the page size of 10 passed to gf_GetDataTable above.
            gridVendorBillsItems.PageSize = 10
            gridVendorBillsItems.DataSource = dt
            gridVendorBillsItems.DataBind()

            'Call procedure whether to show submit image or not
            fp_BindSubmitImages(dt)

            ' Colouring reads the bound grid items, so it must follow DataBind.
            fp_ColorCoding()
            fp_GetVendorBillIDJetSql(sVendorBillID)
        End If

    End Sub
    ''' <summary>
    ''' Unchecked chkBillable rows take the non-billable colour whatever their status. Only billable
    ''' rows are coloured by bill status.
    ''' </summary>
    Private Sub fp_ColorCoding()
        Dim sStatus As String = String.Empty, Display As Boolean
        Dim iRowCount As Short = Me.gridVendorBillsItems.Items.Count - 1
        Dim i As Short

        For i = 0 To iRowCount

            Display = DirectCast(Me.gridVendorBillsItems.Items(i).FindControl("chkBillable"), CheckBox).Checked

            If Display = False Then
                Me.gridVendorBillsItems.Items(i).ForeColor = mdlGProc.gColor_NonBillableGridRowTextColor
            Else
                ' Column 19 is read by position, so it must remain the bill status column in the
                ' grid markup. The grid renders an empty status as "&nbsp;", so that value is
                ' treated like N or L.
                sStatus = Me.gridVendorBillsItems.Items(i).Cells(19).Text

                If sStatus = "N" Or sStatus = "L" Or sStatus = "&nbsp;" Then
                    Me.gridVendorBillsItems.Items(i).ForeColor = mdlGProc.gColor_DefaultGridRowTextColor
                Else
                    ' Any status other than N, L or blank marks the row as billed and adds a
                    ' tooltip.
                    Me.gridVendorBillsItems.Items(i).ForeColor = mdlGProc.gColor_BilledGridRowTextColor
                    Me.gridVendorBillsItems.Items(i).ToolTip = "Billed Entry"
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' String.Concat with "" turns Nothing into an empty string, which falls to Case Else and hides
    ''' the image. Cases "1" to "4" are empty and only pass control past End Select, where the image
    ''' is shown; for example, "2" shows ~/Theme/CustomImages/2.png.
    ''' </summary>
    Private Sub fp_BindShowSubmitImageForVB(ByVal pApprovalStatus As String)
        Dim sApprovalStatus As String
        sApprovalStatus = String.Concat(pApprovalStatus, "")
        Select Case sApprovalStatus
            Case "1"

            Case "2"

            Case "3"

            Case "4"

            Case Else
                GoTo lblSkip
        End Select
        Me.imgSubmitVB.ImageUrl = "~/Theme/CustomImages/" + pApprovalStatus + ".png"
        Me.imgSubmitVB.Visible = True
        Exit Sub
lblSkip:
        Me.imgSubmitVB.Visible = False


    End Sub
    ''' <summary>
    ''' Table rows and grid items are paired by the same index, so item j is assumed to come from
    ''' row j. The loop stops once the index reaches the grid's item count, and any extra rows in
    ''' the table are ignored.
    ''' </summary>
    Private Sub fp_BindSubmitImages(ByRef dt As DataTable)
        Dim jCtr As Integer
        Dim imgSubmit As Image
        For jCtr = 0 To dt.Rows.Count - 1

            If Me.gridVendorBillsItems.Items.Count = jCtr Then
                Exit For
            End If

            imgSubmit = CType(Me.gridVendorBillsItems.Items(jCtr).FindControl("imgSubmit"), Image)

            ' Appending "" turns a DBNull status into "", which falls to Case Else and hides that
            ' row's image.
            Select Case (dt.Rows(jCtr).Item("ApprovalStatus") & "")
                Case "1", "2", "3", "4"
                    If Not imgSubmit Is Nothing Then
                        imgSubmit.ImageUrl = "../Theme/CustomImages/" & dt.Rows(jCtr).Item("ApprovalStatus") & "" & ".png"
                        ' The status is compared to integers through late binding, so "3" matches
                        ' Case 3. That row gets 3.png and the "Forwarded Line Item" tooltip.
                        Select Case dt.Rows(jCtr).Item("ApprovalStatus")
                            Case 1
                                imgSubmit.ToolTip = "Submitted Line Item"
                            Case 2
                                imgSubmit.ToolTip = "Approved Line Item"
                            Case 3
                                imgSubmit.ToolTip = "Forwarded Line Item"
                            Case 4
                                imgSubmit.ToolTip = "Rejected Line Item"
                        End Select
                    End If
                Case Else
                    If Not imgSubmit Is Nothing Then
                        ' This looks up the same imgSubmit control found above and hides it for
                        ' rows without a status of 1 to 4.
                        CType(Me.gridVendorBillsItems.Items(jCtr).FindControl("imgSubmit"), Image).Visible = False
                    End If
            End Select

        Next
    End Sub


#End Region

End Class
