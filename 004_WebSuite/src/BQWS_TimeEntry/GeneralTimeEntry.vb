' Rounds hours to a time increment, maps a clock time to a slot value through a start/stop table,
' checks that project, employee and activity IDs exist, and turns a minute count into a 12-hour
' clock string. ReqFieldValidator runs its queries on the per-thread connection the constructor
' stores, so an instance must be created on the calling thread first. The other methods share no
' state.
Imports Microsoft.VisualBasic
Imports System.Data.OleDb

Namespace BQWS_TimeEntry
Public Class GeneralTimeEntry

    ''' <summary>
    ''' Shared per thread, so ReqFieldValidator uses whatever connection the most recent New on
    ''' the same thread stored. It is Nothing until an instance exists on that thread.
    ''' </summary>
    <System.ThreadStatic()> Private Shared _connection As OleDbConnection

    Public Sub New(ByVal connection As OleDbConnection)
        _connection = connection
    End Sub

    Public Shared Function RedoHours(ByVal hours As Double, ByVal fdbl_TimeIncr As Decimal) As Decimal

        ' Errors are skipped, so a failing step leaves earlier values in place, and the result can
        ' fall back to the unrounded hours.
        On Error Resume Next

        Dim fint_Temp As Integer
        Dim fstr_Temp, fstr_Time, flng_hours, fstr_RedoTime As Object
        Dim fdbl_Hours As Double
        Dim mstr_RedoHours As Decimal = CDec(hours)

        If fdbl_TimeIncr = 0 Then
            fstr_Time = hours
        Else
            ' Increments of 0.017 or less only round the hours to two decimals.
            If fdbl_TimeIncr <= 0.017 Then
                fstr_Time = FormatNumber(hours, 2)
            Else
                flng_hours = Int(hours)
                fstr_Temp = hours - Int(hours)
                ' The fraction is split into whole increments plus a remainder. For 7.3 hours with
                ' a 0.25 increment, the fraction 0.3 gives a remainder of 0.05 and one whole
                ' increment.
                fdbl_Hours = fstr_Temp Mod fdbl_TimeIncr
                fint_Temp = (fstr_Temp - fdbl_Hours) / fdbl_TimeIncr
                ' A remainder above 0.0049 rounds up to the next increment, so 7.3 becomes 7.5.
                ' Smaller remainders are dropped and the fraction rounds down.
                If fdbl_Hours > 0.0049 Then
                    fint_Temp = fint_Temp + 1
                End If
                ' The fraction is truncated to four decimals, then rounded to two.
                fstr_Temp = Int((fint_Temp * fdbl_TimeIncr) * 10000)
                fstr_RedoTime = Math.Round((fstr_Temp / 10000), 2, MidpointRounding.AwayFromZero)
                fstr_Time = flng_hours + fstr_RedoTime
            End If
        End If
        mstr_RedoHours = fstr_Time
        Return mstr_RedoHours

    End Function

    Public Shared Function GetTimeSlotValue(ByVal TTime As String, _
                                            ByVal mintimeincr As String, _
                                            ByVal SSTimeIncr As String) As Integer

        Dim fOK As Integer
        Dim tmpaSSTime() As DataRow
        Dim ftblSST As DataTable = Nothing

        ftblSST = mdlTimeExpense.gf_GetStartStopData(SSTimeIncr)
        ' The time is formatted with invariant culture, such as "9:05 AM", to match the TimeSlot
        ' text. An unparsable TTime makes CDate throw.
        tmpaSSTime = ftblSST.Select("TimeSlot='" & CDate(TTime).ToString("h:mm tt", System.Globalization.CultureInfo.InvariantCulture) & "'")
        If tmpaSSTime.Length > 0 Then
            Return tmpaSSTime(0).Item("TimeValue")
        End If
        ' This returns 0 when no slot matches.
        Return fOK

    End Function

    ''' <summary>
    ''' Checks run in the order project, employee, then activity, and stop at the first missing ID.
    ''' Quotes in each ID are doubled before the ID goes into the SQL.
    ''' </summary>
    Public Shared Function ReqFieldValidator(ByVal Proj As String, _
                                                ByVal Act As String, _
                                                ByVal Emp As String) As Boolean

        Dim CntChk As Object

        'STEP 1 - PROJECT VALIDATION
        CntChk = gf_ExecuteQueryScalar("SELECT COUNT(ProjectID) FROM Project WHERE ProjectID = '" & Replace(Proj, "'", "''") & "'", _connection)
        If CntChk = "" Or CntChk = 0 Then
            Return False
        End If

        'STEP 2 - EMPLOYEE VALIDATION
        CntChk = gf_ExecuteQueryScalar("SELECT COUNT(EmployeeID) FROM Employee WHERE EmployeeID = '" & Replace(Emp, "'", "''") & "'", _connection)
        If CntChk = "" Or CntChk = 0 Then
            Return False
        End If

        'STEP 3 - ACTIVITY VALIDATION
        CntChk = gf_ExecuteQueryScalar("SELECT COUNT(ActivityID) FROM Activity WHERE ActivityID = '" & Replace(Act, "'", "''") & "'", _connection)
        If CntChk = "" Or CntChk = 0 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' TimeStr is read as minutes since midnight. For example, 810 gives hours 13 and minutes 30,
    ''' which is "01:30 PM".
    ''' </summary>
    Public Function ConvertToTimeFormat(ByVal TimeStr As Double) As String

        Dim hours As Short
        Dim minutes As Short

        hours = TimeStr \ 60
        minutes = TimeStr - (hours * 60)
        If hours = 0 Then
            ConvertToTimeFormat = Format(12, "00") & ":" & Format(minutes, "00") & " AM"
        ElseIf hours = 12 Then
            ConvertToTimeFormat = Format(12, "00") & ":" & Format(minutes, "00") & " PM"
        ElseIf hours >= 1 And hours <= 11 Then
            ConvertToTimeFormat = Format(hours, "00") & ":" & Format(minutes, "00") & " AM"
        ElseIf hours > 12 And hours <= 23 Then
            ConvertToTimeFormat = Format((hours - 12), "00") & ":" & Format(minutes, "00") & " PM"
        Else
            ConvertToTimeFormat = String.Empty
        End If

    End Function

End Class
End Namespace
