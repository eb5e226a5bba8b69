' Test code only: LoginSite puts this handler into the running site for the
' tests of what lies behind the login, and takes it out again. A request with UserID and Password
' gives the session what a successful gf_LoginValidateCode gives it after its licence check, in
' its order, through the program's own routines. The licence check (gf_IsRegistered), the web-user
' count (gf_IsWebUser) and the seat count of gf_UserLog are not called: nothing passes them.
' The browser's session starts at the login page (Default.aspx) first, as it does for a user.
Public Class LoggedInSession
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        Dim Session As System.Web.SessionState.HttpSessionState = context.Session
        Dim lsStatus As String = ""
        Session("gs_ClientIPAddress") = WebSuite.gf_GetClientIPAddress()
        Session("ID") = Session.SessionID
        ' As gf_ValidateViewState does before the login.
        WebSuite.gp_LoadApplicationSettings()
        WebSuite.gp_cnGlobal(True)
        Session("gb_SecurityOn") = False
        If Not WebSuite.gf_IsValidBQPassword(context.Request.QueryString("UserID"), context.Request.QueryString("Password"), lsStatus) Then
            context.Response.StatusCode = 403
            context.Response.Write(lsStatus)
            Return
        End If
        WebSuite.gp_SetSecuritySessionVariables()
        If Session("gb_SecurityOn") = True Then
            WebSuite.gp_GetMainSecurity(Session("gs_UserID").ToString)
            WebSuite.gp_GetStandardReportsSecurity(Session("gs_UserID").ToString)
            WebSuite.gp_getOtherUserSecurity(Session("gs_UserID").ToString)
            WebSuite.gf_GetSystemSettingUserSecurity(Session("gs_UserID").ToString)
        End If
        WebSuite.gp_GetWebiSettings()
        WebSuite.gp_SetDecFormat()
        WebSuite.gp_GetCustomLabels()
        WebSuite.gp_GetCustomActivities()
        context.Response.Write("Logged in: " & Session("gs_UserID"))
    End Sub

    Public ReadOnly Property IsReusable As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
