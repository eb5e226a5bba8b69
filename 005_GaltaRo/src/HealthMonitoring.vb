' ASP.NET health-monitoring provider that turns error web events into HTML e-mails sent over SMTP.
' Initialize reads the mail settings from the provider configuration. ProcessEvent either passes
' events to the base buffering logic or mails a single event at once. Buffered events come back in
' batches through ProcessEventFlush, which formats them into the shared StringBuilder before
' SendMail sends it. The builder is cleared after each send, so each mail holds only its own
' events.
Option Strict On
Option Explicit On

Imports System.Text
Imports System.Net.Mail
Imports System.Net
Imports System.Configuration.Provider
Imports System.Web
Imports System.Web.UI
Imports System.Web.Management
Imports System.Web.UI.WebControls

''' <summary>
''' Web event provider that e-mails error event details
''' </summary>
Public Class HealthMonitoring
    Inherits BufferedWebEventProvider
    Protected emailTo As String = String.Empty
    Protected emailFrom As String = String.Empty
    ''' <summary>
    ''' Used when no Subject key is configured; ProcessEventFlush appends the first exception's type
    ''' name to it once.
    ''' </summary>
    Protected emailSubject As String = "Exception in WS2014"
    ''' <summary>
    ''' Set after that first append, so later flushes keep the same subject instead of adding more
    ''' names.
    ''' </summary>
    Protected emailSubjectModified As Boolean = False
    Protected emailUserName As String = String.Empty
    Protected emailPassword As String = String.Empty
    Protected emailHost As String = String.Empty
    Protected emailPort As Integer = 25
    ''' <summary>
    ''' Shared by ProcessEvent and ProcessEventFlush as the mail body that SendMail reads.
    ''' </summary>
    Protected sb As StringBuilder = New StringBuilder()

    Public Sub New()

    End Sub
    Public Overrides Sub Initialize(name As String, config As System.Collections.Specialized.NameValueCollection)
        Me.emailTo = config("To")
        ' Each key is removed after reading, before the base Initialize runs, because the base
        ' rejects configuration attributes it does not recognise.
        config.Remove("To")

        Me.emailFrom = config("From")
        config.Remove("From")

        If Not String.IsNullOrEmpty(config("Subject")) Then
            Me.emailSubject = config("Subject")
        End If
        config.Remove("Subject")

        Me.emailUserName = config("UserName")
        config.Remove("UserName")

        Me.emailPassword = config("Password")
        config.Remove("Password")

        Me.emailHost = config("Host")
        config.Remove("Host")

        ' Port stays 25 when the key is absent or empty; a non-numeric value makes Integer.Parse
        ' throw during initialisation.
        If Not String.IsNullOrEmpty(config("Port")) Then
            Me.emailPort = Integer.Parse(config("Port"))
        End If
        config.Remove("Port")

        MyBase.Initialize(name, config)
    End Sub

    ''' <summary>
    ''' Called when an event is raised for processing by a Web Event Provider.
    ''' </summary>
    ''' <param name="eventRaised"></param>
    Public Overrides Sub ProcessEvent(eventRaised As WebBaseEvent)
        ' When buffering is on, the base class queues the event and later calls ProcessEventFlush.
        If Me.UseBuffering Then
            MyBase.ProcessEvent(eventRaised)
        Else
            sb.Clear()
            ' Without buffering, the mail body is only the HTML-encoded text of this one event.
            sb.Append(HttpUtility.HtmlEncode(eventRaised.ToString()))
            SendMail()
            sb.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Called when Flush is invoked to process all Web events in the buffer
    ''' </summary>
    ''' <param name="flushInfo">
    ''' Instance of the WebEventBufferFlushInfo class. It stores Web event information
    ''' </param>
    Public Overrides Sub ProcessEventFlush(flushInfo As WebEventBufferFlushInfo)
        For Each webevent As WebBaseEvent In flushInfo.Events
            ' Every buffered event must be a WebRequestErrorEvent; CType throws for any other type
            ' and stops the whole flush.
            Dim req As WebRequestErrorEvent = CType(webevent, WebRequestErrorEvent)
            Dim reqInfo As WebRequestInformation = req.RequestInformation
            Dim base1 As WebBaseErrorEvent = CType(webevent, WebBaseErrorEvent)
            Dim ex As Exception = base1.ErrorException
            Dim processInfo As WebProcessInformation = base1.ProcessInformation

            If emailSubjectModified = False Then
                ' Example: the default subject with a first NullReferenceException gives
                ' "Exception in WS2014: NullReferenceException".
                emailSubject = String.Format("{0}: {1}", emailSubject, ex.[GetType]().Name)
                emailSubjectModified = True
            End If

            sb.AppendFormat("<b>** Applicationinformation **</b>")
            sb.AppendFormat("ApplicationPath: {0}", HttpRuntime.AppDomainAppPath)
            sb.AppendFormat("Virtual ApplicationPath: {0}", HttpRuntime.AppDomainAppVirtualPath)
            sb.AppendFormat("MachineName: {0}", Environment.MachineName)
            sb.AppendFormat("")

            sb.AppendFormat("<b>** Eventinformation **</b>")
            sb.AppendFormat("EventTime: {0}", webevent.EventTime)
            sb.AppendFormat("EventTimeUtc: {0}", webevent.EventTimeUtc)
            sb.AppendFormat(vbLf)

            sb.AppendFormat("<b>** Requestinformation **</b>")
            ' Request values are HTML-encoded because the body is sent with IsBodyHtml set.
            sb.AppendFormat("RequestUrl: {0}", HttpUtility.HtmlEncode(reqInfo.RequestUrl))
            sb.AppendFormat("RequestPath: {0}", HttpUtility.HtmlEncode(reqInfo.RequestPath))
            sb.AppendFormat("UserHostAddress: {0}", reqInfo.UserHostAddress)
            sb.AppendFormat("Name: {0}", HttpUtility.HtmlEncode(reqInfo.Principal.Identity.Name))
            sb.AppendFormat("IsAuthenticated: {0}", reqInfo.Principal.Identity.IsAuthenticated)
            sb.AppendFormat("AuthenticationType: {0}", reqInfo.Principal.Identity.AuthenticationType)
            sb.AppendFormat("ThreadAccountName: {0}", reqInfo.ThreadAccountName)
            sb.AppendFormat("")

            sb.AppendFormat("<b>** Exceptioninformation **</b>")
            sb.AppendFormat("Message: {0}", HttpUtility.HtmlEncode(webevent.Message))
            sb.AppendFormat("Exception: {0}", ex.[GetType]().Name)
            sb.AppendFormat("ExceptionMessage: {0}", HttpUtility.HtmlEncode(ex.Message))
            sb.AppendFormat("StackTrace: {0}", HttpUtility.HtmlEncode(ex.StackTrace.Replace(vbLf, "")))
            sb.AppendFormat("")

            sb.AppendFormat("<b>** Processinformation **</b>")
            sb.AppendFormat("ProcessID: {0}", processInfo.ProcessID)
            sb.AppendFormat("ProcessName: {0}", processInfo.ProcessName)
            sb.AppendFormat("AccountName: {0}", processInfo.AccountName)
            sb.AppendLine("*******************************************")
        Next
        ' All events from one flush go out in a single mail.
        SendMail()
        sb.Clear()
    End Sub


    Protected Sub SendMail()
        ' Any failure while building or sending the message is caught and discarded, so mail
        ' problems never reach the health-monitoring pipeline and that mail is lost.
        Try
            Using mail As New MailMessage()
            ' emailTo may hold several comma-separated addresses, which MailAddressCollection.Add
            ' accepts.
            mail.[To].Add(Me.emailTo)
            mail.IsBodyHtml = True
            Dim from As New MailAddress(Me.emailFrom)
            mail.From = from
            mail.Subject = Me.emailSubject
            mail.Body = Me.sb.ToString()

            Using client As New SmtpClient(Me.emailHost, Me.emailPort)
            Dim smtpcredential As New NetworkCredential(Me.emailUserName, Me.emailPassword)
            client.Credentials = CType(smtpcredential, ICredentialsByHost)

            client.Send(mail)
            End Using
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This event is called when Application is shut down
    ''' </summary>
    Public Overrides Sub Shutdown()
        MyBase.Shutdown()
        ' Flush passes any events still in the buffer through ProcessEventFlush.
        Flush()
    End Sub

End Class
