' Splits one time entry's hours into regular hours and extra overtime or comp-time hours, based on
' the employee's daily, weekly and comp-time thresholds and on hours already logged in the
' database. The constructor loads the special activity codes. EmployeeDataTable supplies the
' thresholds and the EmployeeID. The caller sets TimeEntryDate, aHours and ActivityCode, then
' calls CalculateOverTimeCompTime. That method queries the day, week and comp-time-period totals
' through GetLoggedHours, then writes the regular part back to aHours and the extra part to
' ExtraHours, and sets the IsOTEntry, IsCompTimeEntry and IsSplited flags. Several steps read
' HttpContext.Current.Session, so the class needs a live web session.
Imports System.Web
Imports System.Data.OleDb
Imports WebSuite.BQENUMS

Namespace BQWS_TimeEntry
Public Class CalculateCompTimeOverTime

    ''' <summary>
    ''' Used for every query; if Nothing at construction, GetCustomizableActivityCodes replaces it
    ''' with the session's global connection.
    ''' </summary>
    Private _connection As OleDbConnection = Nothing
    ''' <summary>
    ''' A zero per-day, per-week or comp-time value switches that check off in
    ''' CalculateOverTimeCompTime.
    ''' </summary>
    Private _PerDayHours As Double = 0
    Private _PerWeekHours As Double = 0
    Private _CompTimeHours As Double = 0
    ''' <summary>
    ''' Picks the period shape in CalculateStartDateEndDate; GetLoggedHours switches it to Weekly
    ''' for one query, then restores it.
    ''' </summary>
    Private _CompTimeFrequency As BQWS_CompTimeFrequency = BQWS_CompTimeFrequency.Weekly
    Private _DBtype As BQENUMS.BQWS_DataBaseType = BQenums.BQWS_DataBaseType.MSAccess
    ''' <summary>
    ''' Only row 0 is read, both for thresholds and for the EmployeeID used in the queries.
    ''' </summary>
    Private _EmpDataTable As DataTable = Nothing
    ''' <summary>
    ''' Input hours of the entry; after CalculateOverTimeCompTime it holds only the regular part.
    ''' </summary>
    Private _aHours As Double = 0
    Private _ExtraHours As Double = 0
    Private _IsOTChecked As Boolean = False
    Private _IsOTEntry As Boolean = False
    Private _IsSplited As Boolean = False
    Private _CompTime As Boolean = False
    Private _TEDate As Date = Now()
    ''' <summary>
    ''' Period bounds, rewritten by CalculateStartDateEndDate; after GetLoggedHours they describe
    ''' the comp-time period.
    ''' </summary>
    Private _StartDate As Date
    Private _EndDate As Date
    ''' <summary>
    ''' Uses the numbering of VB's Weekday with its default Sunday start: 1 = Sunday through 7 =
    ''' Saturday.
    ''' </summary>
    Private _FirstDayOfWeek As Integer = 1 ' weekday
    ''' <summary>
    ''' Non-overtime hours already logged on the entry date, the entry's week and the comp-time
    ''' period, filled by GetLoggedHours.
    ''' </summary>
    Private _AlreadyLoggedHoursDay As Double = 0
    Private _AlreadyLoggedHoursPerWeek As Double = 0
    Private _AlreadyLoggedHoursCTFrequency As Double = 0
    ''' <summary>
    ''' Five slots; 0 to 3 hold the vacation, sick, holiday and comp activity codes, defaulted and
    ''' then overridden in GetCustomizableActivityCodes.
    ''' </summary>
    Private _CustomizableActivityCodes(4) As String
    Private _ActivityCode As String = String.Empty
    Private _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False


#Region " Properties "

    'property 
    Public WriteOnly Property EmployeeDataTable() As DataTable
        Set(ByVal value As DataTable)
            ' A Nothing or empty table is ignored and the previous thresholds stay in place.
            If Not value Is Nothing AndAlso value.Rows.Count > 0 Then
                _EmpDataTable = value
                ' A blank column becomes 0, which disables that check.
                _PerDayHours = IIf(_EmpDataTable.Rows(0).Item("StandardDayHours").ToString = "", 0, _EmpDataTable.Rows(0).Item("StandardDayHours"))
                _PerWeekHours = IIf(_EmpDataTable.Rows(0).Item("StandardHours").ToString = "", 0, _EmpDataTable.Rows(0).Item("StandardHours"))
                _CompTimeHours = IIf(_EmpDataTable.Rows(0).Item("CompTimeHours").ToString = "", 0, _EmpDataTable.Rows(0).Item("CompTimeHours"))
                ' DBNull turns automatic overtime off.
                _IsOTChecked = IIf(_EmpDataTable.Rows(0).Item("AutoOTCheck") Is DBNull.Value, 0, _EmpDataTable.Rows(0).Item("AutoOTCheck"))
                ' DBNull falls back to the enum value 1. The period bounds are not recomputed
                ' here; GetLoggedHours recomputes them before they are used.
                _CompTimeFrequency = CType(IIf(IsDBNull(_EmpDataTable.Rows(0).Item("CompTimeFreq")), 1, _EmpDataTable.Rows(0).Item("CompTimeFreq")), BQWS_CompTimeFrequency)
            End If
        End Set
    End Property

    'property 
    Public WriteOnly Property ActivityCode() As String
        Set(ByVal value As String)
            _ActivityCode = value
        End Set
    End Property

    'property 
    Public ReadOnly Property EmpPerDayHours() As Double
        Get
            Return _PerDayHours
        End Get
    End Property

    Public ReadOnly Property EmpPerWeekHours() As Double
        Get
            Return _PerWeekHours
        End Get
    End Property

    'property 
    Public ReadOnly Property IsOTEntry() As Boolean
        Get
            Return _IsOTEntry
        End Get
    End Property

    'property 
    Public Property IsSplited() As Boolean
        Get
            Return _IsSplited
        End Get
        Set(ByVal value As Boolean)
            _IsSplited = value
        End Set
    End Property

    'property 
    Public ReadOnly Property IsCompTimeEntry() As Boolean
        Get
            Return _CompTime
        End Get
    End Property

    'property 
    Public ReadOnly Property CompTimeHours() As Double
        Get
            Return _CompTimeHours
        End Get
    End Property
    'property 
    Public ReadOnly Property CompTimeFrequency() As BQWS_CompTimeFrequency
        Get
            Return _CompTimeFrequency
        End Get
    End Property


    'property 
    Public Property aHours() As Double
        Get
            Return _aHours
        End Get
        Set(ByVal value As Double)
            ' Setting new hours clears the extra part left by an earlier calculation.
            _aHours = value
            _ExtraHours = 0

        End Set
    End Property


    'property 
    Public ReadOnly Property ExtraHours() As Double
        Get
            Return _ExtraHours
        End Get
    End Property

    'property 
    Public Property TimeEntryDate() As Date
        Get
            Return _TEDate
        End Get
        Set(ByVal value As Date)
            _TEDate = value
            ' Recomputes the period for the new date, using the current frequency and first day of
            ' week.
            _StartDate = _TEDate
            CalculateStartDateEndDate()
        End Set
    End Property

    'property 
    Public Property IGNORE_OTRatesFor_COMP_VAC_SICK_HOL() As Boolean
        Get
            Return _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
        End Get
        Set(ByVal value As Boolean)
            _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = value
        End Set
    End Property

    'property 
    Public WriteOnly Property FirstDayOfWeek() As Integer
        Set(ByVal value As Integer)
            _FirstDayOfWeek = value
            ' Re-derives the period bounds so they line up with the new week start.
            CalculateStartDateEndDate()
        End Set
    End Property

#End Region

#Region " Constructor "
    ''' <summary>
    ''' Initializes a new instance of the <see cref="CalculateCompTimeOverTime" /> class.
    ''' </summary>
    Public Sub New(ByVal Connection As OleDbConnection, ByVal DataBaseType As BQenums.BQWS_DataBaseType)
        ' Stores the connection and database type, then loads the activity codes. That step may
        ' open the connection or take the global one from the session.
        _connection = Connection
        _DBtype = DataBaseType
        GetCustomizableActivityCodes()
    End Sub
#End Region

#Region " Functions "

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a single-quoted SQL literal; Nothing and
    ''' DBNull become an empty string.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return String.Empty
        Return CStr(value).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Sets _StartDate and _EndDate to the inclusive period that contains _TEDate, shaped by
    ''' _CompTimeFrequency and _FirstDayOfWeek.
    ''' </summary>
    Private Sub CalculateStartDateEndDate()

        Dim i As Short
        ' Resets the start to the entry date on each call, so the period can be recomputed
        ' repeatedly without drift.
        _StartDate = CStr(_TEDate)

        Select Case _CompTimeFrequency
            Case BQWS_CompTimeFrequency.BiWeekly
                If Weekday(_StartDate) <> _FirstDayOfWeek Then
                    ' Moves back to the week start. Example: first day 2 (Monday), entry on a
                    ' Wednesday (4) gives i = -2, which is that Monday. On a Sunday (1), i = +1
                    ' lands on the next Monday, so the following line steps back 7 days to the
                    ' Monday before.
                    i = CShort(-1 * (Weekday(_StartDate) - _FirstDayOfWeek))
                    _StartDate = DateAdd(DateInterval.Day, i, _StartDate)
                    If i > CShort(0) Then
                        _StartDate = DateAdd(DateInterval.Day, -7, _StartDate)
                    End If

                End If
                ' A two-week period anchored at the week start that contains the entry date.
                _EndDate = DateAdd("d", 13, _StartDate)
            Case BQWS_CompTimeFrequency.Daily
                _EndDate = _StartDate

            Case BQWS_CompTimeFrequency.Monthly
                Dim i0 As Short
                ' Day-of-month minus one. Example: day 17 gives 16, and subtracting 16 days
                ' reaches day 1.
                i0 = CShort(Val(CStr(DatePart(DateInterval.Day, _StartDate, , ))) - 1)
                _StartDate = DateAdd(DateInterval.Day, -1 * i0, _StartDate)
                ' First of the next month minus one day gives the last day of this month, whatever
                ' its length.
                _EndDate = DateAdd(DateInterval.Month, 1, _StartDate)
                _EndDate = DateAdd(DateInterval.Day, -1, _EndDate)

            Case BQWS_CompTimeFrequency.SemiMonthly

                ' The date literal is built in day-first or month-first order to match the current
                ' culture's short date pattern. Days 1–15 form the first half and day 16 to the
                ' month's last day form the second.
                If CStr(System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern) = "d/MM/yyyy" Or CStr(System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern) = "dd/MM/yyyy" Or CStr(System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern) = "d.M.yyyy" Then
                    If _StartDate.Day < 16 Then
                        _StartDate = CDate("#1" & mdlGProc.gs_DateSeparator & _StartDate.Month & mdlGProc.gs_DateSeparator & _StartDate.Year & "#")
                        _EndDate = CDate("#15" & mdlGProc.gs_DateSeparator & _StartDate.Month & mdlGProc.gs_DateSeparator & _StartDate.Year & "#")
                    Else
                        _StartDate = CDate("#16" & mdlGProc.gs_DateSeparator & _StartDate.Month & mdlGProc.gs_DateSeparator & _StartDate.Year & "#")
                        _EndDate = CDate("#" & Date.DaysInMonth(_StartDate.Year, _StartDate.Month) & mdlGProc.gs_DateSeparator & _StartDate.Month & mdlGProc.gs_DateSeparator & _StartDate.Year & "#")
                    End If
                Else
                    If _StartDate.Day < 16 Then
                        _StartDate = CDate("#" & _StartDate.Month & mdlGProc.gs_DateSeparator & "1" & mdlGProc.gs_DateSeparator & _StartDate.Year & "#")
                        _EndDate = CDate("#" & _StartDate.Month & mdlGProc.gs_DateSeparator & "15" & mdlGProc.gs_DateSeparator & _StartDate.Year & "#")
                    Else
                        _StartDate = CDate("#" & _StartDate.Month & mdlGProc.gs_DateSeparator & "16" & mdlGProc.gs_DateSeparator & _StartDate.Year & "#")
                        _EndDate = CDate("#" & _StartDate.Month & mdlGProc.gs_DateSeparator & Date.DaysInMonth(_StartDate.Year, _StartDate.Month) & mdlGProc.gs_DateSeparator & _StartDate.Year & "#")
                    End If
                End If

            Case BQWS_CompTimeFrequency.Weekly

                If Weekday(_StartDate) <> _FirstDayOfWeek Then
                    i = CShort(-1 * (Weekday(_StartDate) - _FirstDayOfWeek))
                    _StartDate = DateAdd(DateInterval.Day, i, _StartDate)
                    If i > CShort(0) Then
                        _StartDate = DateAdd(DateInterval.Day, -7, _StartDate)
                    End If
                End If
                _EndDate = DateAdd("d", 6, _StartDate)

            Case BQWS_CompTimeFrequency.Yearly

                ' The whole calendar year, from its first day to its last.
                _StartDate = CDate("#1/1/" & _StartDate.Year & "#")
                _EndDate = CDate("#December 31 " & _StartDate.Year & "#")
        End Select
    End Sub

    ''' <summary>
    ''' Gets the logged hours of an employee for a project and activity.
    ''' </summary>
    ''' <param name="EmployeeID">The employee ID.</param>
    ''' <param name="ProjectID">The project ID.</param>
    ''' <param name="ActivityID">The Activity ID.</param>
    ''' <returns>The logged hours (Double).</returns>
    Public Function GetLoggedHours(ByVal EmployeeID As String, ByVal ProjectID As String, ByVal ActivityID As String) As Double
        Dim sReturnValue As Double = 0
        Dim sSQLCmd As String = String.Empty

        ' Sums hours over every date for this employee, project and activity, with no date or
        ' overtime filter.
        sSQLCmd = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE " & _
                  "EmployeeID = '" & SqlText(EmployeeID) & "' AND " & _
                  "ProjectID = '" & SqlText(ProjectID) & "' AND " & _
                  "ActivityID='" & SqlText(ActivityID) & "';"

        ' On any failure it waits two seconds and tries once more; a second failure goes to the
        ' caller.
        Try
            sReturnValue = CDbl(mdlGDataAccess.gf_ExecuteQueryScalar(sSQLCmd, _connection, "Double"))
        Catch ex As Exception
            System.Threading.Thread.Sleep(2000)
            ' try again
            sReturnValue = CDbl(mdlGDataAccess.gf_ExecuteQueryScalar(sSQLCmd, _connection, "Double"))
        End Try
        Return sReturnValue
    End Function

    ''' <summary>
    ''' Runs three sums in order: the entry date, the entry's week and the comp-time period. The
    ''' results are stored in the _AlreadyLogged fields for CalculateOverTimeCompTime.
    ''' </summary>
    Protected Sub GetLoggedHours()
        Dim SQLSelectCmd As String = String.Empty
        ' The day query needs the bare entry date, not a period start left by an earlier
        ' computation.
        _StartDate = _TEDate

        If Not _EmpDataTable Is Nothing Then

            ' SQL Server takes the date as a quoted string and Access takes it between #
            ' delimiters. Both are built with MakeUSDATE.
            If _DBtype = BQWS_DataBaseType.SQL Then
                SQLSelectCmd = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & SqlText(_EmpDataTable.Rows(0).Item("EmployeeID")) & "' AND TimeEntry.TEDate = '" & mdlGProc.MakeUSDATE(_StartDate, False) & "' "
            ElseIf _DBtype = BQWS_DataBaseType.MSAccess Then
                SQLSelectCmd = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & SqlText(_EmpDataTable.Rows(0).Item("EmployeeID")) & "' AND TimeEntry.TEDate = #" & mdlGProc.MakeUSDATE(_StartDate, False) & "# "
            End If

        End If
        ' When this session flag is set, holiday, vacation, sick and comp activities from the
        ' session defaults are left out of the day total.
        If HttpContext.Current.Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL_GlobalSettings") = True Then
            SQLSelectCmd += " AND (TimeEntry.ActivityID <> '" & SqlText(HttpContext.Current.Session("gs_DefaultGENHOL")) & "' "
            SQLSelectCmd += " AND TimeEntry.ActivityID <> '" & SqlText(HttpContext.Current.Session("gs_DefaultGENVAC")) & "' "
            SQLSelectCmd += " AND TimeEntry.ActivityID <> '" & SqlText(HttpContext.Current.Session("gs_DefaultGENSICK")) & "' "
            SQLSelectCmd += " AND TimeEntry.ActivityID <> '" & SqlText(HttpContext.Current.Session("gs_DefaultGENCOMP")) & "')"
        End If

        ' Rows already flagged as overtime are excluded, so earlier overtime does not count toward
        ' the threshold again.
        SQLSelectCmd += " AND (TEOT=0 OR TEOT IS Null) "
        SQLSelectCmd += ";"
        Try
            _AlreadyLoggedHoursDay = CDbl(mdlGDataAccess.gf_ExecuteQueryScalar(SQLSelectCmd, _connection, "Double"))
        Catch ex As Exception
            System.Threading.Thread.Sleep(2000)
            _AlreadyLoggedHoursDay = CDbl(mdlGDataAccess.gf_ExecuteQueryScalar(SQLSelectCmd, _connection, "Double"))
        End Try

        ' The overtime week is always a calendar week, whatever the comp-time frequency. The
        ' frequency is saved, forced to Weekly for the week bounds, and restored below.
        Dim CTFrequencyHlp As Object = _CompTimeFrequency
        _CompTimeFrequency = BQWS_CompTimeFrequency.Weekly
        CalculateStartDateEndDate()

        If Not _EmpDataTable Is Nothing Then
            If _DBtype = BQWS_DataBaseType.SQL Then
                SQLSelectCmd = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & SqlText(_EmpDataTable.Rows(0).Item("EmployeeID")) & "' AND TimeEntry.TEDate BETWEEN '" & mdlGProc.MakeUSDATE(_StartDate, False) & "' AND '" & mdlGProc.MakeUSDATE(_EndDate, False) & "' "
            ElseIf _DBtype = BQWS_DataBaseType.MSAccess Then
                SQLSelectCmd = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & SqlText(_EmpDataTable.Rows(0).Item("EmployeeID")) & "' AND TimeEntry.TEDate BETWEEN #" & mdlGProc.MakeUSDATE(_StartDate, False) & "# AND #" & mdlGProc.MakeUSDATE(_EndDate, False) & "# "
            End If
        End If

        If HttpContext.Current.Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL_GlobalSettings") = True Then
            SQLSelectCmd += " AND (TimeEntry.ActivityID <> '" & SqlText(HttpContext.Current.Session("gs_DefaultGENHOL")) & "' "
            SQLSelectCmd += " AND TimeEntry.ActivityID <> '" & SqlText(HttpContext.Current.Session("gs_DefaultGENVAC")) & "' "
            SQLSelectCmd += " AND TimeEntry.ActivityID <> '" & SqlText(HttpContext.Current.Session("gs_DefaultGENSICK")) & "' "
            SQLSelectCmd += " AND TimeEntry.ActivityID <> '" & SqlText(HttpContext.Current.Session("gs_DefaultGENCOMP")) & "')"
        End If

        SQLSelectCmd += " AND (TEOT=0 OR TEOT IS Null) "
        SQLSelectCmd += ";"

        Try
            _AlreadyLoggedHoursPerWeek = CDbl(mdlGDataAccess.gf_ExecuteQueryScalar(SQLSelectCmd, _connection, "Double"))
        Catch ex As Exception
            System.Threading.Thread.Sleep(2000)
            _AlreadyLoggedHoursPerWeek = CDbl(mdlGDataAccess.gf_ExecuteQueryScalar(SQLSelectCmd, _connection, "Double"))
        End Try
        ' Restores the employee's frequency and recomputes the bounds for the comp-time period
        ' query.
        _CompTimeFrequency = CInt(CTFrequencyHlp)
        CalculateStartDateEndDate()

        If Not _EmpDataTable Is Nothing Then
            If _DBtype = BQWS_DataBaseType.SQL Then
                SQLSelectCmd = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & SqlText(_EmpDataTable.Rows(0).Item("EmployeeID")) & "' AND TimeEntry.TEDate BETWEEN '" & mdlGProc.MakeUSDATE(_StartDate, False) & "' AND '" & mdlGProc.MakeUSDATE(_EndDate, False) & "'"
            ElseIf _DBtype = BQWS_DataBaseType.MSAccess Then
                SQLSelectCmd = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & SqlText(_EmpDataTable.Rows(0).Item("EmployeeID")) & "' AND TimeEntry.TEDate BETWEEN #" & mdlGProc.MakeUSDATE(_StartDate, False) & "# AND #" & mdlGProc.MakeUSDATE(_EndDate, False) & "#"
            End If
            ' The comp-time sum excludes rows flagged as comp time but, unlike the two queries
            ' above, keeps overtime rows and ignores the special-activity flag.
            SQLSelectCmd += " AND (TECompTime=0 OR TECompTime IS NULL);"
        End If


        Try
            _AlreadyLoggedHoursCTFrequency = CDbl(mdlGDataAccess.gf_ExecuteQueryScalar(SQLSelectCmd, _connection, "Double"))
        Catch ex As Exception
            System.Threading.Thread.Sleep(2000)
            _AlreadyLoggedHoursCTFrequency = CDbl(mdlGDataAccess.gf_ExecuteQueryScalar(SQLSelectCmd, _connection, "Double"))
        End Try

    End Sub


    ''' <summary>
    ''' Starts from built-in defaults, then replaces each code with a non-blank value from BQSTable
    ''' if one exists.
    ''' </summary>
    Private Sub GetCustomizableActivityCodes()
        _CustomizableActivityCodes(0) = "GEN:VAC"
        _CustomizableActivityCodes(1) = "GEN:SICK"
        _CustomizableActivityCodes(2) = "GEN:HOL"
        _CustomizableActivityCodes(3) = "GEN:COMP"
        ''-------------------
        'Get the Global Connection
        If Not _connection Is Nothing Then
            ' Opens a supplied connection if needed; otherwise it asks the data-access module to
            ' set up the global connection and takes it from the session.
            If _connection.State <> ConnectionState.Open Then _connection.Open()
        Else
            mdlGDataAccess.gp_cnGlobal(True)
            _connection = CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection)
        End If

        Dim aValue As Object
        Dim aSQLString As String = ""
        ' Each lookup has its own Try, so any failure, including one from the Trim call, keeps
        ' that slot's default and does not stop the remaining lookups.
        Try
            aSQLString = "SELECT ParamValue FROM BQSTable WHERE ParamName = 'ACTIVITY_COMP' ;"
            aValue = mdlGDataAccess.gf_ExecuteQueryScalar(aSQLString, _connection)
            If aValue.Trim() <> "" Then
                _CustomizableActivityCodes(3) = aValue
            End If
        Catch ex As System.Exception
        End Try

        Try
            aSQLString = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_HOL';"
            aValue = mdlGDataAccess.gf_ExecuteQueryScalar(aSQLString, _connection)
            If aValue.Trim() <> "" Then
                _CustomizableActivityCodes(2) = aValue
            End If
        Catch ex As System.Exception
        End Try

        'Sick
        Try
            aSQLString = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_SICK';"
            aValue = mdlGDataAccess.gf_ExecuteQueryScalar(aSQLString, _connection)
            If aValue.Trim() <> "" Then
                _CustomizableActivityCodes(1) = aValue
            End If
        Catch ex As System.Exception
        End Try
        'Vacations
        Try
            aSQLString = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_VAC';"
            aValue = mdlGDataAccess.gf_ExecuteQueryScalar(aSQLString, _connection)
            If aValue.Trim() <> "" Then
                _CustomizableActivityCodes(0) = aValue
            End If
        Catch ex As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Overtime takes priority. The day check runs first, then the week check, then the comp-time
    ''' check. If overtime applies, the overtime split is returned; otherwise the comp-time split is
    ''' returned. Finally, special activities can cancel the split when the session flag asks for
    ''' it.
    ''' </summary>
    Public Sub CalculateOverTimeCompTime()

        Dim eCT As Double
        Dim eOT As Double
        Dim alOT As Double
        Dim alCT As Double
        Dim CH As Double
        Dim ex As Double
        ' Clears the flags from any earlier call, because each branch below only sets them.
        IsSplited = False
        _IsOTEntry = False
        _CompTime = False


        'Return value must be in _aHours 
        'Hours worked
        '---------------------------------------------------------------------
        CH = _aHours
        ' Both regular parts start as the full hours, so a check that does not fire leaves the
        ' entry whole.
        alOT = _aHours
        alCT = _aHours
        '--------------------------------------------------------------------------------
        GetLoggedHours()
        '--------------------------------------------------------------------------------
        '#First check overtime
        If _IsOTChecked = True Then
            '#Check per day 
            If _aHours + _AlreadyLoggedHoursDay <= _PerDayHours Or _PerDayHours = 0 Then

                '#not an OT entry
                '#Nothing to split
            ElseIf _AlreadyLoggedHoursDay > _PerDayHours Then

                ' The day was already over its limit before this entry, so every hour of it is
                ' overtime.
                _IsOTEntry = True
                IsSplited = True
                alOT = 0
                eOT = _aHours
            Else
                'aHours is splited in "regular" and OT hours
                'example: worked 2 hours, logged 7, per day 8
                ex = _PerDayHours - _AlreadyLoggedHoursDay
                ' Example from the comment above: ex = 8 - 7 = 1, so 1 regular hour and 1 overtime
                ' hour.
                eOT = _aHours - ex
                alOT = ex
                _IsOTEntry = True
                IsSplited = True
            End If

            '#No overtime per day,  check perweek
            If _PerWeekHours > 0 Then

                ' This branch replaces the day split only when the week gives more overtime.
                ' Example: CH = 8, day eOT = 0, week logged 38, limit 40: 8 + 38 > 40, so ex = 2,
                ' eOT = 6 and alOT = 2. If the day had already given eOT = 7, then 1 + 38 <= 40
                ' and the day split stays.
                If (CH - eOT + _AlreadyLoggedHoursPerWeek) <= _PerWeekHours Or _PerWeekHours = 0 Then

                    '#No OT entry
                    '#Nothing to split
                ElseIf _AlreadyLoggedHoursPerWeek > _PerWeekHours Then

                    _IsOTEntry = True
                    IsSplited = True
                    eOT = CH
                    alOT = 0
                Else
                    'aHours is splited in "regular" and OT hours
                    'example: worked 8 hours, logged 40, per week 42
                    'before overtime logged hours were  - splited hours
                    'in this case weekhours 40-35=5 ad weekovertime is 8-5=3
                    ex = _PerWeekHours - _AlreadyLoggedHoursPerWeek
                    ' eOT becomes CH minus the hours still free in the week, which is never less
                    ' than the day's overtime when this branch is reached.
                    eOT = CH - ex
                    alOT = ex
                    _IsOTEntry = True
                    IsSplited = True

                End If

            End If
            'check if it is extra compensation time - is in last "if" segment

            If _CompTimeHours > 0 Then

                ' Same split logic against the comp-time period total. Example: CH = 8, logged 38,
                ' comp threshold 40 gives eCT = 6 and alCT = 2.
                If (CH + _AlreadyLoggedHoursCTFrequency <= _CompTimeHours) Or _CompTimeHours = 0 Then
                    'no extra compensation time
                    eCT = 0
                Else
                    ' The period was already past its threshold, so the whole entry stays in alCT
                    ' with no extra part. The test below still marks it as comp time when there is
                    ' no overtime.
                    If _AlreadyLoggedHoursCTFrequency > _CompTimeHours Then
                        alCT = CH
                        eCT = 0
                    Else

                        'aHours is splited in "regular" and Compensation Time hours
                        'example: worked 8 hours, logged 38, per week 44, comp time 2hours
                        'so next example: worked 8 hours, logged 40 - 20 hours on OT rate 
                        'and 2 regular hours, per week 42, comp time 10
                        'will be 2 on regular, 6 on comp time and 2 on OT
                        ex = _CompTimeHours - _AlreadyLoggedHoursCTFrequency
                        eCT = CH - ex
                        alCT = ex
                        IsSplited = True
                    End If

                    'The second "if" statement is if logged compensation time is more then in touse compensation time and rest of hours is 0
                    'Than we do not break entry in regular and overtime
                    'These statement on if statements assure that result eCT= <> 0 only if aLCT>RCT and eOT = 0
                    If eCT > eOT Or _AlreadyLoggedHoursCTFrequency > _CompTimeHours And eOT = 0 Then
                        'This is an compensation time entry
                        _CompTime = True
                    Else
                        'it is not the compensation time entry
                        _CompTime = False
                    End If
                End If
            End If

            ' Overtime wins over comp time in the returned split, even if _CompTime was set above.
            If _IsOTEntry = True Then
                _aHours = alOT
                _ExtraHours = eOT
            Else
                _aHours = alCT
                _ExtraHours = eCT
            End If
        ElseIf _CompTimeHours > 0 Then

            ' Without automatic overtime, eOT is still 0. So the entry is comp time whenever there
            ' are extra comp hours or the period was already past its threshold.
            If (CH + _AlreadyLoggedHoursCTFrequency <= _CompTimeHours) Or _CompTimeHours = 0 Then
                'no extra compensation time
                eCT = 0
            Else
                If _AlreadyLoggedHoursCTFrequency > _CompTimeHours Then
                    alCT = CH
                    eCT = 0
                Else
                    'aHours is splited in "regular" and Compensation Time hours
                    ex = _CompTimeHours - _AlreadyLoggedHoursCTFrequency
                    eCT = CH - ex
                    alCT = ex
                    IsSplited = True
                End If

                If eCT > eOT Or _AlreadyLoggedHoursCTFrequency > _CompTimeHours And eOT = 0 Then
                    'This is an compensation time entry
                    _CompTime = True
                Else
                    'it is not the compensation time entry
                    _CompTime = False
                End If
                ' These assignments happen only above the threshold; below it, _aHours keeps the
                ' original hours.
                _aHours = alCT
                _ExtraHours = eCT
            End If
        End If


        'Now Check the Special Time - if user wants to mark COMP VAC SICK HOL as not OT 
        If _IsOTEntry = True Then
            ' This session key differs from the "_GlobalSettings" key used to filter the queries.
            If HttpContext.Current.Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True Then

                ' When the activity code matches an entry in the array, the overtime split is
                ' undone. alOT + eOT always equals the original hours in every overtime branch
                ' above.
                For cCT As Integer = 0 To _CustomizableActivityCodes.Length - 1
                    If _ActivityCode = _CustomizableActivityCodes(cCT) Then
                        _IsOTEntry = False
                        IsSplited = False
                        'This is regular entry
                        _aHours = alOT + eOT
                        ' All hours go back into aHours, so nothing is left as extra.
                        _ExtraHours = 0
                        Exit For
                    End If
                Next
            End If
        End If

        'Now Check the Special Time - if user wants to mark COMP VAC SICK HOL as not OT being comp time
        If _CompTime = True Then
            If HttpContext.Current.Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True Then
                ' Scans slots 0 to 3, the four assigned codes. On a match the comp split is undone
                ' and alCT + eCT gives back the original hours.
                For cCT As Integer = 0 To _CustomizableActivityCodes.Length - 2
                    If _ActivityCode = _CustomizableActivityCodes(cCT) Then
                        _CompTime = False
                        'This is regular entry
                        _aHours = alCT + eCT
                        _ExtraHours = 0
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub
#End Region

End Class
End Namespace
