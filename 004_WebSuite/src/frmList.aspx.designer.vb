Partial Public Class frmList

    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label

End Class
