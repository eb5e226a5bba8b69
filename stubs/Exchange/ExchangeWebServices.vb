' Stand-in for the Exchange Web Services managed API (Microsoft.Exchange.WebServices.Data) and the
' mail server behind it: the types and members that the program calls, over a small in-process
' store that keeps each mailbox's folders and items (appointments, mail) as the code creates, finds,
' binds, updates and deletes them. The server is this machine: a service URL whose host is not this
' machine fails as an unreachable server would; the first credentials used for a mailbox become its
' password, and later calls with another password are refused.
Imports System.Net

Namespace Microsoft.Exchange.WebServices.Data

    Public Enum ExchangeVersion
        Exchange2007_SP1
        Exchange2010
        Exchange2010_SP1
        Exchange2010_SP2
        Exchange2013
        Exchange2013_SP1
    End Enum

    <Flags>
    Public Enum TraceFlags As Long
        None = 0
        EwsRequest = 1
        EwsResponse = 2
        All = &H7FFFFFFFFFFFFFFFL
    End Enum

    Public Interface ITraceListener
        Sub Trace(ByVal traceType As String, ByVal traceMessage As String)
    End Interface

    Public Enum WellKnownFolderName
        Calendar
        Contacts
        DeletedItems
        Drafts
        Inbox
        Journal
        Notes
        Outbox
        SentItems
        Tasks
    End Enum

    Public Enum BasePropertySet
        IdOnly
        FirstClassProperties
    End Enum

    Public Enum BodyType
        HTML
        Text
    End Enum

    Public Enum MapiPropertyType
        [String]
        StringArray
        [Integer]
        [Boolean]
        SystemTime
    End Enum

    Public Enum DefaultExtendedPropertySet
        Meeting
        Appointment
        Common
        PublicStrings
        Address
        InternetHeaders
        CalendarAssistant
        UnifiedMessaging
        Task
    End Enum

    Public Enum ConflictResolutionMode
        NeverOverwrite
        AutoResolve
        AlwaysOverwrite
    End Enum

    Public Enum SendInvitationsMode
        SendToNone
        SendOnlyToAll
        SendToAllAndSaveCopy
    End Enum

    Public Enum SendInvitationsOrCancellationsMode
        SendToNone
        SendOnlyToAll
        SendOnlyToChanged
        SendToAllAndSaveCopy
        SendToChangedAndSaveCopy
    End Enum

    Public Enum DayOfTheWeek
        Sunday
        Monday
        Tuesday
        Wednesday
        Thursday
        Friday
        Saturday
        Day
        Weekday
        WeekendDay
    End Enum

    Public Class ServiceRequestException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>A request that reached the server and was answered with an error.</summary>
    Public Class ServiceResponseException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public MustInherit Class PropertyDefinitionBase
    End Class

    Public Class ExtendedPropertyDefinition
        Inherits PropertyDefinitionBase

        Public ReadOnly Property PropertySetId As Guid?
        Public ReadOnly Property PropertySet As DefaultExtendedPropertySet?
        Public ReadOnly Property Name As String
        Public ReadOnly Property MapiType As MapiPropertyType

        Public Sub New(ByVal propertySetId As Guid, ByVal name As String, ByVal mapiType As MapiPropertyType)
            Me.PropertySetId = propertySetId
            Me.Name = name
            Me.MapiType = mapiType
        End Sub

        Public Sub New(ByVal propertySet As DefaultExtendedPropertySet, ByVal name As String, ByVal mapiType As MapiPropertyType)
            Me.PropertySet = propertySet
            Me.Name = name
            Me.MapiType = mapiType
        End Sub

        ''' <summary>Two definitions name the same property when set and name agree (the type may differ).</summary>
        Friend Function SameAs(ByVal other As ExtendedPropertyDefinition) As Boolean
            Return Nullable.Equals(PropertySetId, other.PropertySetId) AndAlso Nullable.Equals(PropertySet, other.PropertySet) _
                AndAlso String.Equals(Name, other.Name, StringComparison.Ordinal)
        End Function
    End Class

    Public Class ExtendedProperty
        Public ReadOnly Property PropertyDefinition As ExtendedPropertyDefinition
        Public Property Value As Object

        Friend Sub New(ByVal definition As ExtendedPropertyDefinition, ByVal value As Object)
            PropertyDefinition = definition
            Me.Value = value
        End Sub
    End Class

    Public Class ExtendedPropertyCollection
        Implements IEnumerable(Of ExtendedProperty)

        Friend ReadOnly Items As New List(Of ExtendedProperty)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Friend Sub SetValue(ByVal definition As ExtendedPropertyDefinition, ByVal value As Object)
            For Each p As ExtendedProperty In Items
                If p.PropertyDefinition.SameAs(definition) Then
                    p.Value = value
                    Return
                End If
            Next
            Items.Add(New ExtendedProperty(definition, value))
        End Sub

        Friend Function Find(ByVal definition As ExtendedPropertyDefinition) As ExtendedProperty
            For Each p As ExtendedProperty In Items
                If p.PropertyDefinition.SameAs(definition) Then Return p
            Next
            Return Nothing
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ExtendedProperty) Implements IEnumerable(Of ExtendedProperty).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class PropertySet
        Public Property BasePropertySet As BasePropertySet = BasePropertySet.IdOnly
        Public Property RequestedBodyType As BodyType? = Nothing
        Friend ReadOnly AdditionalProperties As New List(Of PropertyDefinitionBase)

        Public Sub New()
        End Sub

        Public Sub New(ByVal basePropertySet As BasePropertySet, ByVal ParamArray additionalProperties As PropertyDefinitionBase())
            Me.BasePropertySet = basePropertySet
            Me.AdditionalProperties.AddRange(additionalProperties)
        End Sub
    End Class

    Public Class MessageBody
        Public Property BodyType As BodyType = BodyType.HTML
        Public Property Text As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal bodyType As BodyType, ByVal text As String)
            Me.BodyType = bodyType
            Me.Text = text
        End Sub

        Public Shared Widening Operator CType(ByVal text As String) As MessageBody
            Return New MessageBody(BodyType.HTML, text)
        End Operator

        Public Shared Widening Operator CType(ByVal body As MessageBody) As String
            Return If(body Is Nothing, Nothing, body.Text)
        End Operator

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Public Class ItemId
        Public ReadOnly Property UniqueId As String

        Public Sub New(ByVal uniqueId As String)
            Me.UniqueId = uniqueId
        End Sub

        Public Overrides Function ToString() As String
            Return UniqueId
        End Function
    End Class

    Public Class EmailAddress
        Public Property Address As String

        Public Sub New(ByVal address As String)
            Me.Address = address
        End Sub

        Public Overrides Function ToString() As String
            Return Address
        End Function
    End Class

    Public Class EmailAddressCollection
        Inherits List(Of EmailAddress)

        Public Overloads Function Add(ByVal smtpAddress As String) As EmailAddress
            Dim a As New EmailAddress(smtpAddress)
            MyBase.Add(a)
            Return a
        End Function
    End Class

    Public Class Attendee
        Inherits EmailAddress

        Public Sub New(ByVal address As String)
            MyBase.New(address)
        End Sub
    End Class

    Public Class AttendeeCollection
        Inherits List(Of Attendee)

        Public Overloads Function Add(ByVal smtpAddress As String) As Attendee
            Dim a As New Attendee(smtpAddress)
            MyBase.Add(a)
            Return a
        End Function
    End Class

    Public MustInherit Class Recurrence
        Public Property StartDate As Date

        Public NotInheritable Class WeeklyPattern
            Inherits Recurrence

            Public Property Interval As Integer
            Public ReadOnly Property DaysOfTheWeek As New List(Of DayOfTheWeek)

            Public Sub New(ByVal startDate As Date, ByVal interval As Integer, ByVal ParamArray daysOfTheWeek As DayOfTheWeek())
                Me.StartDate = startDate
                Me.Interval = interval
                Me.DaysOfTheWeek.AddRange(daysOfTheWeek)
            End Sub
        End Class
    End Class

    Public MustInherit Class SearchFilter
        Friend MustOverride Function Matches(ByVal item As Item) As Boolean

        Public NotInheritable Class IsEqualTo
            Inherits SearchFilter

            Private ReadOnly mProperty As PropertyDefinitionBase
            Private ReadOnly mValue As Object

            Public Sub New(ByVal propertyDefinition As PropertyDefinitionBase, ByVal value As Object)
                mProperty = propertyDefinition
                mValue = value
            End Sub

            ''' <summary>
            ''' Only extended properties can be matched here: any other property definition matches
            ''' nothing, while the library also compares ordinary schema properties such as the
            ''' subject.
            ''' </summary>
            Friend Overrides Function Matches(ByVal item As Item) As Boolean
                Dim def As ExtendedPropertyDefinition = TryCast(mProperty, ExtendedPropertyDefinition)
                If def Is Nothing Then Return False
                Dim p As ExtendedProperty = item.ExtendedProperties.Find(def)
                Return p IsNot Nothing AndAlso Object.Equals(p.Value, mValue)
            End Function
        End Class
    End Class

    Public MustInherit Class ViewBase
    End Class

    Public Class ItemView
        Inherits ViewBase

        Public Property PageSize As Integer

        Public Sub New(ByVal pageSize As Integer)
            Me.PageSize = pageSize
        End Sub
    End Class

    Public Class CalendarView
        Inherits ViewBase

        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property MaxItemsReturned As Integer?

        Public Sub New(ByVal startDate As Date, ByVal endDate As Date)
            Me.StartDate = startDate
            Me.EndDate = endDate
        End Sub

        Public Sub New(ByVal startDate As Date, ByVal endDate As Date, ByVal maxItemsReturned As Integer)
            Me.New(startDate, endDate)
            Me.MaxItemsReturned = maxItemsReturned
        End Sub
    End Class

    Public Class FindItemsResults(Of TItem As Item)
        Implements IEnumerable(Of TItem)

        Friend ReadOnly Items As New List(Of TItem)
        Public Property TotalCount As Integer

        Public Function GetEnumerator() As IEnumerator(Of TItem) Implements IEnumerable(Of TItem).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    ''' <summary>An item of a mailbox. What the store keeps is a copy; a bound item changes the store
    ''' only when it is saved or updated.</summary>
    Public Class Item
        Friend mService As ExchangeService
        Friend mFolder As WellKnownFolderName

        Public Property Id As ItemId
        Public Property Subject As String = ""
        Public Property Body As MessageBody = New MessageBody()
        Public Property ItemClass As String = "IPM.Note"
        Public Property ExtendedProperties As New ExtendedPropertyCollection()

        Public Sub New(ByVal service As ExchangeService)
            mService = service
        End Sub

        Public Sub SetExtendedProperty(ByVal extendedPropertyDefinition As ExtendedPropertyDefinition, ByVal value As Object)
            ExtendedProperties.SetValue(extendedPropertyDefinition, value)
        End Sub

        Friend Overridable Function Copy() As Item
            Dim c As Item = DirectCast(Me.MemberwiseClone(), Item)
            c.Body = New MessageBody(Body.BodyType, Body.Text)
            c.ExtendedProperties = New ExtendedPropertyCollection()
            For Each p As ExtendedProperty In ExtendedProperties
                c.ExtendedProperties.SetValue(p.PropertyDefinition, p.Value)
            Next
            Return c
        End Function

        Protected Sub SaveTo(ByVal folder As WellKnownFolderName)
            If mService Is Nothing Then Throw New ServiceRequestException("The item has no service to be saved through.")
            Dim box As ExchangeStore.Mailbox = mService.Connect("CreateItem")
            SyncLock box
                Id = New ItemId(Guid.NewGuid().ToString("N"))
                mFolder = folder
                box.Items(Id.UniqueId) = Copy()
            End SyncLock
        End Sub

        Protected Sub UpdateStore()
            If Id Is Nothing Then Throw New ServiceRequestException("This operation can't be performed because this service object doesn't have an Id.")
            Dim box As ExchangeStore.Mailbox = mService.Connect("UpdateItem")
            SyncLock box
                If Not box.Items.ContainsKey(Id.UniqueId) Then Throw New ServiceResponseException("The specified object was not found in the store.")
                box.Items(Id.UniqueId) = Copy()
            End SyncLock
        End Sub

        Friend Sub RemoveFromStore()
            If Id Is Nothing Then Throw New ServiceRequestException("This operation can't be performed because this service object doesn't have an Id.")
            Dim box As ExchangeStore.Mailbox = mService.Connect("DeleteItem")
            SyncLock box
                If Not box.Items.Remove(Id.UniqueId) Then Throw New ServiceResponseException("The specified object was not found in the store.")
            End SyncLock
        End Sub

        Friend Shared Function BindCopy(ByVal service As ExchangeService, ByVal id As ItemId) As Item
            Dim box As ExchangeStore.Mailbox = service.Connect("GetItem")
            SyncLock box
                Dim found As Item = Nothing
                If id Is Nothing OrElse Not box.Items.TryGetValue(id.UniqueId, found) Then
                    Throw New ServiceResponseException("The specified object was not found in the store.")
                End If
                Dim c As Item = found.Copy()
                c.mService = service
                Return c
            End SyncLock
        End Function
    End Class

    Public Class EmailMessage
        Inherits Item

        Public ReadOnly Property ToRecipients As New EmailAddressCollection()

        Public Sub New(ByVal service As ExchangeService)
            MyBase.New(service)
        End Sub

        ''' <summary>Saves the message in Drafts (or updates the saved copy).</summary>
        Public Sub Save()
            ' The library's Save refuses an item that already has an Id and points to Update
            ' instead; this stub quietly overwrites the stored copy.
            If Id Is Nothing Then SaveTo(WellKnownFolderName.Drafts) Else UpdateStore()
        End Sub

        ''' <summary>Sends the message: a copy lands in Sent Items (and leaves Drafts).</summary>
        Public Sub SendAndSaveCopy()
            ' No mail leaves the process: recipients receive nothing, and the only effect is that
            ' the Drafts copy, if any, is removed and a new copy with a fresh Id is stored in Sent
            ' Items.
            If ToRecipients.Count = 0 Then Throw New ServiceResponseException("At least one recipient is required.")
            If Id IsNot Nothing Then RemoveFromStore()
            SaveTo(WellKnownFolderName.SentItems)
        End Sub

    End Class

    Public Class Appointment
        Inherits Item

        Public Property Start As Date
        Public Property [End] As Date
        Public Property IsAllDayEvent As Boolean
        Public Property IsResponseRequested As Boolean = True
        Public Property Recurrence As Recurrence
        Public Property RequiredAttendees As New AttendeeCollection()

        Public Sub New(ByVal service As ExchangeService)
            MyBase.New(service)
            ItemClass = "IPM.Appointment"
        End Sub

        Public ReadOnly Property Duration As TimeSpan
            Get
                Return [End] - Start
            End Get
        End Property

        Public Shared Function Bind(ByVal service As ExchangeService, ByVal id As ItemId) As Appointment
            Dim a As Appointment = TryCast(Item.BindCopy(service, id), Appointment)
            If a Is Nothing Then Throw New ServiceResponseException("The specified item is not an appointment.")
            Return a
        End Function

        Public Sub Save(ByVal destinationFolderName As WellKnownFolderName)
            SaveTo(destinationFolderName)
        End Sub

        ''' <summary>
        ''' The invitations mode is ignored, so attendees are sent nothing, unlike the library,
        ''' where the server mails invitations according to this mode; the appointment always goes
        ''' to Calendar.
        ''' </summary>
        Public Sub Save(ByVal sendInvitationsMode As SendInvitationsMode)
            SaveTo(WellKnownFolderName.Calendar)
        End Sub

        ''' <summary>
        ''' Conflict resolution and the send mode are ignored: the bound copy simply replaces the
        ''' stored one, and no updates or cancellations reach attendees.
        ''' </summary>
        Public Sub Update(ByVal conflictResolutionMode As ConflictResolutionMode, ByVal sendInvitationsOrCancellationsMode As SendInvitationsOrCancellationsMode)
            If [End] < Start Then Throw New ServiceResponseException("The end date occurs before the start date.")
            UpdateStore()
        End Sub

        Friend Overrides Function Copy() As Item
            Dim c As Appointment = DirectCast(MyBase.Copy(), Appointment)
            c.RequiredAttendees = New AttendeeCollection()
            c.RequiredAttendees.AddRange(RequiredAttendees)
            Return c
        End Function
    End Class

    Public Class CalendarFolder
        Private ReadOnly mService As ExchangeService
        Private ReadOnly mName As WellKnownFolderName

        Private Sub New(ByVal service As ExchangeService, ByVal name As WellKnownFolderName)
            mService = service
            mName = name
        End Sub

        Public Shared Function Bind(ByVal service As ExchangeService, ByVal name As WellKnownFolderName, ByVal propertySet As PropertySet) As CalendarFolder
            If name <> WellKnownFolderName.Calendar Then Throw New ServiceResponseException("The specified folder is not a calendar folder.")
            service.Connect("GetFolder")
            Return New CalendarFolder(service, name)
        End Function

        ''' <summary>The appointments that overlap the view's range, by start time, at most MaxItemsReturned.</summary>
        Public Function FindAppointments(ByVal view As CalendarView) As FindItemsResults(Of Appointment)
            If view.EndDate < view.StartDate Then Throw New ServiceResponseException("The EndDate of a calendar view must not be before its StartDate.")
            Dim res As New FindItemsResults(Of Appointment)
            Dim box As ExchangeStore.Mailbox = mService.Connect("FindItem")
            SyncLock box
                Dim found As New List(Of Appointment)
                For Each it As Item In box.Items.Values
                    Dim a As Appointment = TryCast(it, Appointment)
                    ' Recurrence is not expanded: a recurring appointment is matched only by its
                    ' own Start and End, whereas the library's calendar view returns each
                    ' occurrence that falls in the range.
                    If a IsNot Nothing AndAlso a.mFolder = mName AndAlso a.Start < view.EndDate AndAlso a.[End] > view.StartDate Then
                        Dim c As Appointment = DirectCast(a.Copy(), Appointment)
                        c.mService = mService
                        found.Add(c)
                    End If
                Next
                found.Sort(Function(x, y) x.Start.CompareTo(y.Start))
                Dim max As Integer = If(view.MaxItemsReturned.HasValue, view.MaxItemsReturned.Value, Integer.MaxValue)
                res.Items.AddRange(found.Take(max))
                res.TotalCount = res.Items.Count
            End SyncLock
            Return res
        End Function
    End Class

    ''' <summary>The client of the mail server: URL, credentials and tracing as the code sets them.</summary>
    Public Class ExchangeService
        Public ReadOnly Property RequestedServerVersion As ExchangeVersion
        Public Property Url As Uri
        Public Property Credentials As NetworkCredential
        Public Property TraceFlags As TraceFlags
        Public Property TraceEnabled As Boolean
        Public Property TraceListener As ITraceListener

        Public Sub New(ByVal requestedServerVersion As ExchangeVersion)
            Me.RequestedServerVersion = requestedServerVersion
        End Sub

        ''' <summary>
        ''' Nothing is fetched again here: only the body type label changes and the text stays as
        ''' stored, while the library reloads the properties from the server and gives the body in
        ''' the requested type.
        ''' </summary>
        Public Sub LoadPropertiesForItems(ByVal items As IEnumerable, ByVal propertySet As PropertySet)
            Connect("GetItem")
            If propertySet IsNot Nothing AndAlso propertySet.RequestedBodyType.HasValue Then
                For Each it As Item In items
                    it.Body.BodyType = propertySet.RequestedBodyType.Value
                Next
            End If
        End Sub

        Public Function FindItems(ByVal parentFolderName As WellKnownFolderName, ByVal searchFilter As SearchFilter, ByVal view As ItemView) As FindItemsResults(Of Item)
            Dim res As New FindItemsResults(Of Item)
            Dim box As ExchangeStore.Mailbox = Connect("FindItem")
            SyncLock box
                Dim n As Integer = 0
                For Each it As Item In box.Items.Values
                    If it.mFolder = parentFolderName AndAlso (searchFilter Is Nothing OrElse searchFilter.Matches(it)) Then
                        n += 1
                        ' ItemView here has no offset, so paging always starts at the first match,
                        ' and items come in store order with no sort.
                        If res.Items.Count < view.PageSize Then
                            Dim c As Item = it.Copy()
                            c.mService = Me
                            res.Items.Add(c)
                        End If
                    End If
                Next
                res.TotalCount = n
            End SyncLock
            Return res
        End Function

        ''' <summary>Reaches the server for one request: the URL must name this machine and the
        ''' credentials must be the mailbox's.</summary>
        Friend Function Connect(ByVal operation As String) As ExchangeStore.Mailbox
            If Url Is Nothing Then Throw New ServiceRequestException("The Url property on the ExchangeService object must be set.")
            ' One line per request is traced, whatever TraceFlags holds; the library writes the
            ' full request and response messages, filtered by TraceFlags.
            If TraceEnabled AndAlso TraceListener IsNot Nothing Then
                TraceListener.Trace("EwsRequest", "<" & operation & " Url=""" & Url.ToString() & """ />")
            End If
            If Not ExchangeStore.IsThisMachine(Url.Host) Then
                Throw New ServiceRequestException("The request failed. The remote name could not be resolved: '" & Url.Host & "'")
            End If
            If Credentials Is Nothing OrElse Credentials.UserName = "" Then
                Throw New ServiceRequestException("The request failed. The remote server returned an error: (401) Unauthorized.")
            End If
            Return ExchangeStore.Open(Credentials)
        End Function
    End Class

    ''' <summary>The server's mailboxes, kept in this process.</summary>
    Friend NotInheritable Class ExchangeStore
        Friend NotInheritable Class Mailbox
            Friend Password As String
            Friend ReadOnly Items As New Dictionary(Of String, Item)
        End Class

        Private Shared ReadOnly Boxes As New Dictionary(Of String, Mailbox)(StringComparer.OrdinalIgnoreCase)

        Friend Shared Function IsThisMachine(ByVal host As String) As Boolean
            If host = "" Then Return False
            If String.Equals(host, "localhost", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(host, Environment.MachineName, StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(host, Dns.GetHostName(), StringComparison.OrdinalIgnoreCase) Then Return True
            Dim ip As IPAddress = Nothing
            Return IPAddress.TryParse(host.Trim("["c, "]"c), ip) AndAlso IPAddress.IsLoopback(ip)
        End Function

        Friend Shared Function Open(ByVal credentials As NetworkCredential) As Mailbox
            Dim key As String = credentials.Domain & "\" & credentials.UserName
            SyncLock Boxes
                Dim box As Mailbox = Nothing
                If Not Boxes.TryGetValue(key, box) Then
                    box = New Mailbox With {.Password = credentials.Password}
                    Boxes(key) = box
                ElseIf box.Password <> credentials.Password Then
                    Throw New ServiceRequestException("The request failed. The remote server returned an error: (401) Unauthorized.")
                End If
                Return box
            End SyncLock
        End Function
    End Class

End Namespace
