''' <summary>
''' Where gp_HandleSessionTimeout sends a request whose session is lost and whose login cannot be
''' restored: the session-expired message, with its link back to the login page.
''' </summary>
Public Class RedirectPage
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        gp_DisplaySessionTimeOutMessage("")
        Response.Write(gs_SessionExpireMessageRoot)
        Response.End()
    End Sub

End Class
