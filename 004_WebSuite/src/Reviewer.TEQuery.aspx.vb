' Part of the Reviewer page: it decorates the reviewer grid rows and builds the SQL text that
' selects time entries for that grid. fp_BindTypeImages walks f_DT and grdReviewer side by side,
' so it relies on grid item i showing data row i. ff_getTEQuery builds the column list, with
' amount formulas that differ between the SQL provider and the other provider, and then a WHERE
' clause from the date range, filter check boxes, session permissions, the View By choice and
' posted search data. The WHERE text, without the posted search filter, is also kept in
' Session("TERevSqlWhere").
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Services
Imports System.Web.Script.Services
Imports BQTimeLock2015Netx64


Partial Public Class Reviewer
    Inherits BasePage

    ''' <summary>
    ''' Sets each grid row's type icon, and the tooltip of its ItemID cell, from the Type column of
    ''' the matching f_DT row. It stops early when the grid has fewer items than the table, so a
    ''' paged or partly bound grid is handled without an index error.
    ''' </summary>
    Public Sub fp_BindTypeImages()
        Dim dgItem As DataGridItem = Nothing
        Dim i As Integer
        Dim imgCntrl As Image
        Dim lsType As String = ""

        For i = 0 To f_DT.Rows.Count - 1
            If grdReviewer.Items.Count = i Then Exit For

            imgCntrl = grdReviewer.Items(i).FindControl("imgType")

            ' Only the exact text "Time" selects the time icon. Any other Type, including an empty
            ' one, is treated as an expense row.
            Select Case "" & f_DT.Rows(i).Item("Type")
                Case "Time"
                    If imgCntrl IsNot Nothing Then
                        imgCntrl.ImageUrl = "~/Theme/CustomImages/time16x16.png"
                        imgCntrl.ToolTip = "Time"

                        ' For time rows the ItemID tooltip is set only when the image control was
                        ' found. The session's custom activity label is used when it is not empty,
                        ' and "Activity" otherwise.
                        If ("" & Session("Activity_CustomLabel")) <> "" Then
                            grdReviewer.Items(i).Cells(GetDataGridBoundColumnIndexByName(grdReviewer, "ItemID")).ToolTip = "" & Session("Activity_CustomLabel")
                        Else
                            grdReviewer.Items(i).Cells(GetDataGridBoundColumnIndexByName(grdReviewer, "ItemID")).ToolTip = "Activity"
                        End If

                    End If

                Case Else
                    If imgCntrl IsNot Nothing Then 'EC record
                        imgCntrl.ImageUrl = "~/Theme/CustomImages/expenselog16x16.png"
                        imgCntrl.ToolTip = "Expense"
                    End If

                    ' For expense rows the ItemID tooltip is set even when no image control
                    ' exists. The session's custom label is used first, with "Expense" as the
                    ' fallback.
                    If ("" & Session("EC_CustomLabel")) <> "" Then
                        grdReviewer.Items(i).Cells(GetDataGridBoundColumnIndexByName(grdReviewer, "ItemID")).ToolTip = "" & Session("EC_CustomLabel")
                    Else
                        grdReviewer.Items(i).Cells(GetDataGridBoundColumnIndexByName(grdReviewer, "ItemID")).ToolTip = "Expense"
                    End If


            End Select

        Next
    End Sub

    ''' <summary>
    ''' Returns the full time-entry SELECT with its WHERE clause, or an empty string if any step
    ''' throws. When pGetSearchQuery is True, the text starts with an outer "SELECT * FROM (" so the
    ''' caller can wrap it.
    ''' </summary>
    Private Function ff_getTEQuery(Optional ByVal pGetSearchQuery As Boolean = False) As String
        Dim lsSQLQuery As String = ""
        Dim lsSqlWhere As String = String.Empty

        Try
            If pGetSearchQuery Then
                lsSQLQuery = " SELECT * FROM ( "
            End If
            ' MU turns the WUD factor into a percentage markup. For example, WUD 1.1 gives
            ' 1.1*100-100 = 10.
            lsSQLQuery = lsSQLQuery & "  SELECT 'Time' as TYPE,TimeEntry.TEID as ID, TimeEntry.EmployeeID as EmployeeID,  TimeEntry.ProjectID as ProjectID,TimeEntry.ProjectName as ProjectName,TimeEntry.ActivityID as ItemID,  TimeEntry.TEHours as Units, TimeEntry.TEDescription as Description,  TimeEntry.TEDate as dDate, TimeEntry.TEBill as Billed,  TimeEntry.TECostRate as CRate, TimeEntry.TEBillRate as BRate, TimeEntry.ApprovalStatus  as ApprovalStatus, TimeEntry.ApprovedBy as ApprovedBy, TimeEntry.TEPosted as Approved,  TransactionTable.TransactionInvNum as InvNum, TimeEntry.TEBillStatus as BillStatus, TEMemoExists as MemoExists, ShowMemoOnInvoice, ShowMemoOnJournal,TimeEntry.VendorBillID as VendorBillID,TimeEntry.CreatedOn,TEMemo AS Memo22,   TimeEntry.Other1, TimeEntry.Other2, TimeEntry.Other3,TimeEntry.Other4, TimeEntry.Other5, TimeEntry.Other6, WUD*100-100 as MU,"


            Dim numFormat As String
            ' Commas in the session number format become periods, and the result is used as the
            ' FORMAT pattern in the non-SQL amount expressions.
            numFormat = CStr(Session("NumberFormat")).Replace(",", ".")
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                'In case of SQL provider - the Round() function rounds value up/down depending on 5.00000 after the last decimal digit specified
                'In case of Access the value is just truncated to the specified number of the decimal digits - without rounding happens
                'So - CAST()function is added to avoid the truncation issue in case of SQL
                lsSQLQuery = lsSQLQuery & " ROUND(CAST(((TEBillRate*TEHours*WUD )+"
                ' ChgAmount is rate*hours*WUD plus the same product times the sum of the three tax
                ' percentages over 100. For example, rate 100, hours 2, WUD 1.1 and taxes 5, 0 and
                ' 0 give 220 + 11 = 231, which is then rounded to No_Decimals places.
                lsSQLQuery = lsSQLQuery & "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                lsSQLQuery = lsSQLQuery & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") AS ChgAmount "
                lsSQLQuery = lsSQLQuery & " ,ROUND(CAST(((TEBillRate*TEHours )+"
                ' TEELAmount uses the same formula without WUD. With the same inputs, 200 + 10 =
                ' 210.
                lsSQLQuery = lsSQLQuery & "(TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                lsSQLQuery = lsSQLQuery & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") AS TEELAmount "
            Else
                'Ticket #1551 - for non SQL (Access)
                lsSQLQuery = lsSQLQuery & " CDbl(FORMAT(((TEBillRate*TEHours*WUD )+"
                ' On the non-SQL provider, FORMAT rounds the value to the session pattern and
                ' returns text, and CDbl turns that text back into a number so the column stays
                ' numeric.
                lsSQLQuery = lsSQLQuery & "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                lsSQLQuery = lsSQLQuery & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))),'" + numFormat + "')) AS ChgAmount "
                lsSQLQuery = lsSQLQuery & ", CDbl(FORMAT(((TEBillRate*TEHours )+"
                lsSQLQuery = lsSQLQuery & "(TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                lsSQLQuery = lsSQLQuery & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))),'" + numFormat + "')) AS TEELAmount "
            End If

            lsSQLQuery = lsSQLQuery & " , TimeEntry.TEXtraWork as Xtra, TimeEntry.TEOT as OT, TimeEntry.TECompTime as CT, "
            lsSQLQuery = lsSQLQuery & "TimeEntry.TEFlag1 as Flag1, TimeEntry.TEFlag2 as Flag2, TimeEntry.TEFlag3 as Flag3, "
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' CAmount is the cost rate times aHours, not TEHours, and is rounded the same way
                ' as the amounts above.
                lsSQLQuery = lsSQLQuery & "ROUND(CAST(TimeEntry.TECostRate*TimeEntry.aHours AS DECIMAL(14,4))," & Session("No_Decimals") & ") as CAmount,"
            Else
                lsSQLQuery = lsSQLQuery & "CDbl(FORMAT(TimeEntry.TECostRate*TimeEntry.aHours,'" + numFormat + "')) as CAmount,"
            End If
            lsSQLQuery = lsSQLQuery & " TimeEntry.HasLinkedFiles "

            'TE Classification
            lsSQLQuery = lsSQLQuery & " ,TimeEntry.Classification "
            lsSQLQuery = lsSQLQuery & ", TimeEntry.aHours AS AHours "

            ' TimeEntry rows without a transaction or vendor bill are kept by the LEFT JOINs. The
            ' INNER JOIN to Project drops any entry whose ProjectID has no matching project.
            lsSQLQuery = lsSQLQuery & " FROM ((" _
                                    & "TimeEntry  " _
                                    & "LEFT JOIN TransactionTable ON TimeEntry.TransactionID =  " _
                                    & "TransactionTable.TransactionID" _
                                    & ") INNER JOIN Project ON Project.ProjectID=TimeEntry.ProjectID) LEFT JOIN VendorBill ON " _
                                    & "VendorBill.VendorBillID=TimeEntry.VendorBillID "

            lsSqlWhere = " WHERE (TimeEntry.TEDate between "
            ' The raw date text is stored in page fields before it is converted, so other code on
            ' the page can read the same range.
            fs_tempdatefrom = Me.txtDateFrom.Text
            fs_tempdateto = Me.txtDateTo.Text


            If UCase(Session("gs_DataProvider")) <> "SQL" Then
                ' The non-SQL provider uses #-delimited date literals, so any # returned by
                ' MakeUSDATE is removed before the dates are wrapped.
                lsSqlWhere = lsSqlWhere & "#" & ("" & MakeUSDATE(fs_tempdatefrom, False)).Replace("#", "") & "# AND " _
                        & "#" & ("" & MakeUSDATE(fs_tempdateto, False)).Replace("#", "") & "#)"
            Else
                ' The SQL provider uses quoted date strings, so single quotes are doubled.
                lsSqlWhere = lsSqlWhere & "'" & ("" & MakeUSDATE(fs_tempdatefrom, False)).Replace("'", "''") & "' AND " _
                        & "'" & ("" & MakeUSDATE(fs_tempdateto, False)).Replace("'", "''") & "')"
            End If


            ' Each checked box adds another AND condition. Opposite pairs, such as billed and
            ' unbilled, both checked, cannot both be true, so together they return no rows.
            If Me.chkBilledOnly.Checked = True Then
                lsSqlWhere = lsSqlWhere & " AND (TimeEntry.TEBillStatus = 'P') "
            End If
            If Me.chkUnBilledOnly.Checked = True Then
                lsSqlWhere = lsSqlWhere & " AND (TimeEntry.TEBillStatus IS NULL OR TimeEntry.TEBillStatus <> 'P') "
            End If
            If Me.chkApprovedOnly.Checked = True Then
                ' Approved and unapproved are tested against the value -1 in TEPosted, and
                ' billable and non-billable against -1 and 0 in TEBill.
                lsSqlWhere = lsSqlWhere & " AND (TimeEntry.TEPosted = -1) "
            End If
            If Me.chkUnApprovedOnly.Checked = True Then
                lsSqlWhere = lsSqlWhere & " AND (TimeEntry.TEPosted <> -1) "
            End If
            If Me.chkSubmittedOnly.Checked = True Then
                lsSqlWhere = lsSqlWhere & " AND (TimeEntry.ApprovalStatus = 1 ) "
            End If
            If Me.chkUnSubmittedOnly.Checked = True Then
                lsSqlWhere = lsSqlWhere & " AND ((TimeEntry.ApprovalStatus IS NULL) OR (TimeEntry.ApprovalStatus = 0)) "
            End If

            If Me.chkRejectedOnly.Checked = True Then
                lsSqlWhere = lsSqlWhere & " AND (TimeEntry.ApprovalStatus = 4) "
            End If
            'Ticket #1518
            If Me.Chck_ShowVendorBills.Checked Then
                lsSqlWhere = lsSqlWhere & " AND (TimeEntry.VendorBillID is not null) "
            End If
            If Me.Chck_ShowBillableOnly.Checked Then
                lsSqlWhere = lsSqlWhere & " AND (TimeEntry.TEBill=-1) "
            End If
            If Me.Chck_ShowNonBillableOnly.Checked Then
                lsSqlWhere = lsSqlWhere & " AND (TimeEntry.TEBill=0) "
            End If

            ' When this session flag is False, the user sees only their own entries. With the
            ' manager flag set, they also see entries of employees whose EmpManager is the user.
            If Session("giTERUDNUrTEs") = False Then ' user can only see his TEs
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    lsSqlWhere = lsSqlWhere & " AND ((TimeEntry.EmployeeID = '" & Session("gs_UserID").ToString & "') OR (TimeEntry.EmployeeID IN (SELECT EmployeeID FROM Employee WHERE EmpManager='" & Session("gs_UserID").ToString & "'))) "
                Else
                    lsSqlWhere = lsSqlWhere & " AND (TimeEntry.EmployeeID = '" & Session("gs_UserID").ToString & "') "
                End If
            End If
            ' The View By text is compared with the session's custom labels plus a suffix. A
            ' project label "Project" matches "Projects" or "Project Groups", and these modes,
            ' like both client modes, filter ProjectID by the list from ff_GetEmpQuery.
            If ((Me.cmbViewBy.Text) = Session("gs_Project_CusLabels_0") & "s" Or (Me.cmbViewBy.Text) = Session("gs_Project_CusLabels_0") & " Groups") Then
                lsSqlWhere = lsSqlWhere & " AND TimeEntry.ProjectID IN (" + ff_GetEmpQuery() + ") "
            ElseIf ((Me.cmbViewBy.Text) = Session("Client_CustomLabel") & "s") Then
                lsSqlWhere = lsSqlWhere & " AND TimeEntry.ProjectID IN (" + ff_GetEmpQuery() + ") "

            ElseIf ((Me.cmbViewBy.Text) = Session("Client_CustomLabel") & " Groups") Then
                lsSqlWhere = lsSqlWhere & " AND TimeEntry.ProjectID IN (" + ff_GetEmpQuery() + ") "

            ElseIf (Me.cmbViewBy.Text = "Approved By") Then
                ' Approved By mode keeps only ApprovalStatus 2. It adds an ApprovedBy range only
                ' when both the From and To boxes are filled, and the range is compared as text.
                lsSqlWhere = lsSqlWhere & " AND TimeEntry.ApprovalStatus=2 "
                If Me.txtFrom.Text <> "" And Me.txtTo.Text <> "" Then
                    lsSqlWhere = lsSqlWhere & " AND (TimeEntry.ApprovedBy Between '" & Me.txtFrom.Text.Replace("'", "''") & "' and  '" & Me.txtTo.Text.Replace("'", "''") & "')"
                End If

            Else
                ' Any other View By choice filters EmployeeID, not ProjectID, by the
                ' ff_GetEmpQuery list.
                lsSqlWhere = lsSqlWhere & " AND TimeEntry.EmployeeID IN (" + ff_GetEmpQuery() + ") "
            End If

            ' This ViewState flag further limits rows to the user's own entries, or to entries on
            ' projects whose EmployeeID is the user.
            If ViewState("giViewTEndExpForProjsImanage") = True Then
                'Show only TEs that are created by me or assigned to any Project that I manage. 
                lsSqlWhere = lsSqlWhere & " AND ( TimeEntry.EmployeeID='" & Session("gs_UserID").ToString & "'  OR (TimeEntry.ProjectID IN (SELECT ProjectID FROM Project WHERE EmployeeID='" & Session("gs_UserID").ToString & "'))) "
            End If


            ' The WHERE text is saved here, before the posted search filter is added, so the
            ' stored clause never includes the UID or search condition.
            Session("TERevSqlWhere") = lsSqlWhere

            'issue 319 | begin
            Dim sPostData As String = IIf(Request.Form(postEventArgumentID) Is Nothing, String.Empty, Request.Form(postEventArgumentID))
            ' Posted text that contains "UID:" selects one entry by the TEID after the first
            ' marker. Any other non-empty text is passed to WSSearch to build extra conditions.
            If sPostData <> String.Empty Then
                If sPostData.Contains("UID:") Then
                    lsSqlWhere = lsSqlWhere & " AND TEID = '" & sPostData.Split(New String() {"UID:"}, StringSplitOptions.None)(1).Replace("'", "''") & "'"
                Else
                    Dim db = New clsSearch.WSSearch(clsSearch.enModule.TimeEntry)
                    lsSqlWhere = db.AddWhereClause(lsSqlWhere, sPostData, True)
                End If
            End If
            'issue 319 | end

            lsSQLQuery = lsSQLQuery & lsSqlWhere
            Return lsSQLQuery

        Catch ex As Exception
            ' Any exception, including a missing session value in the ToString or CStr calls,
            ' gives an empty string instead of partial SQL.
            Return String.Empty
        End Try

    End Function


End Class
