Partial Public Class ExpenseCode_ExpenseCode

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkUpdate As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkChange As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents hidSelectedRow As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents gridExpense As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblSelectedExpense As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtexpcode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtexpsub As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtexpdesc As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtexpcost As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtexpmarkup As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkBillable As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkReimbursable As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lbtax1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtexprat1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbtax2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtexprat2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbtax3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtexprat3 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPurchaseTax As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ddExpType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDIncAccntID As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDExpnseAccntID As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddClass As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents TxtOther1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtOther2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtOther3 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtexpmemo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkinactive As Global.System.Web.UI.WebControls.CheckBox

End Class
