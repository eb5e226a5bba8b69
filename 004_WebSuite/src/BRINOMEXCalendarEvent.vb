' Holds one calendar event as flat strings, dates and a duration, and passes event retrieval and
' the connection test straight to CoreEWS. The remaining helpers convert between Date values and
' Unix epoch numbers but differ in unit and zone handling: some work in seconds and others in
' milliseconds, and only two convert to UTC first. The caller must pick the helper whose unit
' matches the number it holds.
Imports Microsoft.VisualBasic

Public Class BRINOMEXCalendarEvent

#Region "Variables"

    Public Const TEIDPropertyGUID As String = "0D3E2505-18E1-4D03-8C97-26ED90BB48DC"

#End Region


#Region "Properties"

    Public Property id() As String = ""
    Public Property title() As String = ""
    Public Property description() As String = ""
    Public Property startDate() As Date
    Public Property endDate() As Date
    Public Property startTime() As Date
    Public Property endTime() As Date
    Public Property duration() As Double
    Public Property teid() As String = ""
    Public Property isAllDayEvent() As Boolean = False
    Public Property timeZone() As String = ""
    Public Property timeZoneDisplayName() As String = ""


#End Region


#Region "Methods"
    Public Shared Function GetCalendar(pMasterObject As BRINOMEXAppointmentMasterClass) As GenericList(Of BRINOMEXCalendarEvent)
        Return CoreEWS.RetrieveExchangeAppointment(pMasterObject)
    End Function

    Public Shared Function TestConnection(Optional ByVal IsFromGlobalSetting As Boolean = False) As String
        Return CoreEWS.CalendarTestConnection(IsFromGlobalSetting)
    End Function
    ''' <summary>
    ''' Converts to UTC before subtracting the epoch and drops any fraction, so a value 90.7 seconds
    ''' past the epoch in UTC gives 90.
    ''' </summary>
    Public Shared Function ToUnixTimespan(ByVal d As Date) As Long
        Dim ts As New TimeSpan
        Dim target As Date = d.ToUniversalTime()
        Dim origin As New Date(1970, 1, 1, 0, 0, 0)
        ts = (target.Subtract(origin))

        Return Math.Truncate(ts.TotalSeconds)
    End Function
    ''' <summary>
    ''' Reads the string as milliseconds, unlike FromUnixTimespan, so "1000" gives one second past
    ''' the epoch; non-numeric text throws.
    ''' </summary>
    Public Shared Function ConvertUnixTimeStamp(unixTimeStamp As String) As Date?
        Dim start As New Date(1970, 1, 1, 0, 0, 0)
        Return start.AddMilliseconds(Convert.ToDouble(unixTimeStamp))
    End Function
    Public Shared Function FromUnixTimespan(ByVal s As String) As Date

        Dim unixDate As New DateTime(1970, 1, 1, 0, 0, 0)

        unixDate = unixDate.AddSeconds(CDbl(s))
        Return unixDate

    End Function
    ''' <summary>
    ''' Ticks are 100-nanosecond units, so removing the epoch's tick count and integer-dividing by
    ''' ten million leaves whole seconds.
    ''' </summary>
    Private Function ConvertToTimeStamp(ByVal value As DateTime) As Long
        ' Return the total seconds (which is a UNIX timestamp)
        Return (value.ToUniversalTime().Ticks - 621355968000000000L) \ 10000000L
    End Function
    Public Function ToUnixTime(dateTime As Date) As Long
        ' Dividing ticks by 10000 gives milliseconds, with no UTC conversion, and CLng rounds
        ' rather than truncates.
        Return CLng((dateTime - New Date(1970, 1, 1)).Ticks / 10000D)
    End Function


#End Region

End Class
