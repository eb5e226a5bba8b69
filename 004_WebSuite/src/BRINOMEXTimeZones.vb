' Looks up system time zones and reformats date strings for display. The zone helpers return a
' zone by id, the current local time converted into it, or every zone id paired with its display
' name. GetCurrentDateFormat classifies its input as a tick count, an offset-bearing date or a
' plain date, parses it to match, and renders it in a chosen culture, returning the input
' unchanged when parsing or formatting fails.
Imports Microsoft.VisualBasic
Imports System.Collections.Generic

Public Class BRINOMEXTimeZones

#Region "Methods"

    ''' <summary>
    ''' Starts from Date.Now and converts from the server's local zone into the named zone; an
    ''' unknown id makes FindSystemTimeZoneById throw.
    ''' </summary>
    Public Shared Function GetDateTimeByTimeZoneInfo(ZoneId As String) As Date
        Dim dt As New Date
        dt = Date.Now
        Dim timeZoneSource As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(ZoneId)
        dt = TimeZoneInfo.ConvertTime(dt, TimeZoneInfo.Local, timeZoneSource)
        Return dt

    End Function
    Public Shared Function GetTimeByTimeZoneInfo(ZoneId As String) As TimeZoneInfo

        Dim timeZoneSource As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(ZoneId)
        Return timeZoneSource

    End Function
    Public Shared Function GetTimeZoneIds() As Dictionary(Of String, String)
        ' get DateTimeFormatInfo for current culture info
        Dim dateTimeFormatInfo As Globalization.DateTimeFormatInfo = Globalization.CultureInfo.CurrentCulture.DateTimeFormat

        ' get read-only collection of TimeZoneInfo objects
        Dim timeZones As ObjectModel.ReadOnlyCollection(Of TimeZoneInfo) = TimeZoneInfo.GetSystemTimeZones()

        Dim timeZoneList As New Generic.Dictionary(Of String, String)
        Dim index As Integer = 0

        ' iterate through time zone collection
        For Each timeZone As TimeZoneInfo In timeZones

            ' Id does not always match DisplayName
            timeZoneList.Add(timeZone.Id.ToString(), timeZone.DisplayName.ToString())

        Next

        Return timeZoneList
    End Function

    Public Shared Function GetCurrentDateFormat(ByVal pInputDateString As String, Optional ByVal pInputDateFormatChar As String = "g", Optional ByVal pCreateSpecificCulture As String = "") As String
        Dim parsedDate As New DateTime
        Dim parseDateTimeOffSet As Boolean = False
        Dim OutputFormat As String = ""
        Dim specificCultureArabic As Globalization.CultureInfo = Globalization.CultureInfo.CreateSpecificCulture("ar-SA")
        Dim nfi As System.Globalization.DateTimeFormatInfo
        Dim nfiSpecificCulture As System.Globalization.CultureInfo
        Dim VB As String = ""
        ' An empty culture argument falls back to the current culture's name, and an empty name,
        ' as the invariant culture has, falls back to en-US.
        If pCreateSpecificCulture = "" Then
            VB = Globalization.CultureInfo.CurrentCulture.Name
        Else
            VB = pCreateSpecificCulture
        End If
        If VB = "" Then
            VB = "en-US"
        End If


        nfiSpecificCulture = Globalization.CultureInfo.CreateSpecificCulture(VB)
        Dim fff As New DateTimeOffset
        Dim pattern As String = ""
        ' The designators, in full and as first letter, come from the current culture, not from
        ' the culture chosen above.
        Dim amDesignatorFull As String = System.Globalization.DateTimeFormatInfo.CurrentInfo.AMDesignator
        Dim amDesignator As String
        If amDesignatorFull.Length >= 1 Then
            amDesignator = amDesignatorFull.Substring(0, 1)
        Else
            amDesignator = String.Empty
        End If
        Dim pmDesignatorFull As String = System.Globalization.DateTimeFormatInfo.CurrentInfo.PMDesignator
        Dim pmDesignator As String
        If pmDesignatorFull.Length >= 1 Then
            pmDesignator = pmDesignatorFull.Substring(0, 1)
        Else
            pmDesignator = String.Empty
        End If
        ' Matches three or four whitespace-separated tokens not ending in a designator, so date,
        ' time and an offset like +02:00 go to DateTimeOffset parsing, while date, time and AM do
        ' not.
        pattern = "^\s*\S+\s+\S+\s+\S+(\s+\S+)?(?<!" & amDesignatorFull & "|" & amDesignator & "|" & pmDesignatorFull & "|" & pmDesignator & ")\s*$"

        Dim num As Long
        ' A whole number is read as DateTime ticks, so "0" yields DateTime.MinValue.
        If Int64.TryParse(pInputDateString, num) Then
            parsedDate = New DateTime(num)
        ElseIf System.Text.RegularExpressions.Regex.IsMatch(pInputDateString, pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then ' It is a DateTimeOffset!
            If DateTimeOffset.TryParse(pInputDateString, fff) Then
                parseDateTimeOffSet = True

            Else
                Return pInputDateString
            End If

        ElseIf DateTime.TryParse(pInputDateString, parsedDate) Then
            parseDateTimeOffSet = False

        Else
            Dim iserror As Boolean
            iserror = True
            Return pInputDateString
        End If

        ' Now autodetected
        Try
            ' Only formatting is guarded; an unsupported format character raises FormatException
            ' and the input comes back unchanged.
            If parseDateTimeOffSet = True Then
                OutputFormat = fff.ToString(pInputDateFormatChar, nfiSpecificCulture)
            Else
                OutputFormat = parsedDate.ToString(pInputDateFormatChar, nfiSpecificCulture)
            End If
            Return OutputFormat
        Catch ex As Exception
            Return pInputDateString

        End Try

    End Function

#End Region


End Class
