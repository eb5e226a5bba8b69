Partial Public Class NewEstimate

    '''<summary>
    '''Form1 control.
    '''</summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Panel3 control.
    '''</summary>
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lnkNewHelp control.
    '''</summary>
    Protected WithEvents lnkNewHelp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkNewOk control.
    '''</summary>
    Protected WithEvents lnkNewOk As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkNewCancel control.
    '''</summary>
    Protected WithEvents lnkNewCancel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Panel1 control.
    '''</summary>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblTitle control.
    '''</summary>
    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pnlNewScheduleID control.
    '''</summary>
    Protected WithEvents pnlNewScheduleID As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblID2 control.
    '''</summary>
    Protected WithEvents lblID2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSchedDesc control.
    '''</summary>
    Protected WithEvents lblSchedDesc As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkBasedOn control.
    '''</summary>
    Protected WithEvents chkBasedOn As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtDesc control.
    '''</summary>
    Protected WithEvents txtDesc As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RequiredFieldValidator1 control.
    '''</summary>
    Protected WithEvents RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''txtID control.
    '''</summary>
    Protected WithEvents txtID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ddBasedOn control.
    '''</summary>
    Protected WithEvents ddBasedOn As Global.System.Web.UI.WebControls.DropDownList
End Class
