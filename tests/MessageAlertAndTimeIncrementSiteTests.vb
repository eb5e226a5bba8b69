Imports Xunit

' Through the running site, behind the login: the message alert of a list
' screen and the global settings' time increment. The messages this file makes have IDs that start
' with M58H; they and the time increment setting are removed after each test.
<Collection("Site")>
Public Class MessageAlertAndTimeIncrementSiteTests
    Implements IDisposable

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    ''' <summary>The client list's alert of unread client messages points to the newest of those,
    ''' not to a newer message of another kind.</summary>
    <Fact>
    Public Sub TheMessageAlertPointsToAMessageOfItsOwnKind()
        LoginSite.Execute("INSERT OR REPLACE INTO MessageTable (MessageID, DeleteStatus, HasLinkedFiles, MessageDate, MessageReaded, MessageFrom, MessageTo, Message, MessageAction) " &
                          "VALUES ('M58HM5', 0, 0, '2099-05-01 10:00:00', 0, 'M58HE', 'SUPERVISOR', 'M58H client note', '5'), ('M58HM9', 0, 0, '2099-05-02 10:00:00', 0, 'M58HE', 'SUPERVISOR', 'M58H review note', '9')")
        Assert.Matches("gf_displayMessageAlert\(\d+,'M58HM5'", LoginSite.GetPage("Client/Client.aspx", mcSession))
    End Sub

    ''' <summary>A time increment stored as a whole number of hours opens as that time, not as an
    ''' empty box.</summary>
    <Fact>
    Public Sub AWholeHourTimeIncrementOpensAsATime()
        LoginSite.Execute("INSERT OR REPLACE INTO BQSTable (ParamName, ParamValue) VALUES ('FRMTIMECARD_TIMEINCR', '1')")
        Assert.Matches("value=""1:00"" name=""txtMinTIncVal""", LoginSite.GetPage("ApplicationSettings/GlobalSettings.aspx", mcSession))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM MessageTable WHERE MessageFrom = 'M58HE'")
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'FRMTIMECARD_TIMEINCR'")
    End Sub

End Class
