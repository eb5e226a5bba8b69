' Part of the EL1 page class: it works out an expense cost rate from fee schedule data, sets
' number formats on the expense grid from session settings, and handles grid row selection and
' deletion. The cost lookup reads the employee, project and expense IDs from the page's text
' boxes. It tries the project's fee schedule first and falls back to ff_GetRatesFromExpenseTable.
' Grid selection loads the chosen entry's details, while deletion removes the entry, hides the
' edit panel and refreshes the view.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Web
Imports System.Web.HttpServerUtility
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports Microsoft.Exchange.WebServices.Data


Partial Class EL1
    Inherits BasePage
    Implements System.Web.UI.ICallbackEventHandler

    ''' <summary>
    ''' Returns the ExpCost of the best-matching fee schedule expense row, or the expense table rate
    ''' when none applies. Returns an empty string when any ID is blank.
    ''' </summary>
    Private Function ff_FillCostRateTextBox() As String
        Dim strRet As String
        Dim rdoTemp As IDataReader
        Dim strEmpID As String = ""
        Dim strProjectID As String = ""
        Dim strExpID As String = ""
        Dim strFSExpID As String = ""
        Dim strExpCost As String = ""



        rdoTemp = Nothing

        ' With view-by index 0 or 2, txtEmpProj holds the employee and txtEmpProj2 the project;
        ' any other index swaps them, so index 1 takes the employee from txtEmpProj2.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            strEmpID = txtEmpProj.Text
            strProjectID = txtEmpProj2.Text
        Else
            strEmpID = txtEmpProj2.Text
            strProjectID = txtEmpProj.Text
        End If

        strExpID = ""
        strExpID = txtExpense.Text

        ' Any blank ID ends the lookup before any query runs.
        If strEmpID = "" Or strProjectID = "" Or strExpID = "" Then
            Return String.Empty
        End If

        strRet = String.Empty

        ' Quotes are doubled so the ID fits inside the SQL literal. A project with an empty
        ' FSExpID skips the detail query and goes straight to the fallback.
        strFSExpID = gf_ExecuteQueryScalar("SELECT FSExpID FROM Project WHERE ProjectID='" & Replace(strProjectID, "'", "''") & "';", Session("cnGlobal"))

        Try
            If Not strFSExpID = "" Then



                Dim strTemp As String = ""
                ' A row matches when its expense equals the ID directly or through its expense
                ' group, and its employee equals the ID directly or through its employee group.
                strTemp = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
                strTemp = strTemp & "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID, "
                strTemp = strTemp & "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
                strTemp = strTemp & " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
                strTemp = strTemp & "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
                strTemp = strTemp & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                strTemp = strTemp & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                strTemp = strTemp & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                strTemp = strTemp & " WHERE ((FSExpID = '" & Replace(strFSExpID, "'", "''") & "') "
                strTemp = strTemp & " AND ((fsd.ExpID = '" & Replace(Trim(strExpID), "'", "''") & "' OR "
                strTemp = strTemp & "ExpenseGroupDetail.ExpID = '" & Replace(Trim(strExpID), "'", "''") & "') AND "
                strTemp = strTemp & "(fsd.EmployeeID = '" & Replace(Trim(strEmpID), "'", "''") & "' OR "
                strTemp = strTemp & "EmployeeGroupDetail.EmployeeID = '" & Replace(Trim(strEmpID), "'", "''") & "'))) ORDER BY PriorityNumber ASC;"

                rdoTemp = gf_ExecuteReader(strTemp, Session("CnGlobal"))

                ' Only the first row is read, which is the one with the lowest PriorityNumber. If
                ' its ExpCost is null or empty, the fallback is used even when later rows hold a
                ' cost.
                If rdoTemp.Read() Then
                    If Not IsDBNull(rdoTemp("ExpCost")) AndAlso rdoTemp("ExpCost") & "" <> "" Then strExpCost = rdoTemp("ExpCost") & ""
                End If

                gp_CloseReader(rdoTemp)

            End If

            If strExpCost = "" Then
                ' Also reached when no fee schedule row matched.
                strExpCost = ff_GetRatesFromExpenseTable(strExpID)
            End If

        Catch exp As Exception
            ' The exception is rethrown unchanged, and the Finally block still closes the reader
            ' on the error path.
            Throw
        Finally
            gp_CloseReader(rdoTemp)
        End Try

        Return strExpCost

    End Function

    ''' <summary>
    ''' Sets display formats from session values. For example, DecimalPlacesForUnits = 2 gives
    ''' "{0:F2}". Cost and Amount use currency formats with their own decimal settings. A header
    ''' that isn't found is skipped, but a found column must be a BoundColumn for the cast to
    ''' succeed.
    ''' </summary>
    Protected Sub gridEL_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridEL.Init
        Dim objDataGridColumn As DataGridColumn
        Dim objBoundColumn As BoundColumn

        objDataGridColumn = GetColumnByHeaderText(gridEL, "Units")
        objBoundColumn = CType(objDataGridColumn, BoundColumn)
        If Not objBoundColumn Is Nothing Then
            objBoundColumn.DataFormatString = "{0:F" & Session("DecimalPlacesForUnits") & "}"
        End If


        objDataGridColumn = GetColumnByHeaderText(gridEL, "Cost")
        objBoundColumn = CType(objDataGridColumn, BoundColumn)
        If Not objBoundColumn Is Nothing Then
            objBoundColumn.DataFormatString = "{0:C" & Session("No_Decimals") & "}"
        End If

        objDataGridColumn = GetColumnByHeaderText(gridEL, "Amount")
        objBoundColumn = CType(objDataGridColumn, BoundColumn)
        If Not objBoundColumn Is Nothing Then
            objBoundColumn.DataFormatString = "{0:C" & Session("DecimalPlacesForAmounts") & "}"
        End If

    End Sub

    Private Sub gridEL_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridEL.SelectedIndexChanged
        GetExpenseEntryDetails()
    End Sub

    ''' <summary>
    ''' Deletion goes ahead only for a DELETE command, compared case-insensitively, on a row whose
    ''' chkSelected box is checked. Only then is the entry deleted, the edit panel hidden and the
    ''' view refreshed with 0.
    ''' </summary>
    Protected Sub gridEL_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridEL.DeleteCommand
        Dim ChkBox As System.Web.UI.WebControls.CheckBox


        If e.CommandName.ToUpper <> "DELETE" Then Exit Sub

        ChkBox = e.Item.FindControl("chkSelected")


        If Not ChkBox.Checked Then Exit Sub

        ChkBox.Checked = True


        fp_DeleteEL()

        fp_HideEditPanel(True)

        fp_Refresh(0)

    End Sub

End Class
