Partial Public Class Project

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''pnlBottom control.
    '''</summary>
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''txtFind control.
    '''</summary>
    Protected WithEvents txtFind As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cmdFind control.
    '''</summary>
    Protected WithEvents cmdFind As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkHelp control.
    '''</summary>
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkPrint control.
    '''</summary>
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkNew control.
    '''</summary>
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkPrintProjectDetailList control.
    '''</summary>
    Protected WithEvents lnkPrintProjectDetailList As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkPrintProjectAcctTranDetails control.
    '''</summary>
    Protected WithEvents lnkPrintProjectAcctTranDetails As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkPrintProjectTEAcct control.
    '''</summary>
    Protected WithEvents lnkPrintProjectTEAcct As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkPrintProjectExpenseByExp control.
    '''</summary>
    Protected WithEvents lnkPrintProjectExpenseByExp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkPrintProjectGrps control.
    '''</summary>
    Protected WithEvents lnkPrintProjectGrps As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkPrintProjectMgrBillngAnalys control.
    '''</summary>
    Protected WithEvents lnkPrintProjectMgrBillngAnalys As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkPrintProjectTE control.
    '''</summary>
    Protected WithEvents lnkPrintProjectTE As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkPrintProjectTimeRecords control.
    '''</summary>
    Protected WithEvents lnkPrintProjectTimeRecords As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkPrintProjectDueDate control.
    '''</summary>
    Protected WithEvents lnkPrintProjectDueDate As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkChange control.
    '''</summary>
    Protected WithEvents lnkChange As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkGroup control.
    '''</summary>
    Protected WithEvents lnkGroup As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Label3 control.
    '''</summary>
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddRows control.
    '''</summary>
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chkShowActive control.
    '''</summary>
    Protected WithEvents chkShowActive As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''gridProject control.
    '''</summary>
    Protected WithEvents gridProject As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''Hidden3 control.
    '''</summary>
    Protected WithEvents Hidden3 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hidSelectedRow control.
    '''</summary>
    Protected WithEvents hidSelectedRow As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnScrollPos control.
    '''</summary>
    Protected WithEvents hdnScrollPos As Global.System.Web.UI.WebControls.HiddenField

End Class
