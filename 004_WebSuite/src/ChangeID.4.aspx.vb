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
End Class
