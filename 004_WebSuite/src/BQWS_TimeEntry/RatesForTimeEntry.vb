' Works out the bill rate and cost rate for one time entry from a project row, an activity row and
' an employee row. A caller assigns the three DataTables, sets IsOverTime, the ignore flag and
' Memo, and then calls one of the GetRates overloads. GetRates picks a fee schedule from the
' project's FSID and FSID2. When FSID2 is set it calls gf_GetCorrectFSID, which queries Project
' and TimeEntry over the held connection. With a schedule, rates come from gp_GetCorrectTimeRates;
' without one, ACRateSwitch chooses between the activity and employee lookups, and results stay in
' fields read through BillRate, CostRate or the ByRef arguments.
Imports System.Data.OleDb
Namespace BQWS_TimeEntry
Public Class RatesForTimeEntry

#Region " Variables "

    ''' <summary>
    ''' Stored by the constructor and used only by gf_GetCorrectFSID for its Project and TimeEntry
    ''' queries.
    ''' </summary>
    Private _connection As OleDbConnection = Nothing

    ''' <summary>
    ''' Overtime rates are read only when this is True and _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL is
    ''' False; every other combination takes the regular rates.
    ''' </summary>
    Private _IsOT As Boolean = False
    Private _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False
    ''' <summary>
    ''' Results of the last lookup; a step that finds no usable value leaves the earlier figure in
    ''' place.
    ''' </summary>
    Private _BillRate As Double = 0
    Private _CostRate As Double = 0
    Private _Memo As String = String.Empty
    Private _EmployeeID As String = String.Empty
    Private _ProjectID As String = String.Empty
    Private _ActivityID As String = String.Empty

    ''' <summary>
    ''' Only row 0 of each table is ever read.
    ''' </summary>
    Private _ProjectTable As DataTable = Nothing
    Private _ActivityTable As DataTable = Nothing
    Private _EmployeeTable As DataTable = Nothing

    ''' <summary>
    ''' Scratch text shared by all rate methods. A DBNull mapped to 0 by IIf arrives as "0", while a
    ''' DBNull read with ToString arrives as "". A step that skips its assignment sees whatever the
    ''' previous step left here.
    ''' </summary>
    Private ls_TempRate As String = String.Empty

    ''' <summary>
    ''' Filled by GetRates from the project row and kept between calls, so a call without a project
    ''' row sees the previous values.
    ''' </summary>
    Private _FSID As String = String.Empty
    Private _DFSID As String = String.Empty

    Private _FSMinHrs As String = String.Empty
    Private _Classification As String = String.Empty

    Private _AllowZeroRatesInSFS As Boolean = False
    ''' <summary>
    ''' Overwritten with the three tax outputs of each fee-schedule lookup.
    ''' </summary>
    Private _SFSTax1 As Double = -9999.00
    Private _SFSTax2 As Double = -9999.00
    Private _SFSTax3 As Double = -9999.00

#End Region

#Region " Constructors & Destructor "

    ''' <summary>
    ''' The connection is only stored here; it must be usable by the time gf_GetCorrectFSID runs its
    ''' queries.
    ''' </summary>
    Public Sub New(ByVal connection As OleDbConnection)
        MyBase.New()
        _connection = connection
    End Sub

#End Region

#Region " Properties "

    Public Property IsOverTime() As Boolean
        Get
            Return _IsOT
        End Get
        Set(ByVal value As Boolean)
            _IsOT = value
        End Set
    End Property

    Public ReadOnly Property BillRate() As Double
        Get
            Return _BillRate
        End Get
    End Property

    Public ReadOnly Property CostRate() As Double
        Get
            Return _CostRate
        End Get
    End Property

    Public Property IGNORE_OTRatesFor_COMP_VAC_SICK_HOL() As Boolean
        Get
            Return _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
        End Get
        Set(ByVal value As Boolean)
            _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = value
        End Set
    End Property

    Public Property ProjectTable() As DataTable
        Get
            Return _ProjectTable
        End Get
        Set(ByVal value As DataTable)
            ' A Nothing or empty table is ignored, so the previous table and its cached ID stay in
            ' effect.
            If (Not value Is Nothing) AndAlso value.Rows.Count > 0 Then
                _ProjectTable = value
                ' _ProjectID is what gp_GetCorrectTimeRates and gf_GetClassification receive.
                _ProjectID = CStr(_ProjectTable.Rows(0).Item("ProjectID"))
            End If
        End Set
    End Property

    Public Property ActivityTable() As DataTable
        Get
            Return _ActivityTable
        End Get
        Set(ByVal value As DataTable)
            If (Not value Is Nothing) AndAlso value.Rows.Count > 0 Then
                _ActivityTable = value
                ' _ActivityID is passed to gp_GetCorrectTimeRates.
                _ActivityID = CStr(_ActivityTable.Rows(0).Item("ActivityID"))
            End If
        End Set
    End Property

    Public Property EmployeeTable() As DataTable
        Get
            Return _EmployeeTable
        End Get
        Set(ByVal value As DataTable)
            If (Not value Is Nothing) AndAlso value.Rows.Count > 0 Then
                _EmployeeTable = value
                ' _EmployeeID is passed to both gp_GetCorrectTimeRates and gf_GetClassification.
                _EmployeeID = CStr(_EmployeeTable.Rows(0).Item("EmployeeID"))
            End If
        End Set
    End Property


    Public Property Memo() As String
        Get
            Return _Memo
        End Get
        Set(ByVal Value As String)
            _Memo = Value
        End Set
    End Property

    Public Property FeeSchedMinHrs() As String
        Get
            Return _FSMinHrs
        End Get
        Set(ByVal Value As String)
            _FSMinHrs = Value
        End Set
    End Property

    Public Property Classification() As String
        Get
            Return _Classification
        End Get
        Set(ByVal Value As String)
            _Classification = Value
        End Set
    End Property

    Public Property AllowZeroRatesInSFS As Boolean
        Get
            Return _AllowZeroRatesInSFS
        End Get
        Set(ByVal Value As Boolean)
            _AllowZeroRatesInSFS = Value
        End Set
    End Property

    Public Property SFSTax1 As Double
        Get
            Return _SFSTax1
        End Get
        Set(ByVal Value As Double)
            _SFSTax1 = Value
        End Set
    End Property

    Public Property SFSTax2 As Double
        Get
            Return _SFSTax2
        End Get
        Set(ByVal Value As Double)
            _SFSTax2 = Value
        End Set
    End Property

    Public Property SFSTax3 As Double
        Get
            Return _SFSTax3
        End Get
        Set(ByVal Value As Double)
            _SFSTax3 = Value
        End Set
    End Property

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Sends the cached IDs, overtime flag, classification and memo to gp_GetCorrectTimeRates, then
    ''' copies its rate and tax outputs into the fields. Returns True whenever that call returns
    ''' without throwing.
    ''' </summary>
    Private Function GetRatesFromFeeSchedule(ByVal FSID As String) As Boolean
        Dim data As Decimal
        Dim cost As Decimal
        Dim tt1, tt2, tt3 As Double

        gp_GetCorrectTimeRates(_EmployeeID, _ActivityID, _ProjectID, _IsOT, data, cost, "", _
                               _Classification, FSID, _Memo, 0, tt1, tt2, tt3)
        ' The Decimal outputs are converted to Double to match the rate fields.
        _BillRate = CDbl(data)
        _CostRate = CDbl(cost)
        _SFSTax1 = tt1
        _SFSTax2 = tt2
        _SFSTax3 = tt3

        Return True
    End Function

    ''' <summary>
    ''' Activity-first lookup: a nonzero activity rate wins, and a zero or null one falls back to
    ''' the matching employee rate. Used when ACRateSwitch is true.
    ''' </summary>
    Private Sub GetRatesFromActivityTable()

        If _IsOT And _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False Then
            'Use OvertimeBillRate from Activity if greater than zero. Otherwise use EmpOvertimeBillRate from Employee
            'Use Employee's EmpOvertimeCostRate times OverHeadFactor
            ls_TempRate = IIf(_ActivityTable.Rows(0).Item("OTBR") Is DBNull.Value, 0, _ActivityTable.Rows(0).Item("OTBR"))

            ' IIf turns a null OTBR into 0, so the text is "0" and falls through to EmpOTBillRate.
            ' For example, a null OTBR uses the employee rate, while an OTBR of 85 gives 85.
            If ls_TempRate <> "" Then
                If CDec(ls_TempRate) = 0 Then
                    _BillRate = CDbl(_EmployeeTable.Rows(0).Item("EmpOTBillRate"))
                Else
                    _BillRate = CDec(ls_TempRate)
                End If
            End If

            ' The overtime cost always comes from the employee, scaled by OverHeadFactor (1 when
            ' null). For example, 40 × 1.5 gives 60, and 40 with a null factor gives 40. A zero
            ' product leaves _CostRate unchanged.
            ls_TempRate = _EmployeeTable.Rows(0).Item("EmpOTCostRate") * IIf(_EmployeeTable.Rows(0).Item("OverHeadFactor") Is DBNull.Value, 1, _EmployeeTable.Rows(0).Item("OverHeadFactor"))

            If ls_TempRate <> "" Then
                If CDec(ls_TempRate) <> 0 Then
                    _CostRate = CDec(ls_TempRate)
                End If
            End If

        ElseIf (_IsOT And _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True) Or (_IsOT = False) Then
            'Use BillRate from Activity if greater than zero. Otherwise use EmpBillRate from Employee
            'Use CostRate from Activity if greater than zero. Otherwise use Employee's EmpCostRate times OverHeadFactor

            ls_TempRate = IIf(_ActivityTable.Rows(0).Item("AC_BillRate") Is DBNull.Value, 0, _ActivityTable.Rows(0).Item("AC_BillRate"))
            ' The ElseIf above covers every case the overtime branch does not. The same rule
            ' applies here: an AC_BillRate of 0 or null uses EmpBillRate.
            If ls_TempRate <> "" Then
                If CDec(ls_TempRate) = 0 Then
                    _BillRate = CDbl(_EmployeeTable.Rows(0).Item("EmpBillRate"))
                Else
                    _BillRate = CDec(ls_TempRate)
                End If
            End If

            ' Only the employee fallback gets the overhead. For example, AC_CostRate 0 with
            ' EmpCostRate 50 and factor 1.2 gives 60, while an AC_CostRate of 55 gives 55
            ' unscaled.
            ls_TempRate = IIf(_ActivityTable.Rows(0).Item("AC_CostRate") Is DBNull.Value, 0, _ActivityTable.Rows(0).Item("AC_CostRate"))
            If ls_TempRate <> "" Then
                If CDec(ls_TempRate) = 0 Then
                    _CostRate = _EmployeeTable.Rows(0).Item("EmpCostRate") * IIf(_EmployeeTable.Rows(0).Item("OverHeadFactor") Is DBNull.Value, 1, _EmployeeTable.Rows(0).Item("OverHeadFactor"))
                Else
                    _CostRate = CDec(ls_TempRate)
                End If
            End If
        End If

        ' When neither rate came out positive, the employee-only lookup runs over the current
        ' values.
        If _BillRate <= 0 And _CostRate <= 0 Then GetRatesFromEmployeeTable()
    End Sub

    ''' <summary>
    ''' Employee-only lookup. Each read is guarded by a table check, and when the table is missing
    ''' ls_TempRate keeps its earlier content.
    ''' </summary>
    Private Sub GetRatesFromEmployeeTable()

        If _IsOT And _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False Then
            'Use Employee's EmpOTBillRate unless is Is Null or zero. Then use Employee's EmpBillRate
            If Not _EmployeeTable Is Nothing AndAlso _EmployeeTable.Rows.Count > 0 Then
                ls_TempRate = IIf(_EmployeeTable.Rows(0).Item("EmpOTBillRate") Is DBNull.Value, 0, _EmployeeTable.Rows(0).Item("EmpOTBillRate"))
            End If

            ' A null or zero EmpOTBillRate falls back to the regular EmpBillRate. The test
            ' compares text, so it matches the "0" produced by the IIf above.
            If (ls_TempRate = "0") OrElse (ls_TempRate = "") Then
                If Not _EmployeeTable Is Nothing AndAlso _EmployeeTable.Rows.Count > 0 Then
                    ls_TempRate = _EmployeeTable.Rows(0).Item("EmpBillRate")
                    If ls_TempRate <> "" Then _BillRate = CDec(ls_TempRate)
                End If
            Else
                _BillRate = CDec(ls_TempRate)
            End If

            'Use Employee's EmpOTCostRate unless is Is Null or zero. Then use Employee's EmpCostRate
            If Not _EmployeeTable Is Nothing AndAlso _EmployeeTable.Rows.Count > 0 Then
                ls_TempRate = IIf(_EmployeeTable.Rows(0).Item("EmpOTCostRate") Is DBNull.Value, 0, _EmployeeTable.Rows(0).Item("EmpOTCostRate"))
            End If

            ' A null EmpOTCostRate becomes 0 and so falls back to EmpCostRate below.
            If ls_TempRate <> "" Then
                _CostRate = CDec(ls_TempRate)
                If _CostRate = 0 Then
                    If Not _EmployeeTable Is Nothing AndAlso _EmployeeTable.Rows.Count > 0 Then
                        ls_TempRate = _EmployeeTable.Rows(0).Item("EmpCostRate")
                    End If
                    If ls_TempRate <> "" Then _CostRate = CDec(ls_TempRate)
                End If
            End If
            If (Not _EmployeeTable Is Nothing AndAlso _EmployeeTable.Rows.Count > 0) Then
                ' Overhead is applied after the choice, so it scales whichever cost rate was
                ' picked. For example, EmpOTCostRate 0, EmpCostRate 30 and factor 2 give 60.
                _CostRate *= IIf(_EmployeeTable.Rows(0).Item("OverHeadFactor") Is DBNull.Value, 1, _EmployeeTable.Rows(0).Item("OverHeadFactor"))
            End If
        ElseIf (_IsOT And _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True) Or (_IsOT = False) Then
            'Use Employee's EmpBillRate
            'Use Employee's EmpCostRate

            If Not _EmployeeTable Is Nothing AndAlso _EmployeeTable.Rows.Count > 0 Then
                ' ToString turns a DBNull into "", so a null EmpBillRate leaves _BillRate as it
                ' was instead of setting zero.
                ls_TempRate = _EmployeeTable.Rows(0).Item("EmpBillRate").ToString
            End If
            If ls_TempRate <> "" Then _BillRate = CDec(ls_TempRate)

            If Not _EmployeeTable Is Nothing AndAlso _EmployeeTable.Rows.Count > 0 Then
                ls_TempRate = _EmployeeTable.Rows(0).Item("EmpCostRate").ToString
            End If
            If ls_TempRate <> "" Then _CostRate = CDec(ls_TempRate)

            If Not _EmployeeTable Is Nothing AndAlso _EmployeeTable.Rows.Count > 0 Then
                ' Scales the cost chosen above by OverHeadFactor, treating a null factor as 1.
                _CostRate *= IIf(_EmployeeTable.Rows(0).Item("OverHeadFactor") Is DBNull.Value, 1, _EmployeeTable.Rows(0).Item("OverHeadFactor"))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Entry point that returns both rates ByRef. Project-row reads here are guarded, so with no
    ''' project row it goes straight to the employee lookup.
    ''' </summary>
    Public Sub GetRates(ByRef BillRate As Double, ByRef CostRate As Double)

        'Check to see if Project.ProjectRetainApply is greater than zero and Project.calc_RetainerPaid equals its FSID
        '- If not, use Project.FSID, else use Project.FSID2
        'If Project.FSID or Project.FSID if no greater than zero then try to use it
        'If Project.FSID or Project.FSID2 returns dfeault rates or no classification match check the following:
        '- If Project.ACRateSwitch = True then use Activity rates, else use Employee rates

        Dim _FS As String = String.Empty
        Dim _PF As Double = 0

        'Check the Fee Schedule to be used, if any
        If (Not _ProjectTable Is Nothing) AndAlso _ProjectTable.Rows.Count > 0 Then
            _PF = IIf(IsDBNull(_ProjectTable.Rows(0).Item("calc_RetainerPaid")), 0, _ProjectTable.Rows(0).Item("calc_RetainerPaid")) - IIf(IsDBNull(_ProjectTable.Rows(0).Item("ProjectRetainApply")), 0, _ProjectTable.Rows(0).Item("ProjectRetainApply"))
            ' A null FSID or FSID2 becomes String.Empty, which the branch tests below depend on.
            _FSID = IIf(IsDBNull(_ProjectTable.Rows(0).Item("FSID")), String.Empty, _ProjectTable.Rows(0).Item("FSID"))
            _DFSID = IIf(IsDBNull(_ProjectTable.Rows(0).Item("FSID2")), String.Empty, _ProjectTable.Rows(0).Item("FSID2"))
        End If

        'Project.FSID and Project.FSID2 are not empty strings
        If Not _FSID.Equals(String.Empty) And Not _DFSID.Equals(String.Empty) Then

            'Determine correct Fee Schedule
            If (Not _ProjectTable Is Nothing) AndAlso _ProjectTable.Rows.Count > 0 Then
                ' With both schedules set, the choice goes to gf_GetCorrectFSID, which reads the
                ' project again from the database.
                _FS = gf_GetCorrectFSID(CStr(_ProjectTable.Rows(0).Item("ProjectID")))
            End If

            'Project.FSID is not an empty string and Project.FSID2 is an empty string
        ElseIf Not _FSID.Equals(String.Empty) And _DFSID.Equals(String.Empty) Then
            ' With only a primary schedule, it is used as is and no query runs.
            _FS = _FSID
            'Project.FSID is an empty string but Project.FSID2 is not
        ElseIf _FSID.Equals(String.Empty) And Not _DFSID.Equals(String.Empty) AndAlso (Not _ProjectTable Is Nothing) AndAlso _ProjectTable.Rows.Count > 0 Then
            ' With only FSID2 set, gf_GetCorrectFSID may return FSID2 or the empty primary. An
            ' empty result sends control to the activity or employee branch below.
            _FS = gf_GetCorrectFSID(CStr(_ProjectTable.Rows(0).Item("ProjectID")))
        End If

        ' Cleared so a classification from an earlier call is not fed into this lookup.
        _Classification = ""
        If _FS.Length > 0 Then
            If GetRatesFromFeeSchedule(_FS) = False Then
                ' -1 is the numeric value of True in Visual Basic, so a true ACRateSwitch selects
                ' activity rates when the fee-schedule step reports False.
                If _ProjectTable.Rows(0).Item("ACRateSwitch") = -1 Then
                    GetRatesFromActivityTable()
                Else
                    GetRatesFromEmployeeTable()
                End If
            End If

        Else    'Get rates from Activity table or Employee table
            ' Without a project row this takes the employee lookup.
            If (Not _ProjectTable Is Nothing) AndAlso _ProjectTable.Rows.Count > 0 AndAlso _ProjectTable.Rows(0).Item("ACRateSwitch") = -1 Then
                GetRatesFromActivityTable()
            Else
                GetRatesFromEmployeeTable()
            End If
        End If

        ' Resolved after the rates, starting from whatever the fee-schedule step left in
        ' _Classification. That value is empty when no schedule was used.
        _Classification = gf_GetClassification(_Classification, _ProjectID, _EmployeeID)

        ' Copies the field results out to the caller's variables.
        BillRate = _BillRate
        CostRate = _CostRate

    End Sub

    ''' <summary>
    ''' Picks between a project's primary and secondary fee schedule. It returns empty when neither
    ''' exists or the project query returns Nothing, and the primary when there is no secondary or
    ''' the trigger data can't be read. Otherwise the delay-trigger rules below decide.
    ''' </summary>
    Public Function gf_GetCorrectFSID(ByVal pProjectID As String) As String
        'Returns the appropriate fee schedule id for processing a time entry on the given pProjectID
        'This function should not be called if pProjectID does not have both a primary and secondary fee schedule ID
        Dim _Sql As String = ""
        Dim _dtProject As DataTable
        Dim _dtWork As DataTable
        Dim _dblWork As Decimal
        Dim _dblDelayTrg As Decimal
        Dim _siType As Short
        Dim _sPrimaryFSID As String
        Dim _sSecondaryFSID As String
        Dim _sRecurType As String
        Dim _sConType As String
        Dim _sValue As String = ""
        ' Single quotes are doubled so the ID can sit inside the quoted SQL literals below.
        Dim _sSqlProjectID As String = Replace(pProjectID, "'", "''")

        '1. Check if pProjectID is retainer paid
        '2. Check for a delay backup fee schedule id

        _Sql = "SELECT FSID, FSID2 FROM Project WHERE ProjectID = '" & _sSqlProjectID & "';"
        _dtProject = gf_GetDataTable(_connection, _Sql, 0, 10, 0, True)

        If (Not _dtProject Is Nothing) Then
            ' Appending "" turns a DBNull into an empty string.
            _sPrimaryFSID = _dtProject.Rows(0).Item("FSID") & ""
            _sSecondaryFSID = _dtProject.Rows(0).Item("FSID2") & ""

            If "" = _sPrimaryFSID And "" = _sSecondaryFSID Then Return String.Empty

            ' Without a secondary schedule, the primary is returned further down.
            If "" <> _sSecondaryFSID Then
                _Sql = "SELECT DelayFSTriggerType, DelayFSTriggerValue,ProjectBillSchedFreq,ProjectBillSchedRecurrAmt,ProjectConType "
                _Sql = _Sql & "FROM Project WHERE ProjectID = '" & _sSqlProjectID & "';"
                _dtWork = gf_GetDataTable(_connection, _Sql, 0, 10, 0, True)

                If (Not _dtWork Is Nothing) Then
                    _sRecurType = _dtWork.Rows(0).Item("ProjectBillSchedFreq") & ""
                    _sConType = _dtWork.Rows(0).Item("ProjectConType") & ""
                    ' A null recurring amount counts as 0.
                    If (Not IsDBNull(_dtWork.Rows(0).Item("ProjectBillSchedRecurrAmt"))) Then
                        _dblWork = CDec(_dtWork.Rows(0).Item("ProjectBillSchedRecurrAmt"))
                    Else
                        _dblWork = 0
                    End If
                    If (Not IsDBNull(_dtWork.Rows(0).Item("DelayFSTriggerType"))) Then
                        _siType = CShort(_dtWork.Rows(0).Item("DelayFSTriggerType"))
                    Else
                        _siType = 0
                    End If
                    ' A null trigger value means the recurring amount for trigger type 0 and 0 for
                    ' every other type.
                    If (Not IsDBNull(_dtWork.Rows(0).Item("DelayFSTriggerValue"))) Then
                        _dblDelayTrg = CDec(_dtWork.Rows(0).Item("DelayFSTriggerValue"))
                    Else
                        If 0 = _siType Then
                            _dblDelayTrg = _dblWork
                        Else
                            _dblDelayTrg = 0
                        End If
                    End If
                    ' For example, a recurring amount of 0 with a trigger of 3000 makes 3000 the
                    ' dollar threshold used by type 1.
                    If 0 = _dblWork And _dblDelayTrg > 0 Then
                        ' Contracts on Retainer that use the Delay FS and don't 
                        ' have a ProjectBillSchedRecurrAmt should autmatically be set to the DelayFSTriggerValue
                        ' which, at this point, I already know is greater than zero. 
                        _dblWork = _dblDelayTrg
                    End If

                    ' Type 1 compares unbilled dollars with _dblWork, type 2 compares unbilled
                    ' hours with the trigger, and type 3 compares unbilled dollars with the
                    ' trigger. Any other type, including the default 0, uses the retainer check.
                    Select Case _siType
                        Case 1
                            ' Unbilled entries are those with TEBill = -1 and a status of 'N',
                            ' null or empty. For example, a threshold of 5000 with a sum of 5200
                            ' picks the secondary, while a sum of 4800 keeps the primary.
                            _Sql = "SELECT SUM(TEHours*TEBillRate) FROM TimeEntry "
                            _Sql = _Sql & "WHERE (TEBill = -1) AND (ProjectID = '" & _sSqlProjectID & "') "
                            _Sql = _Sql & "AND ((TEBillStatus = 'N') OR (TEBillStatus is Null) OR (TEBillStatus = ''));"
                            _sValue = gf_ExecuteQueryScalar(_Sql, _connection)
                            ' An empty scalar, such as when no entries match, keeps the primary.
                            If "" <> _sValue Then
                                If CDbl(_sValue) >= CDbl(_dblWork) Then
                                    gf_GetCorrectFSID = _sSecondaryFSID
                                Else
                                    gf_GetCorrectFSID = _sPrimaryFSID
                                End If
                            Else
                                gf_GetCorrectFSID = _sPrimaryFSID
                            End If
                        Case 2
                            _Sql = "SELECT SUM(TEHours) FROM TimeEntry "
                            _Sql = _Sql & "WHERE (TEBill = -1) AND (ProjectID = '" & _sSqlProjectID & "') "
                            _Sql = _Sql & "AND ((TEBillStatus = 'N') OR (TEBillStatus is Null) OR (TEBillStatus = ''));"
                            _sValue = gf_ExecuteQueryScalar(_Sql, _connection)
                            If "" <> _sValue Then
                                ' The test is inclusive. With a 40-hour trigger, 35 hours keeps
                                ' the primary and 40 hours switches to the secondary.
                                If CDbl(_sValue) >= _dblDelayTrg Then
                                    gf_GetCorrectFSID = _sSecondaryFSID
                                Else
                                    gf_GetCorrectFSID = _sPrimaryFSID
                                End If
                            Else
                                gf_GetCorrectFSID = _sPrimaryFSID
                            End If
                        Case 3
                            _Sql = "SELECT SUM(TEHours*TEBillRate) FROM TimeEntry "
                            _Sql = _Sql & "WHERE (TEBill = -1) AND (ProjectID = '" & _sSqlProjectID & "') "
                            _Sql = _Sql & "AND ((TEBillStatus = 'N') OR (TEBillStatus is Null) OR (TEBillStatus = ''));"
                            _sValue = gf_ExecuteQueryScalar(_Sql, _connection)
                            If "" <> _sValue Then
                                If CDbl(_sValue) >= _dblDelayTrg Then
                                    gf_GetCorrectFSID = _sSecondaryFSID
                                Else
                                    gf_GetCorrectFSID = _sPrimaryFSID
                                End If
                            Else
                                gf_GetCorrectFSID = _sPrimaryFSID
                            End If
                        Case Else
                            ' A retainer check result of zero or less switches to the secondary
                            ' schedule.
                            If gp_CheckRetainer(pProjectID) <= 0 Then
                                gf_GetCorrectFSID = _sSecondaryFSID
                            Else
                                gf_GetCorrectFSID = _sPrimaryFSID
                            End If
                    End Select
                    _dtProject = Nothing
                Else
                    gf_GetCorrectFSID = _sPrimaryFSID
                End If
                _dtWork = Nothing
                ' Returns the value assigned to gf_GetCorrectFSID in whichever branch ran above.
                Exit Function
            End If

            Return _sPrimaryFSID

        End If

        ' Reached only when the project query returned Nothing.
        Return String.Empty

    End Function


    ''' <summary>
    ''' Same schedule choice as the ByRef overload, but the project row is read without guards, so
    ''' ProjectTable must already hold a row. Results are read back through BillRate and CostRate.
    ''' </summary>
    Public Sub GetRates()

        'Check to see if Project.ProjectRetainApply is greater than zero and Project.calc_RetainerPaid equals its FSID
        '- If not, use Project.FSID, else use Project.FSID2
        'If Project.FSID or Project.FSID if no greater than zero then try to use it
        'If Project.FSID or Project.FSID2 returns dfeault rates or no classification match check the following:
        '- If Project.ACRateSwitch = True then use Activity rates, else use Employee rates

        Dim _FS As String = String.Empty
        Dim _PF As Double = 0

        'Check the Fee Schedule to be used, if any
        _PF = IIf(IsDBNull(_ProjectTable.Rows(0).Item("calc_RetainerPaid")), 0, _ProjectTable.Rows(0).Item("calc_RetainerPaid")) - IIf(IsDBNull(_ProjectTable.Rows(0).Item("ProjectRetainApply")), 0, _ProjectTable.Rows(0).Item("ProjectRetainApply"))
        ' Row 0 is indexed directly, so a missing project table throws here.
        _FSID = IIf(IsDBNull(_ProjectTable.Rows(0).Item("FSID")), String.Empty, _ProjectTable.Rows(0).Item("FSID"))
        _DFSID = IIf(IsDBNull(_ProjectTable.Rows(0).Item("FSID2")), String.Empty, _ProjectTable.Rows(0).Item("FSID2"))

        'Project.FSID and Project.FSID2 are not empty strings
        If Not _FSID.Equals(String.Empty) And Not _DFSID.Equals(String.Empty) Then

            'Determine correct Fee Schedule
            _FS = gf_GetCorrectFSID(CStr(_ProjectTable.Rows(0).Item("ProjectID")))

            'Project.FSID is not an empty string and Project.FSID2 is an empty string
        ElseIf Not _FSID.Equals(String.Empty) And _DFSID.Equals(String.Empty) Then
            _FS = _FSID
            'Project.FSID is an empty string but Project.FSID2 is not
        ElseIf _FSID.Equals(String.Empty) And Not _DFSID.Equals(String.Empty) Then
            ' As in the other overload, an empty result from gf_GetCorrectFSID leads to the
            ' activity or employee branch.
            _FS = gf_GetCorrectFSID(CStr(_ProjectTable.Rows(0).Item("ProjectID")))
        End If

        _Classification = ""
        If _FS.Length > 0 Then
            If GetRatesFromFeeSchedule(_FS) = False Then
                If _ProjectTable.Rows(0).Item("ACRateSwitch") = -1 Then
                    GetRatesFromActivityTable()
                Else
                    GetRatesFromEmployeeTable()
                End If
            End If

        Else    'Get rates from Activity table or Employee table
            ' A true ACRateSwitch (-1) selects activity rates; anything else selects employee
            ' rates.
            If _ProjectTable.Rows(0).Item("ACRateSwitch") = -1 Then
                GetRatesFromActivityTable()
            Else
                GetRatesFromEmployeeTable()
            End If
        End If

        ' The classification is left in the field; this overload hands back no values.
        _Classification = gf_GetClassification(_Classification, _ProjectID, _EmployeeID)

    End Sub

#End Region

End Class
End Namespace
