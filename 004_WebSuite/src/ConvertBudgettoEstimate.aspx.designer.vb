Partial Public Class Budget_ConvertBudgettoEstimate

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected WithEvents lnkNewOk As Global.System.Web.UI.WebControls.LinkButton

    Protected WithEvents lnkCancel As Global.System.Web.UI.WebControls.LinkButton

    Protected WithEvents txtEstimateID As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents txtEstimateDesc As Global.System.Web.UI.WebControls.TextBox
End Class
