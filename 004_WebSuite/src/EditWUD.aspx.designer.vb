Partial Public Class EditWUD

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected WithEvents gridWUD As Global.System.Web.UI.WebControls.DataGrid

    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton

    Protected WithEvents LinkReturn As Global.System.Web.UI.WebControls.LinkButton
End Class
