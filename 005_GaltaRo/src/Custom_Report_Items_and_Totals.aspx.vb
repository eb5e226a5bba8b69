' Checks the date range of each checked date option, shows a modal alert and stops on an invalid
' date, and otherwise sets the view mode and calls fp_Print with the report key.
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    Private Sub fp_ViewReport()
        Dim sDateFrom As String = ""
        Dim sDateTo As String = ""

        ' Each option is validated on its own, so if chk1 and chk2 are both checked, both ranges
        ' must be valid; an empty text box fails IsDate.
        If chk1.Checked = True Then
            sDateFrom = txtDateFrom1.Text
            sDateTo = txtDateTo1.Text
            If (Not IsDate(sDateFrom)) Or (Not IsDate(sDateTo)) Then
                ' The alert script is registered for the page and the method exits, so fp_Print is
                ' not called on this postback.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please Enter Valid Date(s).');</script>")
                Exit Sub
            End If
        End If

        If chk2.Checked = True Then
            sDateFrom = txtDateFrom2.Text
            sDateTo = txtDateTo2.Text
            If (Not IsDate(sDateFrom)) Or (Not IsDate(sDateTo)) Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please Enter Valid Date(s).');</script>")
                Exit Sub
            End If
        End If

        ' ViewState is set before fp_Print runs, so the "VIEWER" mode is already stored when the
        ' report is requested.
        ViewState("ViewAs") = "VIEWER"
        fp_Print("PVLegacy")

    End Sub

End Class
