' Checks whether the employee ID held in session already exists in the Employee table; if it does,
' it shows a modal alert, calls fp_ClickNew and returns True.
Imports BQNdFunctions
Imports BQNdStructures
Imports CT2015T6ModRoutines
Imports LibGlobal2015
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web

Partial Public Class Employee_EmployeeView
    Inherits BasePage

    Private Function ff_IsDuplicateEmployeeID(ByVal NewEmpID As String) As Boolean
        Dim lnReturn As Integer
        Dim lsSQLString As String

        ' The trimmed ID is matched both upper-cased and as entered, with single quotes doubled so
        ' it stays inside the SQL literal; for example ab'c becomes ab''c.
        lsSQLString = "SELECT Count(*) FROM Employee " & _
                      "WHERE EmployeeID='" & Replace(Trim(Session("txtEmpID").ToUpper), "'", "''") & "' OR EmployeeID='" & Replace(Trim(Session("txtEmpID")), "'", "''") & "';"

        lnReturn = CInt(gf_ExecuteQueryScalar(lsSQLString, Session("cnGlobal"), "Double"))
        ' Any count above zero is treated as a duplicate, while zero returns False with no alert.
        If lnReturn > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", _
                        "<script language=Javascript>" & _
                        " BRINOMEXShowModalAlert('" & Session("gs_Employee_CusLabels_0") & "','You have entered a duplicate Employee ID. Employee ID must be a unique value.'); " & _
                        "</script>")

            Call fp_ClickNew()

            Return True
        Else
            Return False
        End If

    End Function
End Class
