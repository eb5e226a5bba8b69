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

    ''' <summary>The view shows a message only to its sender or recipient, and its Delete leaves
    ''' another user's message alone; an inbox message deleted from the view or from the list only
    ''' goes to the trash (its sender still has it), so its attached files stay.</summary>
    <Fact>
    Public Sub OthersMessagesStayHiddenAndTrashedMessagesKeepTheirFiles()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("DELETE FROM MessageTable WHERE MessageFrom = 'MSTE2'")
        LoginSite.Execute("DELETE FROM LinkedFiles WHERE EmployeeID = 'MSTE2'")
        For Each lsRow As String() In {New String() {"1", "MSTE3", "MST for someone else"}, New String() {"2", "SUPERVISOR", "MST plans attached"}, New String() {"3", "SUPERVISOR", "MST photos attached"}}
            LoginSite.Execute("INSERT INTO MessageTable (MessageID, DeleteStatus, HasLinkedFiles, MessageDate, MessageReaded, MessageFrom, MessageTo, Message) VALUES (@p0, 0, -1, '2026-05-01 10:00:00', 0, 'MSTE2', @p1, @p2)",
                              "{0A540F00-0000-4000-8000-00000000000" & lsRow(0) & "}", lsRow(1), lsRow(2))
            LoginSite.Execute("INSERT INTO LinkedFiles (LinkedFileID, LinkedRecordID, EntryType, FileURL, Description, EmployeeID) VALUES (@p0, @p1, 16, 'mst.txt', 'MST file', 'MSTE2')",
                              "{0A540F00-0000-4000-8000-0000000000F" & lsRow(0) & "}", "{0A540F00-0000-4000-8000-00000000000" & lsRow(0) & "}")
        Next
        Const lsOthers As String = "Message/MessageView.aspx?MessageID=0a540f00-0000-4000-8000-000000000001&DeleteStatus=2"
        Dim lsView As String = LoginSite.GetPage(lsOthers, lcSession)
        Assert.DoesNotContain("MST for someone else", lsView)
        LoginSite.PostBack(lsOthers, lsView, "lnkDelete", lcSession)
        Assert.Equal("0|1", LoginSite.Scalar("SELECT DeleteStatus || '|' || (SELECT COUNT(*) FROM LinkedFiles WHERE LinkedRecordID = MessageID) FROM MessageTable WHERE Message = 'MST for someone else'"))

        Const lsMine As String = "Message/MessageView.aspx?MessageID=0a540f00-0000-4000-8000-000000000002&DeleteStatus=2"
        LoginSite.PostBack(lsMine, LoginSite.GetPage(lsMine, lcSession), "lnkDelete", lcSession)
        Dim lsList As String = LoginSite.GetPage("Message/MessageList.aspx", lcSession)
        Dim lsRowName As String = Regex.Match(lsList, "(gridMessage\$ctl\d+)\$chkSelect""[^<]*(?:<[^<]*){0,12}MST photos attached").Groups(1).Value
        Assert.NotEqual("", lsRowName)
        LoginSite.PostBack("Message/MessageList.aspx", lsList, "lnkDelete", lcSession, lsRowName & "$chkSelect=on")
        Assert.Equal("MST photos attached|2|1;MST plans attached|2|1", LoginSite.Scalar("SELECT group_concat(Message || '|' || DeleteStatus || '|' || (SELECT COUNT(*) FROM LinkedFiles WHERE LinkedRecordID = MessageID), ';') FROM (SELECT * FROM MessageTable WHERE MessageTo = 'SUPERVISOR' AND MessageFrom = 'MSTE2' ORDER BY Message)"))
    End Sub

End Class
