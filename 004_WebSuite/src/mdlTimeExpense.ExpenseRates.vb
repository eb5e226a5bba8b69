Imports System.Web
Imports BigOlTree
Imports BQLib
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports System.Math
Imports Microsoft.Exchange.WebServices.Data
Imports Microsoft.Exchange.WebServices.Autodiscover

Partial Public Module mdlTimeExpense
    '****************************************************************************************************
    'Description:  This procedure will get the rates for a specific Expense Item
    '
    'Parameters:   pProjectID - ProjectID
    '              pEmployeeID - EmployeeID
    '              pExpenseID - Expense ID
    '              pBillRate - The returned BillRate
    '              pCostRate - The returned CostRate
    '              pMarkUp - The returned MarkUp
    '              pTax1 - The returned Tax1
    '              pTax2 - The returned Tax2
    '              pTax3 - The returned Tax3
    '              pReimb - The returned Reimbursable
    '              psClassification - The returned Classification
    '              pMemo - The returned Expense Item Memo
    'Returns:      True - The rates were found in the fee schedule
    '              False - the rates were not found in the fee schedule
    'Modification history:
    '
    ' Date      Reason
    ' 06/20/07  Original
    ' 07/29/13  Added FS marked up
    '****************************************************************************************************
    Public Function gp_GetCorrectExpenseRates(ByVal pProjectID As String,
                                              ByVal pEmployeeID As String,
                                              ByVal pExpenseID As String,
                                              ByRef pBillRate As Double,
                                              ByRef pCostRate As Double,
                                              ByRef pMarkUp As Double,
                                              ByRef pTax1 As Double,
                                              ByRef pTax2 As Double,
                                              ByRef pTax3 As Double,
                                              ByRef pReimb As Integer,
                                              ByRef psClassification As String,
                                              ByRef pMemo As String) As Boolean

        Dim lSQLStmt As String = ""
        Dim lReturnValue As Boolean = False
        Dim lrsCost As IDataReader = Nothing
        Dim lsFSExpID As Object

        ' Sentinel for "no markup found yet". A successful Expense read always overwrites it, and
        ' it is reset to 0 if no Expense row is found.
        pMarkUp = -9999999 '- this value is a not-found condition

        lSQLStmt = " SELECT FeeScheduleExp.FSExpID FROM Project "
        lSQLStmt += " INNER JOIN FeeScheduleExp ON Project.FSExpID = FeeScheduleExp.FSExpID "
        ' Only a fee schedule with Status 'Active' is used. Otherwise no ID comes back and the
        ' item's own defaults apply.
        lSQLStmt += " WHERE (((Project.ProjectID)='" & pProjectID.Trim.Replace("'", "''") & "') AND ((FeeScheduleExp.Status)='Active'));"

        Try
            lsFSExpID = gf_ExecuteQueryScalar(lSQLStmt, HttpContext.Current.Session.Item("cnGlobal"))

            ' An empty result means the project has no active expense fee schedule, so control
            ' skips to the Expense defaults below.
            If lsFSExpID <> "" Then

                'First priority - look for a record with the correct EGID and XGID.
                'Construct the simplest possible search statement to find a Class/Item Record. 
                'This query assumes that Class/Item Records are uniquely keyed to Item, EmpGrpID, and ExpGrpID 
                lSQLStmt = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
                lSQLStmt += "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID, fsd.Classification, "
                lSQLStmt += "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
                ' The LEFT JOINs let a fee schedule row match an item or employee directly by ID,
                ' or through its expense group or employee group.
                lSQLStmt += " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
                lSQLStmt += "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
                lSQLStmt += "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                lSQLStmt += "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                lSQLStmt += "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                lSQLStmt += " WHERE ((FSExpID = '" & lsFSExpID.ToString & "') "
                lSQLStmt += " AND ((fsd.ExpID = '" & pExpenseID.Trim.Replace("'", "''") & "' OR "
                lSQLStmt += "ExpenseGroupDetail.ExpID = '" & pExpenseID.Trim.Replace("'", "''") & "') AND "
                lSQLStmt += "(fsd.EmployeeID = '" & pEmployeeID.Trim.Replace("'", "''") & "' OR "
                ' Only the first row is read, so when several direct or group rows match, the
                ' lowest PriorityNumber wins.
                lSQLStmt += "EmployeeGroupDetail.EmployeeID = '" & pEmployeeID.Trim.Replace("'", "''") & "'))) ORDER BY PriorityNumber ASC;"

                'If the Class/Item is found
                lrsCost = gf_ExecuteReader(lSQLStmt, HttpContext.Current.Session.Item("cnGlobal"))
                'lrsCost will have no records unless a proper group level record exists.
                If lrsCost.Read Then

                    'Retrieve Rates from the Class/Item Record
                    Try
                        If IsDBNull(lrsCost.Item("Amount")) = True Then
                            pBillRate = 0
                        Else
                            pBillRate = lrsCost.Item("Amount")
                        End If
                        If IsDBNull(lrsCost.Item("ExpCost")) = True Then
                            pCostRate = 0
                        Else
                            pCostRate = lrsCost.Item("ExpCost")
                        End If
                        If IsDBNull(lrsCost.Item("FSExpMarkup")) = False Then
                            pMarkUp = lrsCost.Item("FSExpMarkup")
                        Else
                            ' A fee schedule row with no markup takes the markup from the expense
                            ' item itself.
                            pMarkUp = gf_getMarkUpFromExpense(pExpenseID.Trim)
                        End If
                        If IsDBNull(lrsCost.Item("Tax1_Rate")) = True Then
                            pTax1 = 0
                        Else
                            pTax1 = lrsCost.Item("Tax1_Rate")
                        End If
                        If IsDBNull(lrsCost.Item("Tax2_Rate")) = True Then
                            pTax2 = 0
                        Else
                            pTax2 = lrsCost.Item("Tax2_Rate")
                        End If
                        If IsDBNull(lrsCost.Item("Tax3_Rate")) = True Then
                            pTax3 = 0
                        Else
                            pTax3 = lrsCost.Item("Tax3_Rate")
                        End If
                        If IsDBNull(lrsCost.Item("Reimbursable")) = True Then
                            pReimb = 0
                        Else
                            pReimb = lrsCost.Item("Reimbursable")
                        End If

                        ' Appending "" turns a DBNull classification into an empty string.
                        psClassification = lrsCost.Item("Classification") & ""

                        lReturnValue = True
                        ' The Finally block still closes the reader before this return. pMemo is
                        ' not set on this path.
                        Return True

                    Catch ex As Exception
                        gp_ExceptionHandler(ex, False, "")
                        Return False
                    Finally
                        gp_CloseReader(lrsCost)
                    End Try

                End If
                gp_CloseReader(lrsCost)

            End If
            Dim lrs As IDataReader = Nothing
            ' Reached only when no active fee schedule row matched. The fee schedule path returns
            ' before this point.
            lSQLStmt = "SELECT ExpCost, ExpMarkup, Tax1_Rate, Tax2_Rate, Tax3_Rate, Reimbursable, Exp_Memo " & _
                       "FROM Expense WHERE ExpID='" & pExpenseID.Trim.Replace("'", "''") & "'"

            Try
                lrs = gf_ExecuteReader(lSQLStmt, HttpContext.Current.Session.Item("cnGlobal"))
                If lrs.Read Then
                    ' Cost and tax rates are filled only where they are still 0, so a nonzero
                    ' value passed in by the caller is kept. The bill rate is not set on this
                    ' path.
                    If pCostRate = 0 Then
                        If IsDBNull(lrs.Item("ExpCost")) = True Then
                            pCostRate = 0
                        Else
                            pCostRate = lrs.Item("ExpCost")
                        End If
                    End If
                    ' Markup and reimbursable are always overwritten from the Expense row, and a
                    ' null markup becomes 0. This also clears the not-found sentinel.
                    If IsDBNull(lrs.Item("ExpMarkup")) = False Then
                        pMarkUp = lrs.Item("ExpMarkup")
                    Else
                        pMarkUp = 0
                    End If
                    If pTax1 = 0 Then
                        If IsDBNull(lrs.Item("Tax1_Rate")) = True Then
                            pTax1 = 0
                        Else
                            pTax1 = lrs.Item("Tax1_Rate")
                        End If
                    End If
                    If pTax2 = 0 Then
                        If IsDBNull(lrs.Item("Tax2_Rate")) = True Then
                            pTax2 = 0
                        Else
                            pTax2 = lrs.Item("Tax2_Rate")
                        End If
                    End If
                    If pTax3 = 0 Then
                        If IsDBNull(lrs.Item("Tax3_Rate")) = True Then
                            pTax3 = 0
                        Else
                            pTax3 = lrs.Item("Tax3_Rate")
                        End If
                    End If
                    If IsDBNull(lrs.Item("Reimbursable")) = True Then
                        pReimb = 0
                    Else
                        pReimb = lrs.Item("Reimbursable")
                    End If

                    ' The memo is stored as RTF and returned as plain text. A null memo gives an
                    ' empty string.
                    pMemo = CRTF2Text(lrs.Item("Exp_Memo") & "")

                End If

                'Expense was not found
                If pMarkUp = -9999999 Then pMarkUp = 0

            Catch ex As Exception
                ' A failure here is logged, and the function still returns False with the outputs
                ' as set so far.
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(lrs)
            End Try

            ' lReturnValue is still False here, so the defaults path returns False even when the
            ' Expense row supplied values.
            Return lReturnValue

        Catch ex As Exception
            ' A failure in the fee schedule query is logged and returns False. Outputs keep
            ' whatever was assigned before the failure.
            gp_ExceptionHandler(ex, False, "")
            Return False
        End Try

    End Function

    ' The time and expense pages' "View By" choices, in the order of their cmbViewBy items.
    Enum es_TimeExpVendor
        EMPLOYEE = 0
        PROJECT = 1
        VENDOR = 2
    End Enum

    '*************************************************************************************************
    'Parameters:   Takes the selected index of the ViewBy dropdown and validates whether or not the user is still active in that list
    '
    'Description:  Verifies if a user no longer exists or is disabled in the employee, project or vendor table
    'Modification history:
    '
    ' Date      Reason
    ' 07/17/14  Original written
    '*********************************************************************************************************
    Function gf_ValidateLastUserInfo(pEmpVenProj As String, cmbViewBySelectedIndex As Integer, Optional isSTCSEL As Boolean = False) As String
        ' Returns the ID unchanged if it still exists, "" if it does not. An index matching no
        ' case returns Nothing.
        Select Case cmbViewBySelectedIndex
            Case es_TimeExpVendor.EMPLOYEE
                If gf_IsEmployeeExists(pEmpVenProj) Then
                    Return pEmpVenProj
                Else
                    Return ""
                End If
            ' The Case value is a bitwise And with the Boolean flag (True = -1, False = 0). With
            ' isSTCSEL off, PROJECT selects the project check. With it on, this value becomes 0
            ' and the next case takes PROJECT.
            Case es_TimeExpVendor.PROJECT And Not isSTCSEL
                If gf_IsProjectExists(pEmpVenProj) Then
                    Return pEmpVenProj
                Else
                    Return ""
                End If
            ' With isSTCSEL on, the PROJECT index is validated against vendors rather than
            ' projects.
            Case es_TimeExpVendor.PROJECT And isSTCSEL
                If gf_IsVendorExists(pEmpVenProj) Then
                    Return pEmpVenProj
                Else
                    Return ""
                End If
            Case es_TimeExpVendor.VENDOR
                If gf_IsVendorExists(pEmpVenProj) Then
                    Return pEmpVenProj
                Else
                    Return ""
                End If
        End Select
    End Function

    '*************************************************************************************************
    'Parameters:   Need to pass the ProjectID (or '') and a Item ID (or '').
    '              Also need to pass if Simple Time Card is on or if PCR/SplExp is on.
    'Description:  Verifies the ProjectID and ItemID (and ExpenseID or ActivityID) is Active before
    '              saving in the Expense Manager screen OR Time Entry screen (when Timesheet Entry is
    '              Project Control Rep OR Simple Time Card is OFF).
    'Modification history:
    '
    ' Date      Reason
    ' 01/13/12  Created initial version
    '*********************************************************************************************************
    Public Function IsProjectOrItemID_Active(ByVal pProjectID As String, _
                                             ByVal pItemID As String, _
                                             ByVal pIsSimpleTimeCard As Boolean) _
                                        As String
        ' An empty ID skips its check. The project is checked first, so an inactive project is
        ' reported before any item problem.
        Dim lsSQL As String = ""

        'Check IsProjectID_Active (if exists):
        If pProjectID <> "" Then
            lsSQL = "SELECT COUNT(*) FROM Project WHERE (ProjectStatus = 'Active') " & _
                    "AND (ProjectID = '" & pProjectID.Replace("'", "''") & "');"
            Dim Pdata As Double
            ' COUNT is 0 when the project is missing or its status is anything other than
            ' 'Active'.
            Pdata = gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session.Item("cnGlobal"), "Double")
            If Pdata = 0 Then 'This ProjectID is NOT Active:
                ' The message uses the session's custom label for projects.
                Return "This " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID is either inactive or has been deleted."
                'Project is active. Now check IsITemID_Active (if exists):
            End If
        End If

        ' The flag picks the table for pItemID: Activity when True, Expense when False.
        If pIsSimpleTimeCard = True Then
            'Check IsActivityID_Active (if exists):
            If pItemID <> "" Then
                ' A null IsInActive counts as active.
                lsSQL = "SELECT COUNT(*) FROM Activity WHERE (IsInActive  IS NULL OR IsInActive = 0) " & _
                        "AND (ActivityID = '" & pItemID.Replace("'", "''") & "');"
                Dim Adata As Double
                Adata = gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session.Item("cnGlobal"), "Double")
                'This ActivityID is NOT Active:
                If Adata = 0 Then
                    Return "This " & HttpContext.Current.Session("Activity_CustomLabel") & " ID is either inactive or has been deleted."
                End If
            End If
        Else 'Check IsExpenseID_Active (if exists):
            If pItemID <> "" Then
                lsSQL = "SELECT COUNT(*) FROM Expense WHERE (IsInActive = 0 OR IsInActive IS NULL) " & _
                        "AND (ExpID = '" & pItemID.Replace("'", "''") & "');"
                Dim edata As Double
                edata = gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session.Item("cnGlobal"), "Double")
                'This ExpenseID is NOT Active:
                If edata = 0 Then
                    Return "This " & HttpContext.Current.Session("EC_CustomLabel") & " ID is either inactive or has been deleted."
                End If
            End If
        End If

        ' The function variable is never assigned, so Nothing is returned when every check passes.
        ' Callers treat a non-empty string as a failure message.
        Return IsProjectOrItemID_Active
    End Function

End Module
