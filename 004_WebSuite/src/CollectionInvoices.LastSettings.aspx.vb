' Restores the user's last collection filter choices from stored per-user settings into the page's
' controls. It also forwards the invoice grid's selection change to its handler, passing the
' selected item as the sender.
Imports System.Data.OleDb
Imports System.Drawing
Imports Microsoft.Exchange
Imports BQTimeLock2015Netx64
Imports Net
Imports System.Drawing.Imaging
Imports System.Web.UI.WebControls

Partial Public Class CollectionInvoices
    Inherits BasePage

#Region "Private Functions"
    Private Sub fp_GetLastSettings()
        Dim lcParams As String
        Dim loParams() As String

        Dim sdate As Date
        Dim edate As Date

        lcParams = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "Collection_Settings", "", True, Session("gs_UserID").ToUpper)

        If lcParams = "" Then Exit Sub

        ' The stored value is split on Chr(254). Item 0 is the view-by value, items 1 and 2 are
        ' the from/to text, item 3 is the period value, and items 4 and 5 are the custom dates.
        loParams = lcParams.Split(Chr(254))

        ' A stored value that is missing from the list makes IndexOf return -1.
        cmbViewBy.SelectedIndex = cmbViewBy.Items.IndexOf(cmbViewBy.Items.FindByValue(loParams(0)))
        txtFrom.Text = loParams(1)
        txtTo.Text = loParams(2)
        ddPTOPeriod.SelectedIndex = ddPTOPeriod.Items.IndexOf(ddPTOPeriod.Items.FindByValue(loParams(3)))

        If loParams(3).Contains("Custom") Then
            txtDateFrom1.Visible = True
            txtDateTo1.Visible = True
            txtDateFrom1.Text = loParams(4)
            txtDateTo1.Text = loParams(5)
        Else
            ' For a non-custom period the dates are recomputed from the selected item's display
            ' text, so any stored items 4 and 5 are ignored.
            gp_selStaticDate(ddPTOPeriod.SelectedItem.Text, sdate, edate)
            txtDateFrom1.Text = sdate
            txtDateTo1.Text = edate
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Passes the grid's selected item on to the handler.
    ''' </summary>
    Private Sub gridIRCC_SelectedIndexChangedRelay(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridIRCC.SelectedIndexChanged
        gridIRCC_SelectedIndexChanged(gridIRCC.SelectedItem, e)
    End Sub

End Class
