' Stores the selected date-range choice as one string, both through gf_WriteSettings for the
' current user and in view state.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Class ProjectCenter_frmProjectCenterDetailsView
    Inherits BasePage

    Protected WithEvents ddDateRange As Global.System.Web.UI.WebControls.DropDownList

#Region "Account Isolation"

    Private Sub fp_SaveAccountDisplaySetting()
        Dim lsLastAccountFilter As String = ""

        ' Only the Custom choice carries dates, joined as "Custom|from|to"; any other choice is
        ' stored as its item text alone.
        If String.Equals(ddDateRange.SelectedItem.Text, "Custom") Then
            lsLastAccountFilter = ddDateRange.SelectedItem.Text + "|" + txtFromDate.Text + "|" + txtToDate.Text
        Else
            lsLastAccountFilter = ddDateRange.SelectedItem.Text
        End If

        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "LAST_ACCOUNT_FILTER", lsLastAccountFilter, True, Session("gs_UserID").ToString)

        ' Keeps the same string in view state so it survives postbacks of this page.
        ViewState("LAST_ACCOUNT_FILTER") = lsLastAccountFilter

    End Sub

#End Region

End Class
