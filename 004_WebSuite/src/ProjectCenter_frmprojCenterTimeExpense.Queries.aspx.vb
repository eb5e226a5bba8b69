Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Web.Mail
Imports Microsoft.VisualBasic
Imports BTObjects

Partial Public Class ProjectCenter_frmprojCenterTimeExpense
    Inherits BasePage



    Private Function ff_getTEQuery() As String
        Dim ls_query As String = ""
        Dim ls_ChgAmount As String = ""
        Dim ls_whereClause As String = String.Empty
        Try

            ' Builds the Time half of the reviewer data. Its aliases (TYPE, ID, Units, dDate,
            ' BillStatus, ChgAmount, Xtra, OT, CT and others) match ff_getELQuery, so both result
            ' sets share one column layout.
            ls_query = "  SELECT 'Time' as TYPE,TimeEntry.TEID as ID, TimeEntry.EmployeeID as EmployeeID, "
            ls_query &= " TimeEntry.ProjectID as ProjectID, TimeEntry.ActivityID as ItemID, "
            ls_query &= " TimeEntry.TEHours as Units, TimeEntry.TEDescription as Description, "
            ls_query &= " TimeEntry.TEDate as dDate, TimeEntry.TEBill as Billed, "
            ls_query &= " TimeEntry.TECostRate as CRate, TimeEntry.TEBillRate as BRate, TimeEntry.ApprovalStatus "
            ls_query &= " as ApprovalStatus, TimeEntry.ApprovedBy as ApprovedBy, TimeEntry.TEPosted as Approved, "
            ls_query &= " TransactionTable.TransactionInvNum as InvNum, TimeEntry.TEBillStatus as BillStatus, TEMemoExists as MemoExists, "
            ls_query &= "ShowMemoOnInvoice, ShowMemoOnJournal,TimeEntry.VendorBillID as VendorBillID,CreatedOn,TEMemo AS Memo22,  " 'v8.0 getting from TE memo and not Laborcode
            ls_query &= " TimeEntry.Other1, TimeEntry.Other2, TimeEntry.Other3," 'GLCode Modification
            ls_query &= "TimeEntry.Other4, TimeEntry.Other5, TimeEntry.Other6, "
            ' MU turns the WUD multiplier into a percentage markup. For example, WUD 1.25 gives
            ' 1.25*100-100 = 25.
            ls_query &= "WUD*100-100 as MU,"
            ' ChgAmount is rate times hours times WUD, plus the three tax percentages applied to
            ' that amount. For example, BillRate 100, 2 hours, WUD 1.1 and taxes 5, 0 and 0 give
            ' 220 + 220*5/100 = 231. Only the SQL branch casts to DECIMAL(14,4) and rounds to
            ' Session("No_Decimals") places.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_query &= " ROUND(CAST(((TEBillRate*TEHours*WUD )+"
                ls_query &= "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                ls_query += "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") AS ChgAmount "
            Else
                ls_ChgAmount = "0.00".Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator)
                ls_query &= " ((TEBillRate*TEHours*WUD )+"
                ls_query &= "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                ls_query &= "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))) AS ChgAmount "
            End If
            ls_query &= " , TimeEntry.TEXtraWork as Xtra, TimeEntry.TEOT as OT, TimeEntry.TECompTime as CT, "
            ls_query &= " TimeEntry.TEFlag1 as Flag1, TimeEntry.TEFlag2 as Flag2, TimeEntry.TEFlag3 as Flag3, TimeEntry.TECostRate*TimeEntry.aHours as CAmount ,TimeEntry.HasLinkedFiles,TimeEntry.Classification,TimeEntry.aHours as aHours"
            ls_query += " FROM TimeEntry  LEFT JOIN TransactionTable ON TimeEntry.TransactionID = " & _
              " TransactionTable.TransactionID "
            ls_whereClause = " WHERE (TimeEntry.TEDate BETWEEN "


            ' Each date goes from text through CDate into day, month and year, then through
            ' gf_ConvertDateToString and CDate again before MakeUSDATE. Unparsable text makes
            ' CDate throw, and the Catch returns an empty query.
            fs_tempdatefrom = gf_ConvertDateToString(CDate(txtDateFrom.Text).Day, _
                CDate(txtDateFrom.Text).Month, CDate(txtDateFrom.Text).Year)
            fs_tempdateto = gf_ConvertDateToString(CDate(txtDateTo.Text).Day, _
               CDate(txtDateTo.Text).Month, CDate(txtDateTo.Text).Year)

            'date filters
            If UCase(Session("gs_DataProvider")) <> "SQL" Then
                ls_whereClause &= "#" & MakeUSDATE(CDate(fs_tempdatefrom), False) & "# AND #" & _
                                MakeUSDATE(CDate(fs_tempdateto), False) & "#)"
            Else
                ls_whereClause &= "'" & MakeUSDATE(CDate(fs_tempdatefrom), False) & "' AND '" & _
                               MakeUSDATE(CDate(fs_tempdateto), False) & "')"
            End If
            'status filters
            If chkBilledOnly.Checked Then
                ls_whereClause &= " AND (TimeEntry.TEBillStatus = 'P') "
            End If
            If chkUnBilledOnly.Checked Then
                ls_whereClause &= " AND (TimeEntry.TEBillStatus IS NULL OR TimeEntry.TEBillStatus <> 'P') "
            End If
            ' TEPosted uses -1 for approved. The ApprovalStatus tests for 1, 4 and null-or-0 match
            ' the SUBMIT, REJECT and UNSUBMIT members of ApprovalTypes.
            If chkApprovedOnly.Checked Then
                ls_whereClause &= " AND (TimeEntry.TEPosted = -1) "
            End If
            If chkUnApprovedOnly.Checked Then
                ls_whereClause &= " AND (TimeEntry.TEPosted <> -1) "
            End If
            If chkSubmittedOnly.Checked Then
                ls_whereClause &= " AND (TimeEntry.ApprovalStatus = 1 ) "
            End If
            If chkUnSubmittedOnly.Checked Then
                ls_whereClause &= " AND ((TimeEntry.ApprovalStatus IS NULL) OR (TimeEntry.ApprovalStatus = 0)) "
            End If
            If chkRejectedOnly.Checked Then
                ls_whereClause &= " AND (TimeEntry.ApprovalStatus = 4) "
            End If
            If Chck_ShowVendorBills.Checked Then
                ls_whereClause &= " AND (TimeEntry.VendorBillID is not null) "
            End If
            If Chck_ShowBillableOnly.Checked Then
                ls_whereClause &= " AND (TimeEntry.TEBill=-1) "
            End If

            If Chck_ShowNonBillableOnly.Checked Then
                ls_whereClause &= " AND (TimeEntry.TEBill=0) "
            End If
            ' Without the read-all right, the user sees only their own entries. With the manager
            ' right on, entries of employees whose EmpManager is the user are added.
            If Session("giTERUDNUrTEs") = False Then ' read only approved time entries
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then 'get manager records as well
                    ls_whereClause &= " AND ((TimeEntry.EmployeeID = '" & Session("gs_UserID").ToString & _
                        "') OR (TimeEntry.EmployeeID IN (SELECT EmployeeID FROM Employee WHERE EmpManager='" & Session("gs_UserID").ToString & "'))) "
                Else
                    ls_whereClause &= " AND (TimeEntry.EmployeeID = '" & Session("gs_UserID").ToString & _
                          "') "
                End If
            End If
            ' The view mode picks what gets filtered. Project views filter ProjectID by
            ' ff_GetEmpQuery's project list, Approved By keeps only ApprovalStatus 2, and every
            ' other mode filters EmployeeID by the employee list.
            If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" _
            Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then

                ls_whereClause &= " AND TimeEntry.ProjectID IN (" & _
                ff_GetEmpQuery() & ") "
            ElseIf cmbViewBy.Text = "Approved By" Then

                ls_whereClause &= " AND TimeEntry.ApprovalStatus=2 "
                ' The ApprovedBy range applies only when both bounds are filled. Quotes are
                ' doubled, so a value containing an apostrophe stays inside its literal.
                If Not txtFrom.Text = "" And Not txtTo.Text = "" Then
                    ls_whereClause &= " AND (TimeEntry.ApprovedBy Between '" & _
                            txtFrom.Text.Replace("'", "''") & "' and  '" & txtTo.Text.Replace("'", "''") & "')"
                End If
            Else
                ls_whereClause &= " AND TimeEntry.EmployeeID IN (" & _
                ff_GetEmpQuery() & ") "
            End If

            ' This flag is read from ViewState rather than Session. When it is on, only projects
            ' whose Project.EmployeeID is the user are kept, on top of every filter above.
            If ViewState("giViewTEndExpForProjsImanage") = True Then
                ls_whereClause &= " AND " & _
                "((TimeEntry.ProjectID IN (SELECT ProjectID FROM Project WHERE EmployeeID='" & Session("gs_UserID").ToString & "'))) "
            End If
            ' The WHERE clause is stored in session before the two strings are joined, and only
            ' when building succeeds.
            Session("TERevSqlWherePC") = ls_whereClause
            ls_query &= ls_whereClause
            ff_getTEQuery = ls_query

        Catch ex As Exception
            ff_getTEQuery = String.Empty

        End Try
    End Function

    ''' <summary>
    ''' Mirrors ff_getTEQuery for ExpenseLog, with the same aliases and checkboxes. OT and CT are
    ''' constant 0 and ChgAmount is read straight from ELChgAmt, so no provider-specific arithmetic
    ''' is needed. The WHERE clause goes to Session("ELRevSqlWherePC").
    ''' </summary>
    Private Function ff_getELQuery() As String
        Dim ls_query As String
        Dim ls_whereClause As String = String.Empty
        Dim ls_date, ls_firstDate, ls_secondDate As String
        Try

            ls_query = "SELECT 'Expense' as TYPE, ExpenseLog.ELID as ID, ExpenseLog.EmployeeID as EmployeeID, "
            ls_query &= "ExpenseLog.ProjectID  as ProjectID, ExpenseLog.ExpID as ItemID, "
            ls_query &= "ExpenseLog.ELUnits  as Units, ExpenseLog.ELDescription as Description, "
            ls_query &= " ExpenseLog.ELDate as dDate, ExpenseLog.ELBillable as  Billed, ExpenseLog.ELCost as CRate,"
            ls_query &= "ExpenseLog.ELChgAmt  as BRate, ExpenseLog.ApprovalStatus  as ApprovalStatus, "
            ls_query &= "ExpenseLog.ApprovedBy  as ApprovedBy, ExpenseLog.ELPosted as Approved, "
            ls_query &= " TransactionTable.TransactionInvNum as InvNum, ExpenseLog.ELBilled as BillStatus, ELMemoFlag as MemoExists, "
            ls_query &= "ShowMemoOnInvoice, ShowMemoOnJournal, ExpenseLog.VendorBillID as VendorBillID, CreatedOn,ELMemo AS Memo22,  " 'v8.0 getting from expense memo and not Exptype
            ls_query &= "ExpenseLog.Other1, ExpenseLog.Other2, ExpenseLog.Other3," 'GLCode Modification
            ls_query &= "ExpenseLog.Other4, ExpenseLog.Other5, ExpenseLog.Other6 "
            ' ELChgAmt feeds both BRate and ChgAmount. CAmount is cost times units; for example,
            ' cost 12.5 and 4 units give 50.
            ls_query &= " ,ExpenseLog.ELMarkup as MU, ExpenseLog.ELChgAmt as ChgAmount, ExpenseLog.ELXtra as Xtra, 0 as OT, 0 as CT,  " 'v8.0 adding ot and ct for uniformity
            ls_query &= " ExpenseLog.ELFlag1 as Flag1, ExpenseLog.ELFlag2 as Flag2, ExpenseLog.ELFlag3 as Flag3,ExpenseLog.ELCost*ExpenseLog.ELUnits as CAmount,ExpenseLog.HasLinkedFiles, ExpenseLog.Classification,ExpenseLog.ELUnits as aHours"
            ls_query += " FROM ExpenseLog  LEFT JOIN TransactionTable ON ExpenseLog.TransactionID = " & _
              " TransactionTable.TransactionID "
            ls_whereClause = " WHERE (ExpenseLog.ELDate BETWEEN "
            ls_firstDate = gf_ConvertDateToString(CDate(txtDateFrom.Text).Day, _
                CDate(txtDateFrom.Text).Month, CDate(txtDateFrom.Text).Year)
            ls_secondDate = gf_ConvertDateToString(CDate(txtDateTo.Text).Day, _
                CDate(txtDateTo.Text).Month, CDate(txtDateTo.Text).Year)
            'date filters
            If UCase(Session("gs_DataProvider")) <> "SQL" Then
                ls_whereClause &= "#" & MakeUSDATE(CDate(ls_firstDate), False) & "# AND #" & _
                                MakeUSDATE(CDate(ls_secondDate), False) & "#)"
            Else
                ls_whereClause &= "'" & MakeUSDATE(CDate(ls_firstDate), False) & "' AND '" & _
                               MakeUSDATE(CDate(ls_secondDate), False) & "')"
            End If
            'status filters
            If chkBilledOnly.Checked Then
                ls_whereClause &= " AND (ExpenseLog.ELBilled = 'P') "
            End If
            If chkUnBilledOnly.Checked Then
                ls_whereClause &= " AND (ExpenseLog.ELBilled IS NULL OR ExpenseLog.ELBilled <> 'P') "
            End If
            If chkApprovedOnly.Checked Then
                ls_whereClause &= " AND (ExpenseLog.ELPosted = -1) "
            End If
            If chkUnApprovedOnly.Checked Then
                ls_whereClause &= " AND (ExpenseLog.ELPosted <> -1) "
            End If
            If chkSubmittedOnly.Checked Then
                ls_whereClause &= " AND (ExpenseLog.ApprovalStatus = 1) "
            End If
            If chkUnSubmittedOnly.Checked Then
                ls_whereClause &= " AND ((ExpenseLog.ApprovalStatus IS NULL) OR (ExpenseLog.ApprovalStatus = 0)) "
            End If
            If chkRejectedOnly.Checked Then
                ls_whereClause &= " AND (ExpenseLog.ApprovalStatus = 4) "
            End If
            If Chck_ShowVendorBills.Checked Then
                ls_whereClause &= " AND (ExpenseLog.VendorBillID is not null) "
            End If
            If Chck_ShowBillableOnly.Checked Then
                ls_whereClause &= " AND (ExpenseLog.ELBillable=-1) "
            End If
            If Chck_ShowNonBillableOnly.Checked Then
                ls_whereClause &= " AND (ExpenseLog.ELBillable=0) "
            End If
            'employee filters
            If Session("giELReadAllEmpData") = False Then ' read only approved exp receipt
                If Session("gi_ELAllow_RUD_EmpMNGR") = True Then 'get manager records as well
                    ls_whereClause &= " AND ((ExpenseLog.EmployeeID = '" & Session("gs_UserID").ToString & _
                                    "') OR (ExpenseLog.EmployeeID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString & "'))) "
                Else
                    ls_whereClause &= " AND (ExpenseLog.EmployeeID = '" & Session("gs_UserID").ToString & _
                                      "') "
                End If
            End If
            If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" _
            Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then

                ls_whereClause &= " AND ExpenseLog.ProjectID IN (" & _
                ff_GetEmpQuery() & ")"
            ElseIf cmbViewBy.Text = "Approved By" Then
                ls_whereClause &= " AND ExpenseLog.ApprovalStatus=2 "
                If Not txtFrom.Text = "" And Not txtTo.Text = "" Then
                    ls_whereClause &= " AND (ExpenseLog.ApprovedBy Between '" & _
                            txtFrom.Text.Replace("'", "''") & "' and  '" & txtTo.Text.Replace("'", "''") & "')"
                End If
            Else
                ls_whereClause &= " AND ExpenseLog.EmployeeID IN (" & _
                ff_GetEmpQuery() & ")"
            End If

            ' Adds the same project restriction as the time query, split over two appends, with
            ' the opening parenthesis closed in the second one.
            If ViewState("giViewTEndExpForProjsImanage") = True Then
                ls_whereClause &= " AND " & _
                  "("
                ls_whereClause &= " ExpenseLog.ProjectID IN (SELECT ProjectID FROM Project WHERE EmployeeID='" & _
                  Session("gs_UserID").ToString & "')) "
            End If


            Session("ELRevSqlWherePC") = ls_whereClause
            ls_query &= ls_whereClause
            ff_getELQuery = ls_query

        Catch ex As Exception
            ff_getELQuery = String.Empty

        End Try

    End Function

    ''' <summary>
    ''' Returns a sub-select that callers place inside IN (...). It yields project IDs for the
    ''' project views, employee IDs otherwise, or an empty string if anything throws.
    ''' </summary>
    Private Function ff_GetEmpQuery() As String
        Dim li_RoughSecurity As Byte()
        Dim vSQL As String
        Dim blnEmployees As Boolean
        Dim intLoop, intIndex As Short
        Dim vSecurity As String
        Dim blnUserLevel As Boolean
        Dim vCurCmbText As String
        Dim li_SecurityIndex As Short
        Try

            'Get all the Employees in the database and set the Roughsecurity to 1.
            vCurCmbText = cmbViewBy.Text
            vSQL = "SELECT EmployeeID FROM Employee"
            ' All sixteen flags default to 1; assigning the string "1" to a Byte stores the number
            ' 1.
            ReDim li_RoughSecurity(15)
            For intIndex = 0 To li_RoughSecurity.Length - 1
                li_RoughSecurity(intIndex) = "1"
            Next
            'get the security settings for the current user for Jobs and Budgets
            vSecurity = gf_GetSecuritySettings _
                (16, Session("gs_UserID"), Session("cnGlobal"), True, False) 'Index number for Jobs & Budgets is 16 in sec screen
            ' Empty slots in the pipe-delimited setting become 1. Replace does not rescan its own
            ' output, so runs of empty slots need several passes: "|||" becomes "|1||" after one
            ' pass and "|1|1|" after two.
            vSecurity = vSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' A leading pipe means the string is wrapped in pipes, so both ends are dropped; for
            ' example, "|1|0|" becomes "1|0".
            If Left(vSecurity, 1) = "|" Then vSecurity = Mid(vSecurity, 2, vSecurity.Length - 2)


            'Loop through the user rights, updating the definition array.
            For intLoop = 0 To Len(Trim(vSecurity)) - 1 Step 2
                ' The first Try presets the slot to 1, so a character that will not convert to a
                ' Byte leaves 1 in place. Both Catches also swallow indexes past 15, so extra
                ' flags are ignored.
                Try
                    li_RoughSecurity(li_SecurityIndex) = "1"
                Catch ex As Exception
                End Try

                Try
                    'Retrieve current character from the security string and update definition.
                    li_RoughSecurity(li_SecurityIndex) = vSecurity.Substring(intLoop, 1)
                Catch
                End Try

                'Increment counter.
                li_SecurityIndex += 1
            Next

            'Verify whether or not we are dealing with the level of the user.
            blnUserLevel = True
            ' BAS and LITE flavors always count as user level; otherwise flag 14 decides. When
            ' user level is off, security is on and the user is not SUPERVISOR in any letter case,
            ' projects are limited to the user's EmployeeControl rows with ControlType 1.
            If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse _
            TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                blnUserLevel = True
            ElseIf li_RoughSecurity(14) = 1 Then
                blnUserLevel = True
            Else
                blnUserLevel = False
            End If

            Select Case cmbViewBy.SelectedItem.Text
                Case Session("gs_Project_CusLabels_0") & "s", Session("gs_Project_CusLabels_0") & " Groups"
                    blnEmployees = True
                    ' The project range is skipped when either bound is empty, in which case every
                    ' permitted project is returned.
                    If txtFrom.Text = "" Or txtTo.Text = "" Then
                        vSQL = "SELECT ProjectID "
                        vSQL &= "FROM Project "

                        If blnUserLevel = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                            vSQL += "INNER JOIN " & _
                                "(SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND " & _
                                "EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                            vSQL &= "ON Project.ProjectID = EC.ControlID "
                        End If

                    Else
                        vSQL = "SELECT ProjectID  "
                        vSQL &= "FROM Project "

                        If blnUserLevel = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                            vSQL += "INNER JOIN " & _
                            "(SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND " & _
                            "EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                            vSQL &= "ON Project.ProjectID = EC.ControlID "
                        End If

                        vSQL &= "WHERE ProjectID BETWEEN '" & txtFrom.Text.Replace("'", "''") & "' AND '" & txtTo.Text.Replace("'", "''") & "' "
                    End If
                Case Else
                    ' The employee list starts as every employee and gets a BETWEEN range only
                    ' when both bounds are filled. No rights join is applied on this branch.
                    If txtFrom.Text <> "" And txtTo.Text <> "" Then
                        vSQL &= " WHERE EmployeeID BETWEEN '" & txtFrom.Text.Replace("'", "''") & "' AND '" & txtTo.Text.Replace("'", "''") & "' "
                    End If
            End Select

            ff_GetEmpQuery = vSQL

        Catch ex As Exception
            ff_GetEmpQuery = String.Empty

        End Try

    End Function
    Protected Sub grdReviewer_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdReviewer.ItemCommand
        ' Only a Sort command with the argument SortApproved sets the sort key, to the queries'
        ' Approved alias. Any other grid command clears it.
        If e.CommandName = "Sort" And e.CommandArgument = "SortApproved" Then
            ViewState("SortExpression") = "Approved"
        Else : ViewState("SortExpression") = Nothing
        End If
    End Sub

End Class

   
