Imports Microsoft.Exchange.WebServices.Data
Imports System.Net
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.IO
Imports System.Configuration

Public Class CoreEWS

#Region "Member Variables"

    ''' <summary>
    ''' Shared, so one value serves every request and session in the process; GetWebConfigSettings
    ''' resets it from configuration before each calendar retrieval, and it becomes the item cap of
    ''' the CalendarView.
    ''' </summary>
    Public Shared Property _MAX_NUM_APPOINTMENTS As Integer

#End Region

#Region "Methods"

    ''' <summary>
    ''' Builds an authenticated service from the current user's stored settings, falling back per
    ''' field to the global ones. It returns Nothing instead of throwing when any required value is
    ''' blank, so each caller must test the result before using it, as RetrieveExchangeAppointment
    ''' does.
    ''' </summary>
    Public Shared Function ConnectToExchangeService() As ExchangeService

        Dim lsEmail As String = ""
        ' -100 is a sentinel meaning that no version was read; GetExchangeCredentials overwrites
        ' it with a mapped ExchangeVersion value.
        Dim liExchangeVersionUsed As Integer = -100, lsUserName As String = "", lsPassword As String = "", lsDomain As String = "", lsUrl As String = ""

        'Get credentials from settings
        Call GetExchangeCredentials(lsEmail, lsUserName, lsPassword, lsDomain, lsUrl, liExchangeVersionUsed)


        'Skip call if credentials are not found
        If (lsEmail.Trim() = "" OrElse lsUserName.Trim() = "" OrElse lsPassword.Trim() = "" OrElse lsDomain.Trim() = "" OrElse lsUrl.Trim() = "") Or liExchangeVersionUsed = -100 Then
            ' Whitespace-only values count as missing because each is trimmed before the
            ' comparison.
            Return Nothing
        End If

        ' ServicePointManager is static, so this replaces certificate validation for every
        ' outgoing HTTPS request in the application domain, not only for this service.
        System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf CertificateValidationCallBack

        ' The Integer returned by GetExchangeVersionUsed is converted back to the ExchangeVersion
        ' enum, which fixes the schema version the requests use.
        Dim service As ExchangeService = New ExchangeService(liExchangeVersionUsed)
        service.Url = New Uri(lsUrl)
        service.Credentials = New NetworkCredential(lsUserName, lsPassword, lsDomain)
        ' With TraceFlags.All and tracing enabled, every request and response the service
        ' exchanges is handed to this listener.
        Dim tr As New TraceListener
        service.TraceFlags = TraceFlags.All
        service.TraceEnabled = True
        service.TraceListener = tr

        Return service

    End Function


    ''' <summary>
    ''' Reads the calendar occurrences in the master object's date range and converts each one into
    ''' a BRINOMEXCalendarEvent. Every failure or empty result returns Nothing and leaves a message
    ''' in pMasterObject.BRINOMEXAppointmentError.ErrorDescription. Callers therefore tell success
    ''' apart from failure by testing for Nothing and then reading that description.
    ''' </summary>
    Public Shared Function RetrieveExchangeAppointment(pMasterObject As BRINOMEXAppointmentMasterClass) As GenericList(Of BRINOMEXCalendarEvent)

        Dim calendarEventList As GenericList(Of BRINOMEXCalendarEvent)

        Try

            Dim lstrStartTime As DateTime = pMasterObject.BRINOMEXAppointmentRange.StartDate
            Dim lstrEndTime As DateTime = pMasterObject.BRINOMEXAppointmentRange.EndDate

            ' Connecting comes before the settings read, so a missing or blank credential stops
            ' the method before any server call is made.
            Dim service As ExchangeService = ConnectToExchangeService
            Dim myAppointments As FindItemsResults(Of Appointment)
            Dim lCalendarView As CalendarView
            Dim calendar As CalendarFolder
            Dim lPropertySet As PropertySet
            Dim liMaxNumOfAppointments As Integer
            ' Sets the PropertySet to return the full appointment object. You can also set the BodyType to Text or HTML.
            ' Alternatively, you can return only the properties you want to, such as the subject and time. 


            If service Is Nothing Then
                pMasterObject.BRINOMEXAppointmentError.ErrorDescription = "The request failed. The remote name could not be resolved. Please check your email server settings in Preferences-Exchange tab and try again."
                Return Nothing
            End If

            ' Get app settings from web.config file. Check if user has set this or not, whether the settings name is missing or it is empty
            GetWebConfigSettings()

            ' Set max number appointments received from Exchange Server 
            liMaxNumOfAppointments = _MAX_NUM_APPOINTMENTS


            ' An empty PropertySet loads no folder properties; only the folder binding is needed
            ' to run FindAppointments against it.
            calendar = CalendarFolder.Bind(service, WellKnownFolderName.Calendar, New PropertySet())
            ' Set start and end time and number of appointments to retrieve. 
            lCalendarView = New CalendarView(lstrStartTime, lstrEndTime, liMaxNumOfAppointments)
            ' Retrieve a collection of appointments by using the calendar view.
            myAppointments = calendar.FindAppointments(lCalendarView)

            'If no appointments were retrieved, exit this method
            If myAppointments.TotalCount = 0 Then
                ' The text is JavaScript-string encoded like the messages in the Catch blocks, so
                ' the description can be placed inside a script string literal.
                pMasterObject.BRINOMEXAppointmentError.ErrorDescription = System.Web.HttpUtility.JavaScriptStringEncode("No appointments were available for the selected date range.")
                Return Nothing
            End If

            ' Identifies a custom named string property, "TEID", inside a property set given by
            ' the GUID. The same GUID is matched again in the loop below to pick the value out of
            ' each item.
            Dim lPropertyDefinition As New ExtendedPropertyDefinition(New Guid("0D3E2505-18E1-4D03-8C97-26ED90BB48DC"), "TEID", MapiPropertyType.String)

            ' FindAppointments results do not carry the body or the custom property, so these
            ' first-class properties plus the TEID definition are requested for all found items in
            ' one batch on the next lines.
            lPropertySet = New PropertySet(BasePropertySet.FirstClassProperties, lPropertyDefinition)

            ' A plain-text body keeps HTML markup out of the description field.
            lPropertySet.RequestedBodyType = BodyType.Text

            service.LoadPropertiesForItems(myAppointments, lPropertySet)

            calendarEventList = New GenericList(Of BRINOMEXCalendarEvent)

            ' Fetch the server timezone to be used for fetching the calendars
            Dim lsServerTimeZone As String
            ' Read once per call rather than once per appointment, because the same zone is
            ' applied to every event.
            lsServerTimeZone = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_TIMEZONE", "", True, HttpContext.Current.Session("gs_UserID").ToUpper)

            For Each lApptMasterObject As Appointment In myAppointments

                Dim calendarEvent As New BRINOMEXCalendarEvent

                calendarEvent.id = lApptMasterObject.Id.ToString()
                calendarEvent.title = lApptMasterObject.Subject
                ' Appending "" makes the value a String.
                calendarEvent.description = lApptMasterObject.Body.ToString() & ""

                'WG-2609
                'If the timezone is not set in the Gs page - set it to Pacific standard

                If lsServerTimeZone = "" Then

                    calendarEvent.timeZone = "Pacific Standard Time"

                Else
                    calendarEvent.timeZone = lsServerTimeZone
                End If

                ' An id that does not exist in the system time-zone registry throws. The general
                ' Catch below then fails the whole retrieval, not just this event.
                Dim toTimeZoneInfo As System.TimeZoneInfo = System.TimeZoneInfo.FindSystemTimeZoneById(calendarEvent.timeZone)

                'Returns the display name of a system time zone
                calendarEvent.timeZoneDisplayName = toTimeZoneInfo.DisplayName


                ' Each value is converted to the target zone, formatted with the current culture,
                ' and parsed back into a Date below. The round trip drops any fractional seconds.
                ' The time fields keep only the clock time from the "hh:mm tt" text; for example,
                ' 14:30 becomes "02:30 PM".
                Dim startDate As String = System.TimeZoneInfo.ConvertTime(lApptMasterObject.Start, toTimeZoneInfo).ToString()
                Dim endDate As String = System.TimeZoneInfo.ConvertTime(lApptMasterObject.[End], toTimeZoneInfo).ToString()
                Dim startTime As String = System.TimeZoneInfo.ConvertTime(lApptMasterObject.Start, toTimeZoneInfo).ToString("hh:mm tt")
                Dim endTime As String = System.TimeZoneInfo.ConvertTime(lApptMasterObject.[End], toTimeZoneInfo).ToString("hh:mm tt")

                calendarEvent.startDate = CType(startDate, Date)
                calendarEvent.endDate = CType(endDate, Date)
                calendarEvent.startTime = CType(startTime, Date)
                calendarEvent.endTime = CType(endTime, Date)
                calendarEvent.isAllDayEvent = lApptMasterObject.IsAllDayEvent

                'IsAllDayEvent has start=00:00 & end+1=00:00 , to get correct end value, reduce 1 sec
                If lApptMasterObject.IsAllDayEvent Then

                    calendarEvent.startDate = CType(startDate, Date)
                    endDate = System.TimeZoneInfo.ConvertTime(lApptMasterObject.[End].AddSeconds(-1), toTimeZoneInfo).ToString() ' reducing 1 sec from end date
                    calendarEvent.endDate = CType(endDate, Date)   ' setting new calculated endDate
                    calendarEvent.EndTime = CType(System.TimeZoneInfo.ConvertTime(lApptMasterObject.[End].AddSeconds(-1), toTimeZoneInfo).ToString("hh:mm tt"), Date)

                End If

                ' TotalHours is fractional, so 90 minutes gives 1.5, and a one-day all-day event
                ' gives 24 because the raw End is used here.
                calendarEvent.duration = lApptMasterObject.Duration.TotalHours

                ' Only properties in the TEID property set are copied. When several match, the
                ' last one wins; when none match, teid keeps its default.
                If lApptMasterObject.ExtendedProperties.Count > 0 Then

                    For Each xProp As ExtendedProperty In lApptMasterObject.ExtendedProperties
                        If xProp.PropertyDefinition.PropertySetId = Guid.Parse("0D3E2505-18E1-4D03-8C97-26ED90BB48DC") Then
                            calendarEvent.teid = xProp.Value.ToString()
                        End If
                    Next

                End If

                calendarEventList.Add(calendarEvent)

            Next

            Return calendarEventList

        Catch nex As ArgumentException
            pMasterObject.BRINOMEXAppointmentError.ErrorDescription = System.Web.HttpUtility.JavaScriptStringEncode(nex.Message.ToString())
            Return Nothing
        Catch srex As ServiceRequestException
            pMasterObject.BRINOMEXAppointmentError.ErrorDescription = System.Web.HttpUtility.JavaScriptStringEncode(srex.Message.ToString())
            Return Nothing
        Catch ex As Exception
            pMasterObject.BRINOMEXAppointmentError.ErrorDescription = System.Web.HttpUtility.JavaScriptStringEncode(ex.Message.ToString())
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Sets _MAX_NUM_APPOINTMENTS from the MaxAppointmentsReturned app setting, or 100 when it is
    ''' missing or empty. A non-numeric value makes CType throw, and the Catch also falls back to
    ''' 100. For example, "250" gives 250 and "abc" gives 100.
    ''' </summary>
    Public Shared Sub GetWebConfigSettings()

        Try
            'In Case appsettings tag name is missing from web.config
            If ConfigurationManager.AppSettings("MaxAppointmentsReturned") IsNot Nothing AndAlso
        ConfigurationManager.AppSettings("MaxAppointmentsReturned") <> "" Then

                'Otherwise set the appointment count in the only setting that user has provided
                _MAX_NUM_APPOINTMENTS = CType(ConfigurationManager.AppSettings("MaxAppointmentsReturned"), Integer)

            Else
                'Otherwise set the default appointment count
                _MAX_NUM_APPOINTMENTS = 100
            End If

        Catch ex As Exception
            ' Else set them to default values
            _MAX_NUM_APPOINTMENTS = 100
        End Try

    End Sub

    ''' <summary>
    ''' Checks a set of server settings by binding to the Calendar folder. It returns an empty
    ''' string on success, or a message otherwise. IsFromGS chooses the global EXCHANGE_* keys;
    ''' otherwise it uses the current user's CALENDAR_SERVER_* keys. Unlike GetExchangeCredentials,
    ''' it never falls back from one set to the other.
    ''' </summary>
    Public Shared Function CalendarTestConnection(Optional ByVal IsFromGS As Boolean = False) As String

        Dim strError As String = String.Empty
        Dim lsServerURL As String = ""
        Dim lsServerDomain As String = ""
        Dim lsServerEmailAddress As String = ""
        Dim lsServerUserName As String = ""
        Dim lsServerPassword As String = ""
        Dim lsExchangeVersion As String = ""


        If IsFromGS Then
            ' Global lookups pass False and an empty user; the per-user branch below passes True
            ' and the upper-cased session user ID.
            lsServerURL = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "EXCHANGE_WEB_SERVICE_URL", "", False, "")
            lsServerDomain = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "EXCHANGE_DOMAIN_NAME", "", False, "")
            lsExchangeVersion = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "EXCHANGE_VERSION", "", False, "")
            lsServerEmailAddress = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "EXCHANGE_EMAIL_ACCOUNT", "", False, "")
            lsServerUserName = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "EXCHANGE_LOGIN_ID", "", False, "")
            lsServerPassword = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "EXCHANGE_EMAIL_PASSWORD", "", False, "")

            ' Passwords are stored encrypted and decrypted only when present, so an empty value
            ' stays empty.
            If lsServerPassword <> "" Then
                lsServerPassword = DoDecrypt(lsServerPassword)
            End If
        Else
            lsServerURL = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_URL", "", True, HttpContext.Current.Session("gs_UserID").ToUpper)
            lsServerDomain = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_DOMAIN", "", True, HttpContext.Current.Session("gs_UserID").ToUpper)
            lsExchangeVersion = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_VERSION", "", True, HttpContext.Current.Session("gs_UserID").ToUpper)
            lsServerEmailAddress = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_EMAIL_ADDRESS", "", True, HttpContext.Current.Session("gs_UserID").ToUpper)
            lsServerUserName = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_LOGIN_ID", "", True, HttpContext.Current.Session("gs_UserID").ToUpper)
            lsServerPassword = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_PASSWORD", "", True, HttpContext.Current.Session("gs_UserID").ToUpper)

            If lsServerPassword <> "" Then
                lsServerPassword = DoDecrypt(lsServerPassword)
            End If

        End If


        ' The password is not among the required fields, so an empty password still goes on to the
        ' bind attempt.
        If lsServerEmailAddress = "" Or lsServerUserName = "" Or lsServerDomain = "" Or lsServerURL = "" Or lsExchangeVersion = "" Then
            strError = "Please provide Email Address, User Name, Domain Name and Exchange Web Service Address."
            Return strError
        End If

        Try
            System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf CertificateValidationCallBack

            ' The version text comes from settings, and MapExchangeVersion turns any unrecognised
            ' text into Exchange2007_SP1 rather than failing.
            Dim liExchangeVersion As Integer = MapExchangeVersion(lsExchangeVersion)

            Dim service As ExchangeService = New ExchangeService(liExchangeVersion)
            ' Set specific credentials.   
            service.Url = New Uri(lsServerURL)
            service.Credentials = New NetworkCredential(lsServerUserName, lsServerPassword, lsServerDomain)

            Dim tr As New TraceListener
            service.TraceFlags = TraceFlags.All
            service.TraceEnabled = True
            service.TraceListener = tr

            'If domain name or password is incorrect then Exception will be throwed in below code.
            Dim cf As CalendarFolder = CalendarFolder.Bind(service, WellKnownFolderName.Calendar, New PropertySet())
            strError = String.Empty

        Catch ex As Exception
            strError = ex.Message
        End Try

        Return strError

    End Function

    ''' <summary>
    ''' Fills the ByRef arguments from settings. Password, domain, email and URL each try the
    ''' per-user CALENDAR_SERVER_* key first, then their global EXCHANGE_* key. Each field falls
    ''' back independently, so the result can mix user and global values. The login ID has no global
    ''' fallback.
    ''' </summary>
    Private Shared Function GetExchangeCredentials(ByRef Email As String, ByRef UserName As String, ByRef Password As String, ByRef Domian As String, ByRef URL As String, ByRef ExchangeVersionUsed As Integer)

        ExchangeVersionUsed = GetExchangeVersionUsed()
        UserName = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_LOGIN_ID", "", True, HttpContext.Current.Session("gs_UserID").ToUpper)
        Password = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_PASSWORD", "", True, HttpContext.Current.Session("gs_UserID").ToUpper)
        If Password = "" Then
            Password = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "EXCHANGE_EMAIL_PASSWORD", "", False, "")
        End If
        ' Decryption runs after the fallback, so per-user and global passwords are both expected
        ' to be stored encrypted.
        If Password <> "" Then
            Password = DoDecrypt(Password)
        End If
        Domian = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_DOMAIN", "", True, HttpContext.Current.Session("gs_UserID").ToUpper)
        If Domian = "" Then
            Domian = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "EXCHANGE_DOMAIN_NAME", "", False, "")
        End If

        Email = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_EMAIL_ADDRESS", "", True, HttpContext.Current.Session("gs_UserID").ToUpper)
        If Email = "" Then
            Email = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "EXCHANGE_EMAIL_ACCOUNT", "", False, "")
        End If

        URL = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_URL", "", True, HttpContext.Current.Session("gs_UserID").ToUpper)
        If URL = "" Then
            URL = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "EXCHANGE_WEB_SERVICE_URL", "", False, "")
        End If

    End Function

    ''' <summary>
    ''' Maps stored version text to an ExchangeVersion value, collapsing service packs that have no
    ''' enum member of their own. For example, "Exchange2007_SP3" maps to Exchange2007_SP1 and
    ''' "Exchange2010_SP3" maps to Exchange2010_SP2. Any other text, including an empty string, maps
    ''' to Exchange2007_SP1.
    ''' </summary>
    Private Shared Function MapExchangeVersion(ByVal psExchangeVersion As String) As Integer

        Select Case psExchangeVersion
            Case "Exchange2007_SP1", "Exchange2007_SP2", "Exchange2007_SP3"
                Return ExchangeVersion.Exchange2007_SP1
            Case "Exchange2010"
                Return ExchangeVersion.Exchange2010
            Case "Exchange2010_SP1"
                Return ExchangeVersion.Exchange2010_SP1
            Case "Exchange2010_SP2", "Exchange2010_SP3"
                Return ExchangeVersion.Exchange2010_SP2
            Case "Exchange2013"
                Return ExchangeVersion.Exchange2013
            Case "Exchange2013_SP1"
                Return ExchangeVersion.Exchange2013_SP1
            Case Else
                Return ExchangeVersion.Exchange2007_SP1
        End Select

    End Function

    ''' <summary>
    ''' Reads the per-user version, falls back to the global one, and applies the same mapping table
    ''' as MapExchangeVersion. Both tables must change together when a version is added.
    ''' </summary>
    Private Shared Function GetExchangeVersionUsed() As Integer

        Dim liExchangeVersionUsed As Integer

        'To get the Exchange version check in gs table and get what user has user
        Dim lsExchangeVersion As String = ""

        lsExchangeVersion = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_VERSION", "", True, HttpContext.Current.Session("gs_UserID").ToUpper)

        If lsExchangeVersion = "" Then
            lsExchangeVersion = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "EXCHANGE_VERSION", "", False, "")
        End If

        Select Case lsExchangeVersion

            Case "Exchange2007_SP1", "Exchange2007_SP2", "Exchange2007_SP3"
                liExchangeVersionUsed = ExchangeVersion.Exchange2007_SP1

            Case "Exchange2010"
                liExchangeVersionUsed = ExchangeVersion.Exchange2010

            Case "Exchange2010_SP1"
                liExchangeVersionUsed = ExchangeVersion.Exchange2010_SP1

            Case "Exchange2010_SP2", "Exchange2010_SP3"
                liExchangeVersionUsed = ExchangeVersion.Exchange2010_SP2

            Case "Exchange2013"
                liExchangeVersionUsed = ExchangeVersion.Exchange2013

            Case "Exchange2013_SP1"
                liExchangeVersionUsed = ExchangeVersion.Exchange2013_SP1

            Case Else
                liExchangeVersionUsed = ExchangeVersion.Exchange2007_SP1

        End Select

        Return liExchangeVersionUsed

    End Function

    ''' <summary>
    ''' Accepts a redirection only when its scheme is https. A malformed string makes the Uri
    ''' constructor throw instead of returning False.
    ''' </summary>
    Private Shared Function RedirectionUrlValidationCallback(redirectionUrl As String) As Boolean
        ' The default for the validation callback is to reject the URL.
        Dim result As Boolean = False

        Dim redirectionUri As New Uri(redirectionUrl)

        ' Validate the contents of the redirection URL. In this simple validation
        ' callback, the redirection URL is considered valid if it is using HTTPS
        ' to encrypt the authentication credentials.
        If redirectionUri.Scheme = "https" Then
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Accepts certificates that have no policy errors. When only chain errors are reported, it
    ''' accepts the certificate if every chain status is NoError. It rejects a self-signed
    ''' certificate with an untrusted root, and any chain status other than NoError. Any other
    ''' policy error, such as a name mismatch, leads to False.
    ''' </summary>
    Private Shared Function CertificateValidationCallBack(
        sender As Object,
        certificate As System.Security.Cryptography.X509Certificates.X509Certificate,
        chain As System.Security.Cryptography.X509Certificates.X509Chain,
        policyErrors As System.Net.Security.SslPolicyErrors
        ) As Boolean

        ' If the certificate is a valid, signed certificate, return true.
        If policyErrors = System.Net.Security.SslPolicyErrors.None Then
            Return True
        End If

        ' If there are errors in the certificate chain, look at each error to determine the cause.
        If ((policyErrors And System.Net.Security.SslPolicyErrors.RemoteCertificateChainErrors) <> 0) Then
            If (Not (chain Is Nothing) AndAlso Not (chain.ChainStatus Is Nothing)) Then
                For Each status As System.Security.Cryptography.X509Certificates.X509ChainStatus In chain.ChainStatus
                    If (certificate.Subject = certificate.Issuer) AndAlso (status.Status = System.Security.Cryptography.X509Certificates.X509ChainStatusFlags.UntrustedRoot) Then
                        ' Self-signed certificates with an untrusted root are not trusted.
                        Return False
                    Else
                        If status.Status <> System.Security.Cryptography.X509Certificates.X509ChainStatusFlags.NoError Then
                            ' If there are any other errors in the certificate chain, the certificate is invalid,
                            ' so the method returns false.
                            Return False
                        End If
                    End If
                Next
            End If

            ' When processing reaches this line, no chain status reported an error,
            ' so return true.
            Return True
        Else
            ' In all other cases, return false.
            Return False
        End If
    End Function


    ''' <summary>
    ''' Sends a fixed test message through the connected service. Only ServiceRequestException and
    ''' ArgumentException are shown to the user through Alert.ShowDialog; any other exception
    ''' propagates to the caller.
    ''' </summary>
    Public Shared Sub SendExchangeEmail()
        ' Create the binding to the Exchange service
        Try

            Dim service As ExchangeService = ConnectToExchangeService()

            ' Create the email messag
            Dim email As New EmailMessage(service)

            ' Set properties on the email message
            email.ToRecipients.Add(New EmailAddress("jordan@mail.example"))
            email.Subject = "Hello EWS API Test"
            email.Body = New MessageBody(BodyType.HTML, "<p>This is the first email I've sent by using the EWS Managed API</p>")

            ' Send the email message and save a copy
            email.Save()
            ' Save stores the message as a draft first; SendAndSaveCopy then sends that saved item
            ' and keeps a copy in Sent Items.
            email.SendAndSaveCopy()

        Catch ex As ServiceRequestException
            Alert.ShowDialog(ex.Message, "alertDialog")
        Catch aex As ArgumentException
            Alert.ShowDialog(aex.Message, "alertDialog")
        End Try
    End Sub

    ''' <summary>
    ''' Stamps a new appointment with a freshly generated GUID under a named property in the
    ''' PublicStrings set and saves it to the Calendar. It then searches the Calendar for items
    ''' whose property equals that GUID, with a page size of 10.
    ''' </summary>
    Public Shared Sub CreateExchangeAppointment()

        Try
            Dim service As ExchangeService = ConnectToExchangeService()
            Dim appointmentExtendedProperty As ExtendedPropertyDefinition

            'GUID
            appointmentExtendedProperty = New ExtendedPropertyDefinition(
            DefaultExtendedPropertySet.PublicStrings,
            "AppointmenId",
            MapiPropertyType.String)

            Dim lGuid As Guid
            ' A new GUID per call gives the search filter below a value that only the appointment
            ' just saved carries.
            lGuid = Guid.NewGuid

            Dim lAppointment As New Appointment(service)
            lAppointment.[Subject] = "Test Appointment "
            ' Both times use DateTime.Now, so the hour-long slot starts one hour after the local
            ' time on the web server.
            lAppointment.Start = DateTime.Now.AddHours(1)
            lAppointment.[End] = DateTime.Now.AddHours(2)

            lAppointment.SetExtendedProperty(appointmentExtendedProperty, lGuid.ToString)
            lAppointment.Save(WellKnownFolderName.Calendar)

            'For search the Appoitnment
            Dim sf As SearchFilter = New SearchFilter.IsEqualTo(appointmentExtendedProperty, lGuid.ToString())
            Dim finditems As FindItemsResults(Of Item) = service.FindItems(WellKnownFolderName.Calendar, sf, New ItemView(10))

        Catch ex As ServiceRequestException
            Alert.ShowDialog(ex.Message, "alertDialog")
        Catch aex As ArgumentException
            Alert.ShowDialog(aex.Message, "alertDialog")
        End Try
    End Sub

    ''' <summary>
    ''' Creates a weekly recurring one-hour appointment with a single required attendee and sends
    ''' the invitations.
    ''' </summary>
    Private Shared Sub CreateRecurringAppointment()
        Dim service = ConnectToExchangeService()

        Static StrMyEmailInExchange As String = "Morgan"
        Static StrEmailForMyAttendee As String = "Jordan"

        ' Create the appointment.
        Dim lAppointment = New Appointment(service)

        ' Set the properties on the appointment object to create the appointment.
        lAppointment.[Subject] = "Appointment with Example Advisory Group"
        lAppointment.Body = "Weekly status with Example Advisory Group"
        lAppointment.RequiredAttendees.Add(StrEmailForMyAttendee)

        ' Starts on the hour following the current one, today; for example, at 14:20 the start is
        ' 15:00 and the end 16:00.
        lAppointment.Start = New DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.AddHours(1).Hour, 0, 0)
        lAppointment.[End] = lAppointment.Start.AddHours(1)

        'Next code get the dayoftheweek for the appointment.
        Dim lDayOfTheWeek = CType([Enum].Parse(GetType(System.DayOfWeek), lAppointment.Start.DayOfWeek.ToString()), DayOfTheWeek)
        ' Interval 1 repeats every week on the start's weekday, beginning on the start date. No
        ' end date or occurrence count is set.
        lAppointment.Recurrence = New Recurrence.WeeklyPattern(lAppointment.Start.Date, 1, lDayOfTheWeek)

        ' Save the recurring appointment to the Calendar folder of the specified user.
        lAppointment.Save(SendInvitationsMode.SendToAllAndSaveCopy)


        Console.ReadLine()
    End Sub

#End Region

End Class
