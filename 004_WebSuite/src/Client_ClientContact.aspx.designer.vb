Partial Public Class Client_ClientContact

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkUpdate As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClone As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents txtClientID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents gridContact As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents txtCliConID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkMain As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtSalutation As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMI As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtLName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTitle As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCompany As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDept As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtStreet As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtStreet2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCity As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtState As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtZip As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCountry As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtWPhone As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExt As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtWFax As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtHPhone As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtHFax As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMobile As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPager As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmail As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtOther1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtOther2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtOther3 As Global.System.Web.UI.WebControls.TextBox

End Class
