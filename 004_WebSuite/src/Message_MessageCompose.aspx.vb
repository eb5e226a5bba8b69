Imports System.Web

''' <summary>
''' A new message. The pages that open it (a submitted purchase order, a rejected PTO request: the
''' query string's CalledFrm) leave the employees to write to in Session("pSubmittedBy"), one ID or
''' several joined by commas; the message pages' Reply gives the query string's To (the sender),
''' Forward leaves the text forwarded in Session("pForwardMessage"). Send stores one message a
''' recipient through gf_SendMessage, as the notifications are stored, where MessageList and
''' MessageView read them.
''' </summary>
Public Class Message_MessageCompose
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Not Page.IsPostBack Then
            txtTo.Text = IIf(Request.QueryString("CalledFrm") <> "", Session("pSubmittedBy"), Request.QueryString("To")) & ""
            txtMessage.Text = Session("pForwardMessage") & ""
            Session("pForwardMessage") = Nothing
        End If
    End Sub

    Protected Sub lnkSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSend.Click
        If txtTo.Text.Trim = "" Or txtMessage.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Message_MessageCompose), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Message','Please enter the recipient and the message.'); </script>")
            Exit Sub
        End If
        For Each lsTo As String In txtTo.Text.Split(","c)
            If lsTo.Trim <> "" Then gf_SendMessage(txtMessage.Text.Trim, lsTo.Trim, CStr(Session("gs_UserID")))
        Next
        Response.Redirect("MessageList.aspx?List=SendItem")
    End Sub

End Class
