#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.SessionState
Imports System.Web.UI.Page
#End Region

Partial Public Class TimeExpense_SimpleEL
    Inherits BasePage

#Region " Update Entries "
    ''' <summary>
    ''' Validates one edited grid row and saves it through the expense entry class, starting from
    ''' the stored entry and overlaying the posted values. It returns True only when the save
    ''' succeeds, and sets rtnMessage to explain date-limit, zero-cost, save-failure and success
    ''' outcomes.
    ''' </summary>
    Private Function updateExpenseLog(ByVal pDate As String, ByVal pUnits As String, ByVal pCost As String, ByVal pExpense As String, ByVal pEmployee As String, ByVal pProject As String, ByVal pELDescription As String, ByVal pELID As String, ByRef rtnMessage As String, _
       ByVal pMemoUpdated As Boolean, ByVal pMemo As String, ByVal pMoreOptionsVal As String) As Boolean
        Dim lb_allowZeroHour As Boolean
        Dim lo_eldata As BQExpenseLog.ExpenseEntry
        Dim ls_expense As String
        Dim ldbl_units As Double
        Dim li_maxPastEntry, li_maxFutureEntry As Integer

        lb_allowZeroHour = CType(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "1", False, ""), Boolean)

        ' Blank units and blank cost both become "1" before any check. A typed value is converted
        ' from US number format to the local decimal format.
        If pUnits <> "" Then
            pUnits = gf_ConvertUSNumToGlobalDecimal(pUnits)
        Else
            pUnits = "1"
        End If

        If pCost <> "" Then
            pCost = gf_ConvertUSNumToGlobalDecimal(pCost)
        Else
            pCost = "1"
        End If

        ' Counts days from the entry date to today, so past dates are positive and future dates
        ' are negative. For example, an entry dated three days ago gives 3. If DATE_ENT_OLDER_EXP
        ' is 2, it is rejected with the "more than 2 days old" message.
        Dim li_DateDiff As Integer = DateDiff(DateInterval.Day, CDate(pDate), CDate(Now.ToShortDateString))

        'Enforce the Date entry restriction as per the closing date restriction
        If Session("giELAdjustDateBeyondSystemSettings") = False Then
            li_maxPastEntry = Session("DATE_ENT_OLDER_EXP")
            li_maxFutureEntry = Session("DATE_ENT_GREATER_EXP")

            Select Case li_DateDiff
                Case Is = 0

                Case Is > 0 ' IF DATE ENTRY IS IN THE PAST

                    If li_DateDiff > li_maxPastEntry Then
                        rtnMessage = "Your security settings restrict you from recording a expense entry "
                        rtnMessage = rtnMessage & "that is more than " & li_maxPastEntry & " days old."
                        Return False
                    End If
                Case Is < 0 'IF DATE ENTRY IS IN THE FUTURE

                    If (-li_DateDiff) > li_maxFutureEntry Then
                        rtnMessage = "Your security settings restrict you from recording a expense entry "
                        rtnMessage = rtnMessage & "that is more than " & li_maxFutureEntry & " days in advance."
                        Return False
                    End If
            End Select
        End If

        If Session("AllowNegTE") = False And ((pUnits < 0) Or (pCost < 0)) Then
            Return False
        End If

        ' A non-empty result means the project or expense item is inactive or deleted, and the row
        ' is refused without a message. Because rtnMessage is ByRef, a message the caller passes
        ' in also stops the update.
        If IsProjectOrItemID_Active(pProject, pExpense, False) <> "" Then
            Return False
        ElseIf Not rtnMessage = "" Then
            Return False
        End If

        ls_expense = pExpense

        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            lo_eldata = New BQExpenseLog.ExpenseEntry(CType(Session("cnGlobal"), OleDbConnection), BQExpenseLog.DataBaseType.MSAccess)
        Else
            lo_eldata = New BQExpenseLog.ExpenseEntry(CType(Session("cnGlobal"), OleDbConnection), BQExpenseLog.DataBaseType.SQL)
        End If

        lo_eldata.ELID = pELID
        ' Loads the stored entry by ELID. Every field not overwritten below keeps its saved value.
        lo_eldata.GetExpenseEntryDetails("")

        With lo_eldata
            .EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
            .ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)

            'Preserve the units
            ldbl_units = .Units

            ' When the expense item is unchanged, only its table is reloaded. Tax rates, billable
            ' flag, accounts and purchase tax are recomputed from the item only when the item
            ' changes.
            If .ExpenseID = pExpense Then
                .ExpenseTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Expense WHERE ExpID='" & Replace(pExpense, "'", "''") & "'", 0, 10, 10, False)
            Else
                .ExpenseTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Expense WHERE ExpID='" & Replace(pExpense, "'", "''") & "'", 0, 10, 10, False)

                If Not (.ExpenseTable Is Nothing) AndAlso .ExpenseTable.Rows.Count > 0 Then
                    If Not IsDBNull(.ExpenseTable.Rows(0)("Tax1_Rate")) Then
                        .Tax1 = .ExpenseTable.Rows(0)("Tax1_Rate")
                    Else
                        .Tax1 = 0
                    End If

                    If Not IsDBNull(.ExpenseTable.Rows(0)("Tax2_Rate")) Then
                        .Tax2 = .ExpenseTable.Rows(0)("Tax2_Rate")
                    Else
                        .Tax2 = 0
                    End If

                    If Not IsDBNull(.ExpenseTable.Rows(0)("Tax3_Rate")) Then
                        .Tax3 = .ExpenseTable.Rows(0)("Tax3_Rate")
                    Else
                        .Tax3 = 0
                    End If

                    .Billable = .ExpenseTable.Rows(0)("ExpBillable")

                    ' The item's income account is taken here only when the project has none.
                    ' Otherwise it is blank for now, and the project-first block after this With
                    ' block settles the final value.
                    If Not (IsDBNull(.ExpenseTable.Rows(0)("IncomeAccountID"))) And (IsDBNull(.ProjectTable.Rows(0)("IncomeAccountID"))) Then
                        .ELIncomeAccountID = .ExpenseTable.Rows(0)("IncomeAccountID")
                    Else
                        .ELIncomeAccountID = ""
                    End If

                    If Not (IsDBNull(.ExpenseTable.Rows(0)("ExpenseAccountID"))) And (IsDBNull(.ProjectTable.Rows(0)("ExpenseAccountID"))) Then
                        .ELExpenseAccountID = .ExpenseTable.Rows(0)("ExpenseAccountID")
                    Else
                        .ELExpenseAccountID = ""
                    End If

                    ' The item's purchase tax rate is used only when the entry's own rate is zero.
                    ' The absolute value is tested, so a stored -5 is kept as it is.
                    Dim ldbl_PurTaxRate As Double = .PurchaseTaxRate
                    ldbl_PurTaxRate = Math.Abs(ldbl_PurTaxRate)
                    If ldbl_PurTaxRate = 0 Then
                        If Not IsDBNull(.ExpenseTable.Rows(0)("PurchaseTaxRate")) Then
                            .PurchaseTaxRate = .ExpenseTable.Rows(0)("PurchaseTaxRate")
                        Else
                            .PurchaseTaxRate = 0
                        End If
                    End If

                    'NOT BILLABLE condition check.
                    If Not Session("ExpenseTableAJAX") Is Nothing Then
                        Dim dt_expenseTable As DataTable = CType(Session("ExpenseTableAJAX"), DataTable)
                        If Not dt_expenseTable Is Nothing Then
                            Dim thisExpense() As DataRow = dt_expenseTable.Select("ID Like '" & .ExpenseID & " |. %'")
                            Dim expenses As Array
                            If Not thisExpense Is Nothing AndAlso thisExpense.Length > 0 Then
                                If thisExpense(0).ItemArray.Length = 2 Then
                                    expenses = Split(thisExpense(0).Item(1), " |. ")
                                Else
                                    expenses = Split(thisExpense(0).Item(0), " |. ")
                                End If
                                If expenses.Length > 0 Then
                                    If expenses(2).ToString.Trim = "NB" Then
                                        .Billable = 0
                                    Else
                                        .Billable = -1
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End With

        ' Project values win over expense item values for income account, expense account and
        ' class. For example, if the project has no income account and the item has one, the
        ' item's account is used. If both are blank, the field is emptied.
        If lo_eldata.ProjectTable.Rows(0)("IncomeAccountID").ToString <> String.Empty Then
            lo_eldata.ELIncomeAccountID = lo_eldata.ProjectTable.Rows(0)("IncomeAccountID")
        ElseIf lo_eldata.ExpenseTable.Rows(0)("IncomeAccountID").ToString <> String.Empty Then
            lo_eldata.ELIncomeAccountID = lo_eldata.ExpenseTable.Rows(0)("IncomeAccountID")
        Else
            lo_eldata.ELIncomeAccountID = String.Empty
        End If

        If lo_eldata.ProjectTable.Rows(0)("ExpenseAccountID").ToString <> String.Empty Then
            lo_eldata.ELExpenseAccountID = lo_eldata.ProjectTable.Rows(0)("ExpenseAccountID")
        ElseIf lo_eldata.ExpenseTable.Rows(0)("ExpenseAccountID").ToString <> String.Empty Then
            lo_eldata.ELExpenseAccountID = lo_eldata.ExpenseTable.Rows(0)("ExpenseAccountID")
        Else
            lo_eldata.ELExpenseAccountID = String.Empty
        End If

        If Not lo_eldata.ProjectTable.Rows(0)("ClassID").ToString = String.Empty Then
            lo_eldata.ClassID = lo_eldata.ProjectTable.Rows(0)("ClassID").ToString
        ElseIf Not lo_eldata.ExpenseTable.Rows(0)("ClassID").ToString = String.Empty Then
            lo_eldata.ClassID = lo_eldata.ExpenseTable.Rows(0)("ClassID").ToString
        Else
            lo_eldata.ClassID = String.Empty
        End If

        ' The typed description is kept only when description editing is allowed. Otherwise the
        ' item's own description replaces it.
        If Session("gi_ELAllowDescriptionEdit") = True Then
            lo_eldata.Description = pELDescription
        ElseIf Not lo_eldata.ExpenseTable Is Nothing AndAlso lo_eldata.ExpenseTable.Rows.Count > 0 Then
            lo_eldata.Description = lo_eldata.ExpenseTable.Rows(0)("ExpDescription")
        End If

        'ldbl_units, lo_eldata.ELCost input field
        If pUnits <> "" Then
            lo_eldata.Units = CType(pUnits, Double)
        Else
            lo_eldata.Units = 1
        End If

        If pCost <> "" Then
            If IsNumeric(pCost) Then
                ' Cost is replaced only when the typed text differs from the stored cost rounded
                ' to No_Decimals. For example, a stored 12.345 with 2 decimals compares as
                ' "12.35", so typing 12.35 keeps the unrounded 12.345.
                If pCost <> CStr(Math.Round(lo_eldata.ELCost, Session("No_Decimals"))) Then
                    lo_eldata.ELCost = pCost
                End If
            End If
        Else
            ' Without a typed cost, the item's default cost is used. A null or zero default stops
            ' the save and asks the user to switch to amount mode.
            If IsDBNull(lo_eldata.ExpenseTable.Rows(0)("ExpCost")) OrElse lo_eldata.ExpenseTable.Rows(0)("ExpCost") = 0 Then
                rtnMessage = "The highlighted items have zero cost value. Please enter the approporiate cost value by switching to amount mode"
                Return False
            Else
                lo_eldata.ELCost = lo_eldata.ExpenseTable.Rows(0)("ExpCost")
            End If
        End If

        'ts_etData.Billable
        If (lo_eldata.ELBilled = "P" Or lo_eldata.ELBilled = "L") AndAlso Session("gi_ELAllowBilledEdit") = False Then
            Return False
        ElseIf lo_eldata.ApprovalStatus = 1 Then
            Return False
        ElseIf lo_eldata.ApprovalStatus = 3 AndAlso Session("gi_AllowEditSubmittedEL") = False Then
            Return False
        ElseIf lo_eldata.ELPosted AndAlso Session("gi_ELAllowPostedEdit") = False Then
            Return False
        End If

        lo_eldata.ELDate = "#" & pDate & "#"
        lo_eldata._ELNewEntry = False

        ' Unit mode follows the units/amount radio buttons on the sheet.
        If optUnits.Checked Then
            lo_eldata._SELUnitMode = True
        Else
            lo_eldata._SELUnitMode = False
        End If

        If pMemoUpdated Then lo_eldata.Memo = pMemo
        lo_eldata.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly

        'Additional Options
        If Not pMoreOptionsVal = "" Then
            Dim strmoreoptions() = pMoreOptionsVal.Split("|")
            lo_eldata.Reimbursable = IIf(strmoreoptions(0) = "" Or strmoreoptions(0) = "undefined", 0, strmoreoptions(0))
            lo_eldata.ELPaid = IIf(strmoreoptions(1) = "" Or strmoreoptions(1) = "undefined", 0, strmoreoptions(1))
            lo_eldata.ELXtra = IIf(strmoreoptions(2) = "" Or strmoreoptions(2) = "undefined", 0, strmoreoptions(2))
            lo_eldata.ApprovalStatus = IIf(strmoreoptions(3) = "" Or strmoreoptions(3) = "undefined", 0, strmoreoptions(3))
            lo_eldata.Billable = IIf(strmoreoptions(4) = "" Or strmoreoptions(4) = "undefined", 0, strmoreoptions(4))

            If lo_eldata.ApprovalStatus = 2 Then
                lo_eldata.ELPosted = True
            Else
                lo_eldata.ELPosted = False
            End If

            lo_eldata.PurchaseTaxFlag = IIf(strmoreoptions(6) = "" Or strmoreoptions(6) = "undefined", 0, strmoreoptions(6))
        End If

        ' A paid flag of -1 stamps the paid date with the entry date.
        If lo_eldata.ELPaid = -1 Then
            lo_eldata.DatePaid = "#" & pDate & "#"
        End If

        ' Classification comes from fp_CheckEFSClassification first. Only when that is blank is
        ' the general lookup by project and employee used.
        lo_eldata.Classification = fp_CheckEFSClassification(pProject, pExpense)
        If (lo_eldata.Classification = "") Then
            lo_eldata.Classification = gf_GetClassification(lo_eldata.Classification, pProject, pEmployee)
        End If

        ' Only entries dated after the closing date are saved. Otherwise an alert is registered
        ' and the function ends without an explicit return value, so the caller receives False.
        If CType(pDate, Date) > Session("gs_ClosingDate") Then
            Dim l_status As Boolean = lo_eldata.UpdateExpenseEntry
            Dim expstring As String = ""

            ' On failure, "ELID,message" is appended with a comma, so fs_notupdatedGUIDArray
            ' alternates IDs and messages.
            If l_status = False Then
                'pELID = GUID and lo_eldata.ErrorMessage = Message
                expstring = pELID & "," & lo_eldata.ErrorMessage
                If fs_notupdatedGUIDArray = "" Then
                    fs_notupdatedGUIDArray = expstring
                Else
                    fs_notupdatedGUIDArray = fs_notupdatedGUIDArray & "," & expstring
                End If
                rtnMessage = lo_eldata.ErrorMessage
                Return l_status
            Else
                rtnMessage = lo_eldata.ReturnMessage
                Return l_status
            End If
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "Alert Message", "<script language=Javascript> alert('Expense Entry with date prior to the closing date cannot be updated.'); </script>")
        End If
    End Function
#End Region
#Region "Delete Entries"
    ''' <summary>
    ''' Deletes one expense entry after checks run in this order: delete permission, active project
    ''' and item, company closing date, and vendor bill. Each outcome is appended as "ELID,message"
    ''' to either fs_deletedGUIDArray or fs_notdeletedGUIDArray. The first refusal ends the method,
    ''' so one entry is never listed in both.
    ''' </summary>
    Private Sub fp_Delete(ByVal pELID As String, ByVal pNewProjectID As String, ByVal pNewExpID As String)
        Dim ls_Sql As String
        Dim ls_vendorBiLL As String
        Dim lo_el As BQExpenseLog.ExpenseEntry
        Dim strExpString As String

        If Session("giELAllowDelete") = True Then
            'Expense should not be deleted if the project or the expense item are deleted or inactive.
            If IsProjectOrItemID_Active(pNewProjectID, pNewExpID, False) <> "" Then
                strExpString = pELID & ",This entry can not be deleted because the Project or Expense ID is either inactive or has been deleted."
                If fs_notdeletedGUIDArray = "" Then
                    fs_notdeletedGUIDArray = strExpString
                Else
                    fs_notdeletedGUIDArray = fs_notdeletedGUIDArray & "," & strExpString
                End If
                Exit Sub
            End If

            'Close Date Enforcement code sets here 
            Dim ls_closedate As String
            ls_Sql = "SELECT ELDate FROM ExpenseLog WHERE "

            ' For the SQL provider the ELID is compared as a braced, quote-escaped string. Other
            ' providers use the guid literal form, and New Guid throws FormatException when pELID
            ' is not a valid GUID.
            If Session("gs_DataProvider") = "SQL" Then
                ls_Sql = ls_Sql & "ELID = '{" & Replace(pELID, "'", "''") & "}';"
            Else
                ls_Sql = ls_Sql & "ELID = {guid {" & New Guid(pELID).ToString("D") & "}};"
            End If

            ls_closedate = gf_ExecuteQueryScalar(ls_Sql, CType(Session("cnGlobal"), OleDbConnection))

            ' A missing entry date becomes 01/01/1900. Whenever a closing date is set, that date
            ' falls on or before it, so the entry is refused.
            If ls_closedate = "" Then
                ls_closedate = "01/01/1900"
            End If

            ' The closing-date rule applies only when a non-blank closing date is in the session.
            ' Entries dated on or before it cannot be deleted, matching the update rule that saves
            ' only dates after it.
            If Not Session("gs_ClosingDate") Is Nothing AndAlso Not Session("gs_ClosingDate").ToString.Trim = "" Then
                If CType(ls_closedate, Date) <= CType(Session("gs_ClosingDate"), Date) Then
                    strExpString = pELID & ",This entry can not be deleted due to company closing date."
                    If fs_notdeletedGUIDArray = "" Then
                        fs_notdeletedGUIDArray = strExpString
                    Else
                        fs_notdeletedGUIDArray = fs_notdeletedGUIDArray & "," & strExpString
                    End If
                    Exit Sub
                End If
            End If
            'Close Date Enforcement code ends here 

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_Sql = "SELECT VendorBillID FROM ExpenseLog WHERE ELID =  '{" & Replace(pELID, "'", "''") & "}';"
            Else
                ls_Sql = "SELECT VendorBillID FROM ExpenseLog WHERE ELID = {guid {" & New Guid(pELID).ToString("D") & "}};"
            End If

            ls_vendorBiLL = ""
            ls_vendorBiLL = gf_ExecuteQueryScalar(ls_Sql, CType(Session("cnGlobal"), OleDbConnection))

            ' Any linked vendor bill ID blocks deletion.
            If Not ls_vendorBiLL = "" Then
                strExpString = pELID & ",This entry can not be deleted due to vendor bill."
                If fs_notdeletedGUIDArray = "" Then
                    fs_notdeletedGUIDArray = strExpString
                Else
                    fs_notdeletedGUIDArray = fs_notdeletedGUIDArray & "," & strExpString
                End If
                Exit Sub
            Else
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    lo_el = New BQExpenseLog.ExpenseEntry(CType(Session("cnGlobal"), OleDbConnection), BQExpenseLog.DataBaseType.MSAccess)
                Else
                    lo_el = New BQExpenseLog.ExpenseEntry(CType(Session("cnGlobal"), OleDbConnection), BQExpenseLog.DataBaseType.SQL)
                End If

                ' The entry is deleted first, then its workflow records are removed and an ID
                ' history record is added. Only after all three does the entry count as deleted.
                lo_el.DeleteExpenseEntry(pELID)
                gf_DeleteFromWorkFlow(pELID, True, Nothing, enWorkFlowScreens.ExpenseLog)
                gp_ChangeIDHistoryAddRecord(1, "ExpenseLog", pELID, pELID, Session("gs_UserID"))

                strExpString = pELID & ",This entry was deleted sucessfully."
                If fs_deletedGUIDArray = "" Then
                    fs_deletedGUIDArray = strExpString
                Else
                    fs_deletedGUIDArray = fs_deletedGUIDArray & "," & strExpString
                End If
            End If
        Else
            strExpString = pELID & ",This entry can not be deleted due to security permissions."
            If fs_notdeletedGUIDArray = "" Then
                fs_notdeletedGUIDArray = strExpString
            Else
                fs_notdeletedGUIDArray = fs_notdeletedGUIDArray & "," & strExpString
            End If
        End If

    End Sub
#End Region

End Class
