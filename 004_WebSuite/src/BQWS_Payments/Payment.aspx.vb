Imports System.Data.OleDb
Imports WebSuite.BQENUMS
Imports System.Web.UI.WebControls
Imports System.Web.UI

Namespace BQWS_Payments
Partial Public Class Payment
    Inherits BasePage

    ''' <summary>
    ''' Business-layer payment object. It is created with False on every request, and on the first
    ''' load it is replaced by one created with True. The database type must be set again after each
    ''' creation.
    ''' </summary>
    Protected Obj_BL_Payment As WebSuite.BQENUMS.BL_Payments
    ''' <summary>
    ''' Data-layer counterpart of Obj_BL_Payment, created alongside it with the same flag. On
    ''' postbacks it reverts disbursements in fdt_PayDetails.
    ''' </summary>
    Protected Obj_DL_Payment As DL_Payments

    Protected WithEvents lnkAttachFiles As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstbxReference As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents ddViewBy As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblClient_Inv_ID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkShowActiveClientOnly As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowActiveProjectIDonly As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkApplyRet As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ddPayMethod As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtAmount As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPaymentDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtrem As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblprojname As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtInv_ClientID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lstclient As Global.System.Web.UI.WebControls.Image
    Protected WithEvents txtProjectID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lstproject As Global.System.Web.UI.WebControls.Image
    Protected WithEvents divPreviousPayment As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents gridPreviousPayments As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents ChkShowVoidPayments As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lstReporttypes As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents lstbxmemo As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents DivgridHeaderid As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Divgrid As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents grdApplyPayments As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblJsRtn As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents hdnConfirm As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Cleared after a postback from a grid amount or checkbox, once the disbursements have been
    ''' reverted on the server.
    ''' </summary>
    Protected WithEvents hdnjson As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnAmountAvailable As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Filled at the end of every Page_Load with the culture's short date pattern, lowercased and
    ''' with a four-digit year cut to two digits.
    ''' </summary>
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPaymentSavedMode As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCompanyClosingDateExpired As Global.System.Web.UI.WebControls.HiddenField

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ' The details of the payment being entered, kept in the user's session: the details window
    ' (PaymentDisbursement.aspx) reads and edits the same table.
    Friend Shared Property fdt_PayDetails As DataTable
        Get
            ' Lazily stores an empty DataTable on first read, so the getter never returns Nothing.
            ' Assigning Nothing through the setter just makes the next read start a fresh empty
            ' table.
            If HttpContext.Current.Session("Payment_PayDetails") Is Nothing Then HttpContext.Current.Session("Payment_PayDetails") = New DataTable
            Return HttpContext.Current.Session("Payment_PayDetails")
        End Get
        Set(ByVal value As DataTable)
            HttpContext.Current.Session("Payment_PayDetails") = value
        End Set
    End Property

    ''' <summary>
    ''' The order matters. The session and permission checks end the response before anything else
    ''' runs. Then the payment objects are built, the client-side label variables are written and
    ''' the details table is prepared. Only then is the first-load setup or the postback dispatch
    ''' done. The date pattern and default date run last, on every request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A stored ID that differs from the current SessionID shows the expiry message.
        ' Response.End stops the request here, so none of the code below runs.
        If Session("ID") <> Session.SessionID Then
            'the user is from another session
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()

        End If

        ' Compared late-bound, a missing flag equals False too, so a session without this
        ' permission entry is also refused.
        If Session("MainSecurity_PAYMENT") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        Obj_BL_Payment = New BL_Payments(CType(Session("cnGlobal"), OleDbConnection), False)
        Obj_DL_Payment = New DL_Payments(CType(Session("cnGlobal"), OleDbConnection), False)
        ' Any provider string other than "JET" (in any letter case) is treated as SQL.
        If Session("gs_DataProvider").ToUpper = "JET" Then

            Obj_BL_Payment.DatabaseType = BQWS_DataBaseType.MSAccess

        Else

            Obj_BL_Payment.DatabaseType = BQWS_DataBaseType.SQL

        End If
        ' The posted value of the project-name field is copied back into the label, HTML-encoded,
        ' so the label keeps what client script put in it.
        If Request.Form("lblprojname") IsNot Nothing Then lblprojname.Text = Server.HtmlEncode(Request.Form("lblprojname"))
        If Request.Form("txtrem") IsNot Nothing Then txtrem.Text = Request.Form("txtrem")
        gp_AddGlobalClientVar(Me.Page)


        ' Written straight into the response, ahead of the page markup, so client scripts can read
        ' the custom client and project labels as globals.
        Response.Write("<script language=javascript>var Client_CustomLabel = '" & Session("Client_CustomLabel") & "'; var gs_Project_CusLabels='" & Session("gs_Project_CusLabels_0") & "';</script>")
        ' Runs on every request, before the postback branch below hands fdt_PayDetails to
        ' RevertPaymentDisbursements.
        fp_CreateDataTableForDetails()
        If Page.IsPostBack = False Then

            ' First load only: the payment objects are rebuilt with True, so the database type is
            ' assigned again just below.
            Obj_BL_Payment = New BL_Payments(CType(Session("cnGlobal"), OleDbConnection), True)
            Obj_DL_Payment = New DL_Payments(CType(Session("cnGlobal"), OleDbConnection), True)
            If Session("gs_DataProvider").ToUpper = "JET" Then
                Obj_BL_Payment.DatabaseType = BQWS_DataBaseType.MSAccess

            Else
                Obj_BL_Payment.DatabaseType = BQWS_DataBaseType.SQL
            End If
            gp_FillNumofGridRowsDropdown(ddRows)

            ' Set so that when user clicks on NEW button, the fp_MsgConfirm() js might not be called. (Please see the gr_OnClientClick() js function.)

            ViewState("fb_IsInEditMode") = False


            'Auto assign the Appropriate Security level to the logged in user.
            Session("HasLinkedFiles") = False
            ' Runs before the project lookup further down, which reads Session("PaymentSecurity").
            GetPaymentSecurity(Session("gs_UserID").ToUpper)

            'Get Payment User Settings
            fp_GetPaymentSettings()
            SetCustomLabels()
            lstbxReference.DataSource = Obj_BL_Payment.GetReferences()
            lstbxReference.DataBind()
            lstbxmemo.DataSource = Obj_BL_Payment.GetMemo()
            lstbxmemo.DataBind()
            If Me.chkShowActiveClientOnly.Checked = True Then
                Obj_BL_Payment.ShowActiveOnly = True

            Else

                Obj_BL_Payment.ShowActiveOnly = False

            End If
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            Obj_BL_Payment.SkipEmployeeControl = CBool(Session("giPayment_SkipEmployeeControl"))

            Session("PayClients") = Obj_BL_Payment.GetClients()
            If Me.chkShowActiveProjectIDonly.Checked = True Then
                Obj_BL_Payment.ShowActiveOnly = True

            Else

                Obj_BL_Payment.ShowActiveOnly = False

            End If
            ' The grids load by client only if the textbox already holds an ID at this point. On a
            ' fresh page it is usually blank.
            If Me.txtInv_ClientID.Text.Trim <> "" Then
                GridPLoad(BQWS_ViewBY.Client, False)
                GridPreviousPaymentsLoad(BQWS_ViewBY.Client)
            End If
            UIChange(False)

            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            Obj_BL_Payment.SkipEmployeeControl = CBool(Session("giPayment_SkipEmployeeControl"))

            ' The fifth character of the security string decides the scope. For example "11110"
            ' has "0" there, so only the employee's own projects are fetched. The string must have
            ' at least five characters or Substring throws.
            If CType(Session("PaymentSecurity"), String).Substring(4, 1) = "0" Then
                Obj_BL_Payment.RetrieveEmployeeProjectsOnly = True

                Session("PayProjects") = Obj_BL_Payment.GetProjects()
            Else
                Session("PayProjects") = Obj_BL_Payment.GetProjects()
            End If

            ' PaymentcalledFrom lets other pages open this one pre-filled. POHISTORY selects the
            ' third view (invoice number) and calls the text-changed handler directly, with
            ' Nothing arguments, as though the user had typed pItemID.
            If Not (IsNothing(Request.QueryString("PaymentcalledFrom"))) AndAlso Request.QueryString("PaymentcalledFrom").ToUpper = "POHISTORY" Then

                Me.ddViewBy.SelectedIndex = 2

                Me.txtInv_ClientID.Text = Request.QueryString("pItemID")
                txtInv_ClientID_TextChanged(Nothing, Nothing)
            End If

            ' RETAINERHISTORY prefers a client ID over a project ID. Appending "" makes a missing
            ' query value compare as empty.
            If Not (IsNothing(Request.QueryString("PaymentcalledFrom"))) AndAlso Request.QueryString("PaymentcalledFrom").ToUpper = "RETAINERHISTORY" Then
                If CStr(Request.QueryString("pClientID") & "") <> "" Then
                    Me.ddViewBy.SelectedIndex = 0

                    Me.txtInv_ClientID.Text = Request.QueryString("pClientID")
                    txtInv_ClientID_TextChanged(Nothing, Nothing)

                Else
                    If CStr(Request.QueryString("pProjectID") & "") <> "" Then
                        Me.ddViewBy.SelectedIndex = 1
                        Me.txtProjectID.Text = Request.QueryString("pProjectID")
                        txtProjectID_TextChanged(Nothing, Nothing)
                    End If

                End If

            End If

            ' RETAINERINVOICE prefers the project ID. The amount is filled in before the handler
            ' runs, and apply-retainer is checked afterwards even when neither ID was supplied.
            If Not (IsNothing(Request.QueryString("PaymentcalledFrom"))) AndAlso Request.QueryString("PaymentcalledFrom").ToUpper = "RETAINERINVOICE" Then

                If CStr(Request.QueryString("pProjectID") & "") <> "" Then
                    Me.ddViewBy.SelectedIndex = 1
                    Me.txtProjectID.Text = Request.QueryString("pProjectID")
                    If Not Request.QueryString("pPayAmount") Is Nothing Then
                        Me.txtAmount.Text = Request.QueryString("pPayAmount")
                    End If
                    txtProjectID_TextChanged(Nothing, Nothing)

                Else

                    If CStr(Request.QueryString("pClientID") & "") <> "" Then
                        Me.ddViewBy.SelectedIndex = 0
                        Me.txtInv_ClientID.Text = Request.QueryString("pClientID")
                        If Not Request.QueryString("pPayAmount") Is Nothing Then
                            Me.txtAmount.Text = Request.QueryString("pPayAmount")
                        End If
                        txtInv_ClientID_TextChanged(Nothing, Nothing)
                    End If

                End If

                Me.chkApplyRet.Checked = True

            End If

            ' CREDITMEMO supports only a project ID; without one nothing is pre-filled.
            If Not (IsNothing(Request.QueryString("PaymentcalledFrom"))) AndAlso Request.QueryString("PaymentcalledFrom").ToUpper = "CREDITMEMO" Then
                If CStr(Request.QueryString("pProjectID") & "") <> "" Then
                    Me.ddViewBy.SelectedIndex = 1
                    Me.txtProjectID.Text = Request.QueryString("pProjectID")
                    txtProjectID_TextChanged(Nothing, Nothing)
                End If
            End If
            gp_MessageAlert(1, Page, False)
            ' A single click posts back only for the "Cancel" entry, while a double click posts
            ' back with any selected report type. Both are caught by the lstReporttypes check on
            ' postback.
            lstReporttypes.Attributes.Add("onClick", "if (document.getElementById('lstReporttypes').value=='Cancel'){__doPostBack('lstReporttypes',this.value);}")
            lstReporttypes.Attributes.Add("ondblclick", "__doPostBack('lstReporttypes',this.value);")
        Else

            ' The posted event source names the control that raised __doPostBack, and its argument
            ' carries the chosen report type.
            If Request.Form(postEventSourceID).Equals("lstReporttypes") Then
                fp_PrintDetails(Request.Form(postEventArgumentID))

            End If
            ' Postbacks from controls whose IDs contain txtAmntApp or chkSelInv (the
            ' applied-amount boxes and invoice checkboxes) undo the disbursements named by the
            ' event argument in the session details table.
            If Request.Form(postEventSourceID).Contains("txtAmntApp") Or Request.Form(postEventSourceID).Contains("chkSelInv") Then

                Obj_DL_Payment.RevertPaymentDisbursements(fdt_PayDetails, Request.Form(postEventArgumentID))

                'Reset the hidded field json, once we have reverted the payment applied in the FROM SERVER RECEVEID JSON 
                If hdnjson.Value <> "" Then
                    hdnjson.Value = ""
                End If

            End If

            ' A client-side post with the source "UnsavedPayment" saves the payment being edited.
            If Request.Form(postEventSourceID) = "UnsavedPayment" Then
                fp_SaveEditedPayment()

            End If


        End If
        ' For example "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy".
        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
        If txtPaymentDate.Text.Trim = "" Then
            ' An empty date defaults to today, converted to text using the current culture.
            txtPaymentDate.Text = Today()
        End If
    End Sub

    ''' <summary>
    ''' Only runs when a PayID is in ViewState. The link's tooltip becomes the message returned for
    ''' that payment. Any failure is swallowed and the tooltip is left as it was.
    ''' </summary>
    Private Sub fp_GetLinkedFilesCount()
        Dim s_FilesInfoMessage As String
        Try

            If ViewState("PayID") Is Nothing = False Then
                s_FilesInfoMessage = gf_GetLinkFilesCount(10, ViewState("PayID").ToString, 0)

                lnkAttachFiles.ToolTip = s_FilesInfoMessage
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Renames the first and thirteenth payment methods after the session's check label (the latter
    ''' with an "E-" prefix). The dropdown must therefore hold at least 13 items.
    ''' </summary>
    Private Sub SetCustomLabels()
        ddPayMethod.Items(0).Text = CType(Session("CMainCheck"), String)
        ddPayMethod.Items(12).Text = "E-" & Session("CMainCheck")
    End Sub
    ''' <summary>
    ''' Joins the pay-method index, view-by value, client ID and project ID with Chr(254), in that
    ''' order. For example index 2, view "1", client "C01" and no project give "2", "1", "C01", ""
    ''' separated by that character. Whatever reads Payment_DisplaySettings must split the same way.
    ''' Errors are swallowed.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim s_Value As String
        Dim s_UserID As String
        Dim s_Temp As String
        Try

            s_UserID = Session("gs_UserID").ToUpper
            s_Value = ""
            s_Value = s_Value & ddPayMethod.SelectedIndex.ToString
            s_Temp = Chr(254)
            s_Value = s_Value & s_Temp & ddViewBy.SelectedValue
            s_Temp = Chr(254)
            s_Value = s_Value & s_Temp & txtInv_ClientID.Text
            s_Temp = Chr(254)
            s_Value = s_Value & s_Temp & txtProjectID.Text


            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "Payment_DisplaySettings", s_Value, True, s_UserID)

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Runs on the dropdown's Load event every request. It renames the client and project entries
    ''' after the custom labels, then enables or disables the ID inputs and pickers to suit the
    ''' selected view. The project view leaves the ID label text unchanged.
    ''' </summary>
    Protected Sub ddViewBy_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddViewBy.Load
        ddViewBy.Items(0).Text = CStr(Session("Client_CustomLabel"))
        ddViewBy.Items(1).Text = CStr(Session("gs_Project_CusLabels_0"))

        If ddViewBy.SelectedIndex = 0 Then
            lblClient_Inv_ID.Text = CStr(Session("Client_CustomLabel") & " ID:")
            txtProjectID.Enabled = True
            lstproject.Enabled = True
            lstclient.Enabled = True

        ElseIf ddViewBy.SelectedIndex = 1 Then
            txtProjectID.Enabled = True
            lstproject.Enabled = True
            lstclient.Enabled = False
            txtInv_ClientID.Enabled = False
        ElseIf ddViewBy.SelectedIndex = 2 Then
            ' In the invoice and reference views the project textbox and picker are disabled,
            ' since the single ID box holds the number.
            lblClient_Inv_ID.Text = "Invoice No.:"
            txtProjectID.Enabled = False
            lstproject.Enabled = False
        ElseIf ddViewBy.SelectedIndex = 3 Then
            lblClient_Inv_ID.Text = "Reference No.:"
            txtProjectID.Enabled = False
            lstproject.Enabled = False

        End If
    End Sub

End Class
End Namespace
