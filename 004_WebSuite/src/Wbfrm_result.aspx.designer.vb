Partial Public Class Wbfrm_result

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lnkNewSearch As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents gridResult As Global.System.Web.UI.WebControls.DataGrid

End Class
