' Helpers for time entry and expense logging. They build lists of time-of-day slots, round hour
' totals up to a billing increment, and convert between minutes past midnight and 12-hour text.
' They also read a project's control setting and clear billing-run marks. The slot builders count
' minutes from midnight, and the conversion functions take that same unit. gf_IsProjectControlON
' and gf_GetProjectCtrlItems both read the ProjectControlOff flag through a connection the caller
' supplies. gp_ResetTEEL works only from the current session, reading its provider name,
' connection and billing GUIDs.
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data.OleDb

Partial Public Module mdlTimeExpense
#Region "Time Entry Expense Log Info"
    ''' <summary>
    ''' Fills both lists with the same times of day, one entry every SSTimeIncr minutes starting at
    ''' midnight. For example, 15 gives 96 entries, from "12:00 AM" to "11:45 PM". An optional blank
    ''' entry at index 0 moves every time down by one index.
    ''' </summary>
    Public Sub PopulateStartTimeAndEndTimeCombos(ByRef cboStartTime As DropDownList, ByRef cboEndTime As DropDownList, ByVal SSTimeIncr As Double, Optional ByVal pFirstBlank As Boolean = False)
        Dim intPtr As Integer
        Dim wkTime As Date
        Dim wkNumOfItems As Integer

        ' Clearing first lets the sub run again on the same controls without duplicating entries.
        cboStartTime.Items.Clear()
        cboEndTime.Items.Clear()
        'set the start time for the combos
        wkTime = New Date(Date.Today.Year, Date.Today.Month, Date.Today.Day, 0, 0, 0)
        'Calculate the number of elements
        wkNumOfItems = 1440 / SSTimeIncr
        If pFirstBlank Then
            cboStartTime.Items.Add("")
            cboEndTime.Items.Add("")
        End If
        For intPtr = 0 To wkNumOfItems - 1
            ' The invariant culture keeps the "h:mm tt" text, such as "1:30 PM", the same whatever
            ' culture the server uses.
            cboStartTime.Items.Add(wkTime.ToString("h:mm tt", System.Globalization.DateTimeFormatInfo.InvariantInfo))
            cboEndTime.Items.Add(wkTime.ToString("h:mm tt", System.Globalization.DateTimeFormatInfo.InvariantInfo))
            wkTime = wkTime.AddMinutes(SSTimeIncr)
        Next
        wkTime = Nothing
        intPtr = 0
    End Sub

    ''' <summary>
    ''' Used with custom controls
    ''' </summary>
    Public Function gf_GetStartStopData(ByVal pSSTimeIncr As Double) As DataTable
        Dim wkPtr As Integer
        Dim wkTime As Date
        Dim wkNumOfItems As Integer

        Dim wkTimeValue As Integer
        Dim rowSS As DataRow
        Dim dt As DataTable

        wkTime = New Date(Date.Today.Year, Date.Today.Month, Date.Today.Day, 0, 0, 0)
        'Calculate the number of elements
        wkNumOfItems = 1440 / pSSTimeIncr

        ' Builds the same midnight-based slot list as a bindable table with display text and
        ' minutes past midnight. No blank row is added. An increment of 30 gives 48 rows, from
        ' ("12:00 AM", 0) to ("11:30 PM", 1410).
        dt = New DataTable
        With dt
            .Columns.Add("TimeSlot", GetType(String))
            .Columns.Add("TimeValue", GetType(Integer))
            wkTimeValue = 0
            For wkPtr = 0 To wkNumOfItems - 1
                rowSS = dt.NewRow
                rowSS("TimeSlot") = wkTime.ToString("h:mm tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)
                rowSS("TimeValue") = wkTimeValue
                ' TimeValue is a running Integer total kept alongside wkTime. With whole-minute
                ' increments the two agree; for example, with increment 30 the third row is "1:00
                ' AM" with 60.
                wkTimeValue = wkTimeValue + pSSTimeIncr
                wkTime = wkTime.AddMinutes(pSSTimeIncr)
                dt.Rows.Add(rowSS)
                rowSS = Nothing
            Next
            wkTime = Nothing
            wkPtr = 0
            Return dt
        End With
    End Function

    ''' <summary>
    ''' Rounds an hour amount up to the next multiple of fdbl_TimeIncr. An increment of zero returns
    ''' the input unchanged, and one of 0.01 or less just rounds to two decimals. Under On Error
    ''' Resume Next, a failing step is skipped and the result keeps whatever was assigned before it.
    ''' </summary>
    Public Function ff_RedoHours(ByVal hours As Double, ByVal fdbl_TimeIncr As Decimal) As Decimal
        On Error Resume Next
        Dim wdbl_mod, wdbl_xInt, wdbl_prod As Double
        Dim wdbl_Hours As Decimal
        Dim wint_Hours As Int32
        Dim wvar_Hours As Object
        Dim wdec_Hours As Decimal
        If fdbl_TimeIncr = 0 Then
            'if the hours can be calculated in increments of 0.01 or less level then return the original value sent in...
            wdec_Hours = hours
        ElseIf fdbl_TimeIncr <= 0.01 Then
            wdec_Hours = Format(hours, "#####.##")
        Else
            wdbl_Hours = Int(hours)
            'time decimal = actual time - int of actual time...
            wvar_Hours = hours - Int(hours)
            ' Rounds the fractional part to hundredths as text. The later arithmetic then works
            ' from 0.30 rather than a binary value such as 0.2999.
            wvar_Hours = Format(wvar_Hours, "####0.00")

            ' Counts the whole increments that fit in the fraction.
            wint_Hours = Int(wvar_Hours / fdbl_TimeIncr)

            wdbl_xInt = 100 * fdbl_TimeIncr
            wdbl_prod = 100 * wvar_Hours
            ' Works in hundredths to test whether the fraction already sits on an increment
            ' boundary. Example: 7.3 hours with increment 0.25 gives 30 Mod 25 = 5. That is not
            ' zero, so the fraction becomes (1 + 1) * 0.25 and the result is 7.5. For 7.25 the
            ' remainder is 0, so the result stays 7.25.
            wdbl_mod = Int(wdbl_prod) Mod Int(wdbl_xInt)

            If wdbl_mod = 0 Then
                wvar_Hours = wint_Hours * fdbl_TimeIncr
            Else
                wvar_Hours = (wint_Hours + 1) * fdbl_TimeIncr
            End If
            ' Adds the whole hours back to the rounded fraction. For 7.999, the fraction formats
            ' as 1.00, which is 4 increments of 0.25, so the result is 8.
            wdec_Hours = wdbl_Hours + wvar_Hours
        End If

        ff_RedoHours = wdec_Hours
    End Function

    ''' <summary>
    ''' Project control counts as on unless the project's ProjectControlOff value reads "-1". A
    ''' missing or empty ID also counts as on.
    ''' </summary>
    Public Function gf_IsProjectControlON(ByVal pProjectID As String, ByRef pCN As OleDbConnection) As Boolean
        Dim wStr As String = ""
        If pProjectID Is Nothing OrElse pProjectID = "" Then
            Return True
        Else
            ' Doubling single quotes keeps the ID inside the SQL string literal.
            wStr = "SELECT ProjectControlOff FROM Project WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "'"
            wStr = gf_ExecuteQueryScalar(wStr, pCN)
            If wStr = "-1" Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns a WHERE clause that limits a lookup to the IDs controlled for this project. An empty
    ''' string means no limit.
    ''' </summary>
    Public Function gf_GetProjectCtrlItems(ByVal CtrlType As Short, ByVal ProjID As String, ByRef pCN As OleDbConnection) As String
        '--- Purpose: retrieve the controlID related to a particular ProjectID
        '    Accepts: CtrlType (1-employee, 2-activity, 3-expense for now)

        Dim wStr As String = ""
        Dim wrstRecs As IDataReader = Nothing
        Try
            wStr = "SELECT ProjectControlOff FROM Project WHERE ProjectID='" & Replace(ProjID, "'", "''") & "'"
            wStr = gf_ExecuteQueryScalar(wStr, pCN)
            ' Unlike gf_IsProjectControlON, an empty flag result here also means no limit.
            If wStr = "-1" Or wStr = "" Then
                'projectcontrol checkbox has been checked
                Return String.Empty
            Else
                wStr = "SELECT ControlID FROM ProjectControl" & _
                    " WHERE ControlType= " & CStr(CtrlType) & _
                    " AND ProjectID='" & Replace(ProjID, "'", "''") & "'"
                wrstRecs = gf_ExecuteReader(wStr, pCN)
                wStr = ""
                While wrstRecs.Read
                    ' Appending "" turns a DBNull ControlID into an empty string, so null IDs are
                    ' skipped.
                    If wrstRecs("ControlID") & "" <> "" Then
                        wStr += "'" & wrstRecs("ControlID") + "',"
                    End If
                End While
                If wStr.Trim <> "" Then
                    ' Drops the trailing comma. For example, IDs E1 and E2 with CtrlType 1 become
                    ' " WHERE EmployeeID IN('E1','E2')". If no IDs are found, the empty string is
                    ' returned.
                    wStr = Left(wStr, wStr.Length - 1)
                    Select Case CtrlType
                        Case 1
                            wStr = " WHERE EmployeeID IN(" & wStr & ")"
                        Case 2
                            wStr = " WHERE ActivityID IN(" & wStr & ")"
                        Case 3
                            wStr = " WHERE ExpID IN(" & wStr & ")"

                        ' For any other CtrlType, the quoted list is returned without a WHERE
                        ' prefix.
                        Case Else
                    End Select
                End If
                Return wStr
            End If
        Catch ex As Exception
            'exception generated no problem, we have retrieved what we could
            gp_ExceptionHandler(ex, False, "")
            ' After any error the caller gets "", the same as no limit.
            gf_GetProjectCtrlItems = ""
        Finally
            ' The Finally block runs on every exit, including the early Return, so gp_CloseReader
            ' is called each time.
            gp_CloseReader(wrstRecs)
        End Try

    End Function

    ''' <summary>
    ''' Turns minutes past midnight into two-digit 12-hour text. For example, 810 gives "01:30 PM"
    ''' and 0 gives "12:00 AM". At 1440 or more the hour reaches 24, so the result is empty.
    ''' </summary>
    Public Function fp_ConvertTo_TimeFormat(ByVal TimeStr As Double) As String
        Dim wsTime As String
        Dim Hour As Short
        Dim Minutes As Short
        ' Minutes come from the rounded value, and the hour comes from CLng, which also rounds.
        ' The two therefore stay consistent: 59.6 gives minute 0 and hour 1, so "01:00 AM".
        Minutes = Math.Abs(Math.Round(TimeStr) Mod 60)
        Hour = CLng(TimeStr) \ 60
        If Hour = 0 Then
            wsTime = Format(12, "00") & ":" & Format(Minutes, "00") & " AM"
        ElseIf Hour = 12 Then
            wsTime = Format(12, "00") & ":" & Format(Minutes, "00") & " PM"
        ElseIf Hour >= 1 And Hour <= 11 Then
            wsTime = Format(Hour, "00") & ":" & Format(Minutes, "00") & " AM"
        ElseIf Hour > 12 And Hour <= 23 Then
            wsTime = Format(Hour - 12, "00") & ":" & Format(Minutes, "00") & " PM"
        Else
            wsTime = String.Empty
        End If
        Return wsTime
    End Function


    Public Function gf_TimeSlotValue(ByVal TTime As String, ByVal mintimeincr As String) As Integer
        'determine which slot index corrresponds to the TeTime
        On Error Resume Next
        Dim tmin As Integer
        Dim tslot As Integer
        Dim iCtr As Integer
        Dim iCtr2 As Integer
        Dim iCtr3 As Integer
        Dim tmin2 As String
        Dim arrSplitStr As System.Array
        Dim testval As Integer
        Dim tmin3 As String
        Dim ctr3 As Integer
        Dim tmin4 As Integer
        testval = 1
        ' Expects three colon-separated parts, such as "1:40:00 PM". The AM/PM marker is read from
        ' the third part. testval is 0 for AM and 1 otherwise.
        arrSplitStr = TTime.Split(":")
        If arrSplitStr(2).ToString.Contains("AM") Then
            testval = 0
        End If
        tmin4 = arrSplitStr(0) 'for the hour
        tmin = arrSplitStr(1) 'for the minutes
        tslot = 0
        ' Converts the increment from hours into minutes per slot, so 0.25 gives 15. Anything
        ' under one minute falls back to 15.
        iCtr = CInt(CDbl(mintimeincr) * 60)        'minutes per slot; the increment is in hours
        If iCtr < 1 Then iCtr = 15        'the default increment, 0.25 hours
        tmin2 = "15"
        tmin3 = mintimeincr
        ' Pass 0 walks the AM slots and pass 1 the PM slots. Each pass visits hour 12 first and
        ' then 1 to 11, in clock order. tslot grows by iCtr for every slot stepped past, so it
        ' counts minutes from midnight. If no branch exits early, the result stays 0.
        For ctr3 = 0 To 1
            For iCtr2 = 12 To 12
                For iCtr3 = 0 To 59 Step iCtr
                    'for PM
                    If CInt(tmin4) = iCtr2 Then
                        If ctr3 = testval Then
                            ' The minute range includes both ends, and the time is rounded to the
                            ' nearer boundary at the midpoint. For example, with iCtr 15 and iCtr3
                            ' 30, the range is 30 to 45 and the midpoint is 37.5. Minute 40
                            ' returns tslot + 15, and minute 35 returns tslot.
                            If tmin >= iCtr3 And tmin <= iCtr3 + iCtr Then
                                If tmin >= (iCtr3 + iCtr3 + iCtr) / 2 Then
                                    gf_TimeSlotValue = tslot + iCtr
                                    Exit Function
                                Else
                                    gf_TimeSlotValue = tslot
                                    Exit Function
                                End If
                            End If
                        Else
                            tslot = tslot + iCtr
                        End If
                    ElseIf ctr3 = testval Then
                        If tmin >= iCtr3 And tmin <= iCtr3 + iCtr Then
                            If tmin >= (iCtr3 + iCtr3 + iCtr) / 2 Then
                                gf_TimeSlotValue = tslot + iCtr
                                Exit Function
                            Else
                                gf_TimeSlotValue = tslot
                                Exit Function
                            End If
                        End If
                        tslot = tslot + iCtr
                        'for AM
                    Else
                        tslot = tslot + iCtr
                    End If
                Next
            Next
            ' Hours 1 to 11 repeat the same tests as hour 12 in the loop above.
            For iCtr2 = 1 To 11
                For iCtr3 = 0 To 59 Step iCtr
                    'for PM
                    If CInt(tmin4) = iCtr2 Then
                        If ctr3 = testval Then
                            If tmin >= iCtr3 And tmin <= iCtr3 + iCtr Then
                                If tmin >= (iCtr3 + iCtr3 + iCtr) / 2 Then
                                    gf_TimeSlotValue = tslot + iCtr
                                    Exit Function
                                Else
                                    gf_TimeSlotValue = tslot
                                    Exit Function
                                End If
                            End If
                        Else
                            tslot = tslot + iCtr
                        End If
                    ElseIf ctr3 = testval Then
                        If tmin >= iCtr3 And tmin <= iCtr3 + iCtr Then
                            If tmin >= (iCtr3 + iCtr3 + iCtr) / 2 Then
                                gf_TimeSlotValue = tslot + iCtr
                                Exit Function
                            Else
                                gf_TimeSlotValue = tslot
                                Exit Function
                            End If
                        End If
                        tslot = tslot + iCtr
                    Else
                        tslot = tslot + iCtr
                    End If
                Next
            Next
        Next
    End Function

    ''' <summary>
    ''' Works like fp_ConvertTo_TimeFormat, except the minutes are what remains after the rounded
    ''' hour. For example, 59.4 gives "12:59 AM". For 59.6, the hour rounds to 1 and Round(-0.4)
    ''' gives minute 0, so "01:00 AM". Whole values from 0 to 1439 give the same text as
    ''' fp_ConvertTo_TimeFormat.
    ''' </summary>
    Public Function ConvertToTimeFormat(ByVal TimeStr As Double) As String
        Dim wsTime As String
        Dim Hour As Short
        Dim Minutes As Short
        Hour = CLng(TimeStr) \ 60
        Minutes = Math.Round(TimeStr - (Hour * 60))

        If Hour = 0 Then
            wsTime = Format(12, "00") & ":" & Format(Minutes, "00") & " AM"
        ElseIf Hour = 12 Then
            wsTime = Format(12, "00") & ":" & Format(Minutes, "00") & " PM"
        ElseIf Hour >= 1 And Hour <= 11 Then
            wsTime = Format(Hour, "00") & ":" & Format(Minutes, "00") & " AM"
        ElseIf Hour > 12 And Hour <= 23 Then
            wsTime = Format(Hour - 12, "00") & ":" & Format(Minutes, "00") & " PM"
        Else
            wsTime = String.Empty
        End If
        Return wsTime
    End Function

#End Region

    ' Purpose : This procedure to reset the TEEL interaction.
    Public Sub gp_ResetTEEL(Optional ByVal pResetAll As Boolean = False)
        Dim wStr As String = ""
        Dim wRtn As Integer
        ' Clears BRID on time entries and expense logs. A status of 'P' is kept and any other
        ' status becomes 'N'. With pResetAll, every row that has a BRID is reset.
        If pResetAll Then
            ' The SQL provider gets a CASE expression; other providers get the equivalent IIF
            ' form.
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                wStr = "UPDATE TimeEntry SET " & _
                    " TEBillStatus = CASE WHEN TEBillStatus='P' THEN 'P' ELSE 'N' END, " & _
                    "BRID = NULL "
                wStr += "WHERE (BRID IS NOT NULL);"
                wRtn = gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), wStr)

                wStr = "UPDATE ExpenseLog SET " & _
                    " ELBilled = CASE WHEN ELBilled='P' THEN 'P' ELSE 'N' END, " & _
                    "BRID = NULL "
                wStr += "WHERE (BRID IS NOT NULL);"
                wRtn = gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), wStr)
            Else
                wStr = "UPDATE TimeEntry SET " & _
                    "TEBillStatus = IIF(TEBillStatus='P','P','N'), " & _
                    "BRID = NULL "
                wStr += "WHERE (BRID IS NOT NULL);"
                wRtn = gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), wStr)

                wStr = "UPDATE ExpenseLog SET " & _
                "ELBilled = IIF(ELBilled='P','P','N'), " & _
                "BRID = NULL "
                wStr += "WHERE (BRID IS NOT NULL);"
                wRtn = gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), wStr)
            End If
        Else
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                wStr = "UPDATE TimeEntry SET " & _
                    " TEBillStatus = CASE WHEN TEBillStatus='P' THEN 'P' ELSE 'N' END, " & _
                    "BRID = NULL "
                ' Starting from (1=0) lets each optional GUID test begin with OR. If neither
                ' session GUID is set, the WHERE clause is false and no rows change.
                wStr += "WHERE (((1=0) "
                If Not HttpContext.Current.Session("BR_SessionGUID") Is Nothing Then
                    wStr += " OR BRID = '{" & HttpContext.Current.Session("BR_SessionGUID").ToString & "}' "
                End If
                If Not HttpContext.Current.Session("ManInv_SessionGUID") Is Nothing Then
                    wStr += " OR BRID = '{" & HttpContext.Current.Session("ManInv_SessionGUID").ToString & "}' "
                End If
                wStr += "));"
            Else
                wStr = "UPDATE TimeEntry SET " & _
                        "TEBillStatus = IIF(TEBillStatus='P','P','N'), " & _
                        "BRID = NULL "
                wStr += "WHERE (((1=0) "
                If Not HttpContext.Current.Session("BR_SessionGUID") Is Nothing Then
                    ' Outside the SQL provider, the GUID is written as a {guid {...}} literal
                    ' instead of a quoted, braced string.
                    wStr += " OR BRID = {guid {" & HttpContext.Current.Session("BR_SessionGUID").ToString & "}} "
                End If
                If Not HttpContext.Current.Session("ManInv_SessionGUID") Is Nothing Then
                    wStr += " OR BRID = {guid {" & HttpContext.Current.Session("ManInv_SessionGUID").ToString & "}} "
                End If
                wStr += "));"
            End If
            ' Time entries are updated before expense logs. Both updates run on the session's
            ' "cnGlobal" connection.
            wRtn = gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), wStr)

            ' The expense-log update builds its WHERE clause the same way from the same session
            ' GUIDs.
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                wStr = "UPDATE ExpenseLog SET " & _
                    " ELBilled = CASE WHEN ELBilled='P' THEN 'P' ELSE 'N' END, " & _
                    "BRID = NULL "
                wStr += "WHERE (((1=0) "
                If Not HttpContext.Current.Session("BR_SessionGUID") Is Nothing Then
                    wStr += " OR BRID = '{" & HttpContext.Current.Session("BR_SessionGUID").ToString & "}' "
                End If
                If Not HttpContext.Current.Session("ManInv_SessionGUID") Is Nothing Then
                    wStr += "OR BRID = '{" & HttpContext.Current.Session("ManInv_SessionGUID").ToString & "}' "
                End If
                wStr += "));"
            Else
                wStr = "UPDATE ExpenseLog SET " & _
                    "ELBilled = IIF(ELBilled='P','P','N'), " & _
                    "BRID = NULL "
                wStr += "WHERE ( ((1=0) "
                If Not HttpContext.Current.Session("BR_SessionGUID") Is Nothing Then
                    wStr += " OR BRID = {guid {" & HttpContext.Current.Session("BR_SessionGUID").ToString & "}} "
                End If
                If Not HttpContext.Current.Session("ManInv_SessionGUID") Is Nothing Then
                    wStr += "OR BRID = {guid {" & HttpContext.Current.Session("ManInv_SessionGUID").ToString & "}} "
                End If
                wStr += "));"
            End If
            wRtn = gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), wStr)
        End If
    End Sub

End Module
