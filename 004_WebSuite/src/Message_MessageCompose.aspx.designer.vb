Partial Public Class Message_MessageCompose

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected WithEvents txtTo As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents txtMessage As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents lnkSend As Global.System.Web.UI.WebControls.LinkButton
End Class
