Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports VB = Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.Services


Partial Public Class ChangeID

    Inherits System.Web.UI.Page

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' Both save controls share Update_ID, so they apply the change identically.
        Update_ID()
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Update_ID()
    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' Emitted at the form's start, so LogoutNavigator must be defined earlier; repeat
        ' registrations under this type and key are ignored.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ChangeID), "Alert Message", "<script language=Javascript>  LogoutNavigator(); </script>")
    End Sub
    ''' <summary>
    ''' Applies the change chosen in SelectIDtoChange (its indexes as in
    ''' SelectIDtoChange_SelectedIndexChanged) from txtOldID to txtNewID; in merge mode the target
    ''' typed in CmbMergeID stands for the new ID, which the update procedures read from txtNewID.
    ''' </summary>
    Private Sub Update_ID()
        If chkMerge.Checked Then txtNewID.Text = CmbMergeID.Text
        If txtOldID.Text.Trim = "" OrElse txtNewID.Text.Trim = "" Then
            Alert.Show("Please enter both the old and the new ID.", "", False, "", Me.Page.Title)
            Exit Sub
        End If
        Select Case SelectIDtoChange.SelectedIndex
            Case 0 'ClientID
                fp_UpdateClientID()
            Case 1 'ActivityID
                fp_UpdateActivityID()
            Case 2, 7 'EmpID, VendorID
                fp_UpdateEmployeeID()
            Case 3 'SFS
                fp_UpdateSFS()
            Case 4 'Budget TM
                fp_UpdateBudgetID(True)
            Case 5 'Project
                fp_UpdateProjectID()
            Case 6 'Expenses
                fp_UpdateExpenseID()
            Case 8 'Expense Fee Schedule
                fp_UpdateEFS()
            Case 9 'Budget EX
                fp_UpdateBudgetID(False)
            Case 10 'Chart Of Accounts
                If chkMerge.Checked Then
                    fp_MergeAccount(ff_GetAccountDetail())
                Else
                    ff_UpdateCOA()
                End If
        End Select
    End Sub
End Class
