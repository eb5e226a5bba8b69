Partial Public Class ProjectCenter_frmProjectCenterDetailsView

    Protected WithEvents LblTotalAHours As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LblTotalBHours As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblBillAmt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCliRetainerAvl As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblEarnedValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblEarnedValuePercent As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExpBilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExpUnBilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExpenseAmtBilledToDt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExtraExpBIlled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExtraExpBillable As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExtraExpUnBilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExtraLaborAmt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExtraServicesBilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExtraServicesUnBilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblGrossBilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblNetLaborBillAmt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjRetainerAvl As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblRetUsed As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblRetainerPaid As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblServiceAmtBilledToDt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblServicesUnBilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotAmtBillable As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotAmtPaid As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotExpBillAmt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotLbrBillAmt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalAmtOwed As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalBillable As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalExpBillable As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalExpUnBilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalServicesBilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalServicesUnBilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalUnBilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTotalSpent As Global.System.Web.UI.WebControls.TextBox

End Class
