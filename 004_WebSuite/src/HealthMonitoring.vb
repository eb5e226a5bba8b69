Imports System.Web.Management
Imports System.Diagnostics
Imports System.Net.Mail
Imports System.Net
Imports System.Text
Imports Microsoft.VisualBasic
Imports System.Collections.Specialized

''' <summary>
''' Emails web health events over SMTP. When buffering is on, the base class collects events and
''' ProcessEventFlush sends one message per flush. Otherwise each event is mailed as soon as it is
''' raised.
''' </summary>
Public Class HealthMonitoring
    Inherits BufferedWebEventProvider

    Protected emailTo As String = String.Empty
    Protected emailFrom As String = String.Empty
    Protected emailSubject As String = "Exception in WS2014"
    ''' <summary>
    ''' Makes sure the exception type is appended to the subject only once per provider instance.
    ''' Later flushes keep the first type.
    ''' </summary>
    Protected emailSubjectModified As Boolean = False
    Protected emailUserName As String = String.Empty
    Protected emailPassword As String = String.Empty
    Protected emailHost As String = String.Empty
    Protected emailPort As Integer = 25
    ''' <summary>
    ''' Shared by ProcessEvent and ProcessEventFlush as the mail body, and cleared after each send.
    ''' </summary>
    Protected sb As New StringBuilder()

    Public Overrides Sub Initialize(ByVal name As String, ByVal config As NameValueCollection)
        emailTo = config("To")
        ' Each custom attribute is read and then removed, so MyBase.Initialize sees only the
        ' attributes it handles.
        config.Remove("To")
        emailFrom = config("From")
        config.Remove("From")

        If String.IsNullOrEmpty(config("Subject")) = False Then
            emailSubject = config("Subject")
        End If
        config.Remove("Subject")

        emailUserName = config("UserName")
        config.Remove("UserName")
        emailPassword = config("Password")
        config.Remove("Password")
        emailHost = config("Host")
        config.Remove("Host")

        If String.IsNullOrEmpty(config("Port")) = False Then
            ' When Port is absent, 25 is kept. Integer.Parse throws on a value that is not
            ' numeric.
            emailPort = Integer.Parse(config("Port"))
        End If
        config.Remove("Port")

        MyBase.Initialize(name, config)
    End Sub

    Public Overrides Sub ProcessEvent(ByVal eventRaised As WebBaseEvent)
        ' When UseBuffering is set, the base class queues the event and later passes the batch to
        ' ProcessEventFlush.
        If UseBuffering Then
            MyBase.ProcessEvent(eventRaised)
        Else
            sb.Clear()
            ' The text is HTML-encoded because SendMail marks the body as HTML.
            sb.Append(HttpUtility.HtmlEncode(eventRaised.ToString()))
            SendMail()
            sb.Clear()
        End If
    End Sub

    Public Overrides Sub ProcessEventFlush(ByVal flushInfo As WebEventBufferFlushInfo)
        For Each eventRaised As WebBaseEvent In flushInfo.Events
            ' Each event is cast to the request and error event types to read its request,
            ' exception and process details.
            Dim wbe As WebRequestErrorEvent = eventRaised
            Dim wri As WebRequestInformation = wbe.RequestInformation

            Dim wee As WebBaseErrorEvent = DirectCast(eventRaised, WebBaseErrorEvent)
            Dim e As Exception = wee.ErrorException
            Dim pi As WebProcessInformation = wee.ProcessInformation

            If emailSubjectModified = False Then
                ' For example, the default subject becomes "Exception in WS2014:
                ' NullReferenceException".
                emailSubject = String.Format("{0}: {1}", emailSubject, e.[GetType]().Name)
                emailSubjectModified = True
            End If

            sb.AppendFormat("<b>** Applicationinformation **</b>")
            sb.AppendFormat("ApplicationPath: {0}", System.Web.HttpRuntime.AppDomainAppPath)
            sb.AppendFormat("Virtual ApplicationPath: {0}", System.Web.HttpRuntime.AppDomainAppVirtualPath)
            sb.AppendFormat("MachineName: {0}", System.Environment.MachineName)

            sb.AppendFormat("")

            sb.AppendFormat("<b>** Eventinformation **</b>")
            sb.AppendFormat("EventTime: {0}", eventRaised.EventTime)
            sb.AppendFormat("EventTimeUtc: {0}", eventRaised.EventTimeUtc)

            sb.AppendFormat(vbLf)
            sb.AppendFormat("<b>** Requestinformation **</b>")
            sb.AppendFormat("RequestUrl: {0}", wri.RequestUrl)
            sb.AppendFormat("RequestPath: {0}", wri.RequestPath)
            sb.AppendFormat("UserHostAddress: {0}", wri.UserHostAddress)
            sb.AppendFormat("Name: {0}", wri.Principal.Identity.Name)
            sb.AppendFormat("IsAuthenticated: {0}", wri.Principal.Identity.IsAuthenticated)
            sb.AppendFormat("AuthenticationType: {0}", wri.Principal.Identity.AuthenticationType)
            sb.AppendFormat("ThreadAccountName: {0}", wri.ThreadAccountName)
            sb.AppendFormat("")

            sb.AppendFormat("<b>** Exceptioninformation **</b>")
            sb.AppendFormat("Message: {0}", eventRaised.Message)
            sb.AppendFormat("Exception: {0}", e.[GetType]().Name)
            sb.AppendFormat("ExceptionMessage: {0}", e.Message)
            ' Removes line feeds from the stack trace before it is appended.
            sb.AppendFormat("StackTrace: {0}", e.StackTrace.Replace(vbLf, ""))
            sb.AppendFormat("")

            sb.AppendFormat("<b>** Processinformation **</b>")
            sb.AppendFormat("ProcessID: {0}", pi.ProcessID)
            sb.AppendFormat("ProcessName: {0}", pi.ProcessName)
            sb.AppendFormat("AccountName: {0}", pi.AccountName)

            sb.AppendLine("*******************************************")
        Next

        ' All events in the flush go out in one message, and the buffer is then emptied.
        SendMail()
        sb.Clear()
    End Sub

    Protected Sub SendMail()
        ' Any failure to build or send the mail is swallowed by the empty Catch, so event
        ' reporting never throws. The Using blocks dispose the message and the client.
        Try
            Using mm As New MailMessage()
            mm.[To].Add(emailTo)
            mm.IsBodyHtml = True
            Dim ma = New MailAddress(emailFrom)
            mm.From = ma
            mm.Subject = emailSubject
            mm.Body = sb.ToString()

            Using sc As New SmtpClient(emailHost, emailPort)
            Dim nc = New NetworkCredential(emailUserName, emailPassword)
            sc.Credentials = nc
            sc.Send(mm)
            End Using
            End Using

        Catch
        End Try
    End Sub

    Public Overrides Sub Shutdown()
        MyBase.Shutdown()
        ' Flush runs after the base shutdown so that events still in the buffer are mailed.
        Flush()
    End Sub
End Class
