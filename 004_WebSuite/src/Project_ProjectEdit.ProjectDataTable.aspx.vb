' Loads the current project's row into a data table and saves the page's cost, billing, hours and
' payment label texts into session state under keys that match the control names.
Imports System.Math
Imports System.Data.OleDb
Imports System.Web.UI


Partial Public Class Project_ProjectEdit
    Inherits BasePage

    Private Sub fp_PopulateProjectDataTable(Optional ByVal FillTable As Boolean = False)
        ' The query runs only when the table is still empty or the caller passes FillTable;
        ' otherwise the rows already loaded are reused.
        If f_dtProject.Rows.Count < 1 Or FillTable = True Then
            dAdapterDest = New OleDbDataAdapter("SELECT Project.* " & _
                   "FROM Project " & _
                   "WHERE ProjectID=?", CStr(Session.Item("gs_ConnectString")))
            ' OleDb matches parameters by position, so the "?" name is only a placeholder.
            ' Appending "" passes a string even when the session item is missing.
            dAdapterDest.SelectCommand.Parameters.AddWithValue("?", CStr(Session.Item("ProjectID")) & "")

            ' Fill opens and closes the connection itself.
            dAdapterDest.Fill(f_dtProject)
        End If
    End Sub
    
    ''' <summary>
    ''' The values stored are the labels' display text as shown, not parsed numbers.
    ''' </summary>
    Private Sub fp_CopySessionVariables()

        Session.Item("lblNetLaborCost") = lblNetLaborCost.Text
        Session.Item("lblExtraLaborCost") = lblExtraLaborCost.Text
        Session.Item("lblTotLbrCostAmt") = lblTotLbrCostAmt.Text

        Session.Item("lblNetLaborBillAmt") = lblNetLaborBillAmt.Text
        Session.Item("lblExtraLaborAmt") = lblExtraLaborAmt.Text
        Session.Item("lblTotLbrBillAmt") = lblTotLbrBillAmt.Text

        Session.Item("lblNonReimbExpCost") = lblNonReimbExpCost.Text
        Session.Item("lblReimbExpCost") = lblReimbExpCost.Text
        Session.Item("lblTotExpCostAmt") = lblTotExpCostAmt.Text
        Session.Item("lblTotalCost") = lblTotalCost.Text

        Session.Item("lblTotExpBillAmt") = lblTotExpBillAmt.Text
        Session.Item("lblTotAmtBillable") = lblTotAmtBillable.Text
        Session.Item("lblTotAmtBilled") = lblTotAmtBilled.Text

        Session.Item("LblTotalAHours") = LblTotalAHours.Text
        Session.Item("LblTotalBHours") = LblTotalBHours.Text

        Session.Item("lblTotAmtPaid") = lblTotAmtPaid.Text
        Session.Item("lblRetainerPaid") = lblRetainerPaid.Text
        Session.Item("lblTotalAmtOwed") = lblTotalAmtOwed.Text

    End Sub

End Class
