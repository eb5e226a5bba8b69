Partial Public Class FilterPageActivity

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lnkSaveProjFilters As Global.System.Web.UI.WebControls.LinkButton

    Protected WithEvents LinkReturn As Global.System.Web.UI.WebControls.LinkButton

    Protected WithEvents gridActivity As Global.System.Web.UI.WebControls.DataGrid
End Class
