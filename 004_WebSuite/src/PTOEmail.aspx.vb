Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb
''' <summary>
''' Code-behind for a page that prefills a paid-time-off request email from query-string values on
''' first load and sends it when the user clicks Send.
''' </summary>
Public Class PTO_PTOEmail
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSend As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtTo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblBody As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtAreaBody As Global.System.Web.UI.HtmlControls.HtmlTextArea

#Region " Page Events "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' 	Purpose : Fill in the recipient and the body of the request email

        If Page.IsPostBack = False Then
            'Get the approver's Email address
            If Not Request.QueryString("to") Is Nothing Then
                ' The "to" query value is an employee ID, not an address; "$$" is turned back into
                ' "&" and single quotes are doubled to fit the SQL string literal, so "A$$B" looks
                ' up EmployeeID 'A&B'.
                Dim s_managerEmail As String = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & Request.QueryString("to").Replace("$$", "&").Trim.Replace("'", "''") & "';", Session("cnGlobal"))
                txtTo.Text = s_managerEmail
            End If

            If Not Request.QueryString("from") Is Nothing And Not Request.QueryString("hours") Is Nothing Then
                ' The body is assembled only when both "from" and "hours" are present; the
                ' sentence deliberately ends with "starting on " so the date range from the next
                ' block can complete it.
                txtAreaBody.Value = txtAreaBody.Value & Request.QueryString("from").Replace("$$", "&") & " has requested Personal Time off for " & Request.QueryString("hours") & " hours, starting on "
            End If

            If Not Request.QueryString("dateFrom") Is Nothing And Not Request.QueryString("dateTo") Is Nothing Then
                ' If the dates are missing, the body runs straight from "starting on " into the
                ' closing sentence below, because no separator is added here.
                txtAreaBody.Value = txtAreaBody.Value & Request.QueryString("dateFrom") & " and ending on " & Request.QueryString("dateTo") & "." & Environment.NewLine
            End If

            ' This closing sentence is appended on every first load, so the body is never empty
            ' even when no query values arrive.
            txtAreaBody.Value = txtAreaBody.Value & "Please go to the PTO Review screen to approve or reject the request."
        End If
    End Sub

    ''' <summary>
    ''' Adds the client-side onblur check to the recipient box on every render, including postbacks.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' 	Purpose : Register any client side attributes here

        txtTo.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")
    End Sub

#End Region

#Region " Control Events "

    Protected Sub lnkSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSend.Click
        ' 	Purpose : Sends the Email request using the data from the email screen

        fp_SetSendValues()
    End Sub

#End Region

#Region " Procedures "
    ''' <summary>
    ''' Only an empty recipient is rejected on the server; the address format is left to the
    ''' client-side onblur check.
    ''' </summary>
    Protected Sub fp_SetSendValues()
        ' 	Purpose : Look up the sender's address and send the email request

        If txtTo.Text = "" Then
            Alert.Show("The E-mail address you entered seems incorrect!", "", False, "", Page.Title)
            Exit Sub
        End If

        'Get the user's Email address
        Dim s_fromEmail As String = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "';", Session("cnGlobal"))
        Dim s_Response As String
        ' When the signed-in user has no stored address, the sender falls back to the configured
        ' SMTP_EMAIL_FROM setting.
        If s_fromEmail = "" Then s_fromEmail = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "SMTP_EMAIL_FROM", "", False, "")

        ' The subject reuses the raw "to" employee ID (with "$$" restored to "&"), or an empty
        ' string when it is absent.
        s_Response = gf_SendEmail(txtTo.Text, "", "", s_fromEmail, "Approver:- " & If(Request.QueryString("to"), "").Replace("$$", "&") & " has a Personal Time off request waiting for approval", txtAreaBody.Value)
        Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOEmail), "Alert Message", "<script language=Javascript>  LogoutNavigator(true); </script>")

    End Sub
#End Region

    Protected Sub lnkClose_Click(sender As Object, e As EventArgs) Handles lnkClose.Click
        ' Close runs the same client script as after a send, without sending anything.
        Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOEmail), "Alert Message", "<script language=Javascript>  LogoutNavigator(true); </script>")
    End Sub
End Class
