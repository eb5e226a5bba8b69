' The message pages through the running site, behind the login: Compose, Reply and Forward open the
' compose page. The rows this file makes have IDs that start with MST.
<Collection("Site")>
Public Class MessagesSiteTests

    Private ReadOnly LoginSite As LoginSite

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
    End Sub

    ''' <summary>A received message's Reply opens the compose page with its sender in To, and Send
    ''' stores the reply to them; its Forward opens the compose page with the message's text; the
    ''' list's Compose opens it empty.</summary>
    <Fact>
    Public Sub ReplyAndForwardOpenTheComposePageFilled()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, LoginID, EmpFName, EmpLName, Status, IsSub) VALUES ('MSTE1', 'MSTE1', 'Mo', 'Stone', 'Active', 0)")
        LoginSite.Execute("DELETE FROM MessageTable WHERE MessageFrom = 'MSTE1' OR MessageTo = 'MSTE1'")
        Dim lcSender As System.Net.CookieContainer = LoginSite.LoggedIn("MSTE1", "MSTE1")
        LoginSite.PostBack("Message/MessageCompose.aspx", LoginSite.GetPage("Message/MessageCompose.aspx", lcSender), "lnkSend", lcSender, "txtTo=SUPERVISOR", "txtMessage=MST survey done")

        Dim lsList As String = LoginSite.GetPage("Message/MessageList.aspx", lcSession)
        Assert.Contains("id=""lnkComposeMessage"" onclick=""javascript:location.href=&#39;MessageCompose.aspx&#39;;", lsList)
        Dim lsViewPath As String = "Message/" & WebUtility.HtmlDecode(Regex.Match(lsList, "href=""(MessageView\.aspx\?MessageID=[^""]*)"">MST survey done<").Groups(1).Value)
        Dim lsView As String = LoginSite.GetPage(lsViewPath, lcSession)
        Assert.Contains("value=""MSTE1"" readonly=""ReadOnly"" name=""txtFromID""", lsView)
        Assert.Contains("MessageCompose.aspx?To=&#39;+encodeURIComponent(document.getElementById(&#39;txtFromID&#39;).value)", lsView)

        Dim lsReply As String = LoginSite.GetPage("Message/MessageCompose.aspx?To=MSTE1", lcSession)
        Assert.Contains("value=""MSTE1"" name=""txtTo""", lsReply)
        LoginSite.PostBack("Message/MessageCompose.aspx?To=MSTE1", lsReply, "lnkSend", lcSession, "txtMessage=MST thanks")
        Assert.Equal("SUPERVISOR|MST thanks", LoginSite.Scalar("SELECT MessageFrom || '|' || Message FROM MessageTable WHERE MessageTo = 'MSTE1'"))
        ' Forward posts the view back, which hands its text to the compose page (not in the address).
        Dim lsForward As String = LoginSite.PostBack(lsViewPath, lsView, "lnkForward", lcSession)
        Assert.Contains("name=""txtTo""", lsForward)
        Assert.Contains("From : MSTE1" & vbLf & "To : SUPERVISOR" & vbLf, lsForward)
        Assert.Contains(vbLf & "MST survey done</textarea>", lsForward)
    End Sub

End Class
