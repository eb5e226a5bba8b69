Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.OleDb
Imports BQTimeLock2015Netx64
Imports WebSuite.BQWS_TimeEntry
Namespace BQWS_TimeEntry
    ''' <summary>
    ''' One instance carries one entry at a time, and its fields persist between calls. Set the
    ''' properties, or call GetTimeEntryDetails, before calling InsertTimeEntry, UpdateTimeEntry or
    ''' DeleteTimeEntry. Values changed by one call, such as hours cut to fit a contract, rates,
    ''' taxes or messages, are still present for the next call.
    ''' </summary>
    Public Class TimeEntry


        ''' <summary>
        ''' Empty until a load or save. SaveRecord replaces it with the GUID of the row it has just
        ''' written, so after a split insert it holds the id of the last piece saved.
        ''' </summary>
        Private _TEID As String = String.Empty
        Private _EmployeeID As String = String.Empty
        Private _ProjectID As String = String.Empty
        Private _ActivityID As String = String.Empty
        Private _TEDescription As String = String.Empty
        ''' <summary>
        ''' Nothing for a Date is DateTime.MinValue, and that is the value saved if TEDate is never
        ''' set.
        ''' </summary>
        Private _TEDate As Date = Nothing
        ''' <summary>
        ''' The class tests -1 as billable and 0 as non-billable. It starts as billable, and the
        ''' contract checks and the Marketing/Overhead rule can lower it to 0 before a save.
        ''' </summary>
        Private _TEBill As Integer = -1
        Private _TEBillRate As Double = 0.0

        ''' <summary>
        ''' An empty status is turned into "N" by both SaveRecord and UpdateTimeEntry before it is
        ''' written.
        ''' </summary>
        Private _TEBillStatus As String = String.Empty


        ''' <summary>
        ''' Kept in step with _TEMemoExists by the Memo setter. InsertTimeEntry can fill it from the
        ''' activity's AC_Memo or from the rates object when the caller leaves it empty.
        ''' </summary>
        Private _TEMemo As String = String.Empty
        Private _TEClassification As String = String.Empty

        Private _TECostRate As Double = 0.0
        ''' <summary>
        ''' 0 marks ordinary work. A nonzero value keeps the entry out of the contract-amount sums
        ''' and out of the first save branch in InsertTimeEntry.
        ''' </summary>
        Private _TEXtraWork As Integer = 0
        ''' <summary>
        ''' Written by UpdateProjectTable with the hours that did not fit into the remaining
        ''' contract amount. InsertTimeEntry saves these hours as a second, non-billable row.
        ''' </summary>
        Private _ExtraHours As Double = 0.0
        Private _TransNumOld As Integer = 0
        ''' <summary>
        ''' No initializer, so it is Nothing until ProjectTable or GetTimeEntryDetails fills it. In
        ''' VB, comparing Nothing with "" gives True, so the saves then skip the ProjectName column.
        ''' </summary>
        Private _ProjectName As String
        ''' <summary>
        ''' Stored as 0 or -1 through IsOverTime. InsertTimeEntry can also set it from the
        ''' calculator's IsOTEntry result.
        ''' </summary>
        Private _TEOT As Integer = 0
        ''' <summary>
        ''' -1 when a memo is present and 0 when it is not. It is recomputed by the Memo setter, by
        ''' InsertTimeEntry and by UpdateTimeEntry.
        ''' </summary>
        Private _TEMemoExists As Integer = 0
        Private _TEFlag1 As Integer = 0
        Private _TEFlag2 As Integer = 0
        Private _TEFlag3 As Integer = 0
        Private _TEPosted As Integer = 0
        Private _TETax1 As Double = 0.0
        Private _TETax2 As Double = 0.0
        Private _TETax3 As Double = 0.0
        ''' <summary>
        ''' Starts at -1. InsertTimeEntry sets it to 0 when all three taxes end up zero or when a
        ''' NoTax project clears them.
        ''' </summary>
        Private _TETaxFlag As Integer = -1
        ''' <summary>
        ''' 99 is the initial value, and the property setter stores only 0 or -1. So 99 means the
        ''' value was never set, and both saves leave the ShowMemoOnInvoice column untouched in that
        ''' case.
        ''' </summary>
        Private _ShowMemoOnInvoice As Integer = 99
        ''' <summary>
        ''' Same 99 convention as _ShowMemoOnInvoice. Because VB treats any nonzero Integer as True,
        ''' an unset 99 still counts as showing the memo on the journal in SaveRecord and
        ''' UpdateTimeEntry.
        ''' </summary>
        Private _ShowMemoOnJournal As Integer = 99
        Private _VendorBillID As String = String.Empty
        ''' <summary>
        ''' Kept apart from _TEHours. _aHours drives the zero-hour, assigned-hours and overtime
        ''' checks, while _TEHours drives amounts and the contract fit. Both are rounded separately
        ''' when saved.
        ''' </summary>
        Private _aHours As Double = 0.0
        Private _TEHours As Double = 0.0
        ''' <summary>
        ''' Set from the calculator during InsertTimeEntry. SaveRecord lets overtime pieces through
        ''' its overtime guard when this is True.
        ''' </summary>
        Private _IsSplited As Boolean = False
        Private _isSub As Integer = 0
        ''' <summary>
        ''' Time-slot values from GetTimeSlotValue, not clock times. SaveRecord writes a 0 as a
        ''' database null.
        ''' </summary>
        Private _StartTime As Integer = 0
        Private _StopTime As Integer = 0
        Private _TECompTime As Integer = 0
        Private _LastUpdated As Date = Nothing
        Private _ApprovedBy As String = String.Empty
        Private _QBLinkID As String = String.Empty
        Private _ApprovalStatus As Integer = 0
        ''' <summary>
        ''' Written unchanged to the WUD column on both insert and update.
        ''' </summary>
        Private _WUD As Double = 1.0
        Private _SBALinkID As String = String.Empty
        Private _PTLinkID As String = String.Empty
        Private _MYOBLinkID As Integer

        ''' <summary>
        ''' Shared with the helper objects built in the constructor, so all of them run on the same
        ''' connection.
        ''' </summary>
        Private _Connection As OleDbConnection = Nothing
        ''' <summary>
        ''' Chooses the SQL dialect. Access takes {guid {...}} and #date# literals, while SQL Server
        ''' takes quoted '{...}' and 'date' strings.
        ''' </summary>
        Private _databaseType As WebSuite.BQENUMS.BQWS_DataBaseType = WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess
        ''' <summary>
        ''' Holds the "TimeEntryDetails" table that GetTimeEntryDetails fills. That table is cleared
        ''' at the end of each successful load.
        ''' </summary>
        Private _ds_TE As DataSet = Nothing
        ''' <summary>
        ''' Receives the rows of GetTEDataTableSchema's query. With WHERE 1=2 it gets columns and no
        ''' rows; with a TEID filter it gets the row to be edited.
        ''' </summary>
        Private _dt_TE As DataTable = Nothing
        Private _da_TE As OleDbDataAdapter = Nothing
        ''' <summary>
        ''' Builds the INSERT and UPDATE commands that _da_TE.Update runs. It is recreated whenever
        ''' the adapter is replaced.
        ''' </summary>
        Private _cb_TE As OleDbCommandBuilder = Nothing

        ''' <summary>
        ''' Only the first row of the project, activity and employee tables is read. The setters
        ''' below reject null or empty tables.
        ''' </summary>
        Private _ProjectTable As DataTable = Nothing
        Private _ActivityTable As DataTable = Nothing
        Private _EmployeeTable As DataTable = Nothing
        Private _ErrorMessage As String = String.Empty
        Private _ReturnMessage As String = String.Empty
        Private _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False

        Private _GeneralTEFunction As GeneralTimeEntry = Nothing
        ''' <summary>
        ''' Both default to the construction time. Unless a caller sets them or sets them to
        ''' Nothing, an insert computes start and stop slots from the moment the object was created.
        ''' </summary>
        Private _sstartTime As Nullable(Of DateTime) = Now()
        Private _sstopTime As Nullable(Of DateTime) = Now()
        Private _FirstDayOfWeek As Integer
        ''' <summary>
        ''' Hour step in hours, passed to RedoHours for rounding and to GetTimeSlotValue. It is also
        ''' the smallest billable piece the contract fit will keep.
        ''' </summary>
        Private _minTimeIncr As Double = 0.25

        ''' <summary>
        ''' When False, SaveRecord refuses an overtime entry that was not produced by a split.
        ''' </summary>
        Private _allowOTEntry As Boolean = True
        Private _calCompTimeOtime As CalculateCompTimeOverTime = Nothing
        Private _objCorrectRates As RatesForTimeEntry = Nothing
        Private _objEmpProjData As WebSuite.BQWS_EmployeeProjectData.EmployeeProjectData = Nothing
        Private _TEOther1 As String = String.Empty
        ''' <summary>
        ''' Passed with _minTimeIncr to GetTimeSlotValue when start and stop times are turned into
        ''' slot values.
        ''' </summary>
        Private _SSTimeIncr As String = "15"

        ''' <summary>
        ''' Raised by UpdateProjectTable when StopatLimit refuses an over-budget entry.
        ''' InsertTimeEntry reads it, clears it and returns False.
        ''' </summary>
        Private _IsContractAmountExceeding As Boolean = False
        ''' <summary>
        ''' Comma-separated GUIDs of the rows InsertTimeEntry created in its latest run, in save
        ''' order. It is reset at the start of each insert.
        ''' </summary>
        Private _InsertedGUIDArray As String = String.Empty


        Private _Other1 As String = String.Empty
        Private _Other2 As String = String.Empty
        Private _Other3 As String = String.Empty
        Private _Other4 As String = String.Empty
        Private _Other5 As String = String.Empty
        Private _Other6 As String = String.Empty
        Private _CreatedOn As Date = Nothing
        ''' <summary>
        ''' When True, contract-amount sums count only billable rows (TEBill = -1).
        ''' </summary>
        Private _EvaluateTEBillableOnly As Boolean = False
        ''' <summary>
        ''' When True, aHours is saved as entered. Otherwise it is rounded by RedoHours like
        ''' TEHours.
        ''' </summary>
        Private _EvaluateApplyToBHoursOnly As Boolean = False
        ''' <summary>
        ''' An empty value or "12000" is saved as null in IncomeAccountID, and the same rule applies
        ''' to the expense account.
        ''' </summary>
        Private _TEIncomeAccountID As String = ""
        Private _TEExpenseAccountID As String = ""
        Private _TransactionID As String = ""
        ''' <summary>
        ''' When True, UpdateTimeEntry keeps the rates it was given instead of asking
        ''' RatesForTimeEntry again.
        ''' </summary>
        Private _FromBatchChange As Boolean = False

        Private _ClassID As String = String.Empty
        Private _ClassName As String = String.Empty

        ''' <summary>
        ''' Lets a NoTax project keep the taxes set on the entry during InsertTimeEntry.
        ''' </summary>
        Private _UpdateTaxes As Boolean = False

        ''' <summary>
        ''' Every helper shares the caller's connection and database type. The schema query at the
        ''' end matches no rows because of WHERE 1=2, but it gives _dt_TE the TimeEntry columns, so
        ''' a new row can be built before anything is loaded.
        ''' </summary>
        Public Sub New(ByVal Connection As OleDbConnection, ByVal DatabaseType As BQENUMS.BQWS_DataBaseType)
            _Connection = Connection
            _databaseType = DatabaseType
            _ds_TE = New DataSet
            _dt_TE = New DataTable
            _GeneralTEFunction = New GeneralTimeEntry(Connection)
            _calCompTimeOtime = New CalculateCompTimeOverTime(Connection, DatabaseType)
            _objCorrectRates = New RatesForTimeEntry(Connection)
            _objEmpProjData = New BQWS_EmployeeProjectData.EmployeeProjectData(Connection, DatabaseType)
            GetTEDataTableSchema("SELECT * FROM TimeEntry WHERE 1=2")
        End Sub

        ''' <summary>
        ''' Write-only. Used for hour rounding, for time slots and as the threshold below which a
        ''' contract fit makes the whole entry non-billable.
        ''' </summary>
        Public WriteOnly Property MinimumTimeIncrement() As Double
            Set(ByVal value As Double)
                _minTimeIncr = value
            End Set
        End Property

        ''' <summary>
        ''' False makes SaveRecord reject unsplit overtime entries.
        ''' </summary>
        Public WriteOnly Property AllowOverTime() As Boolean
            Set(ByVal value As Boolean)
                _allowOTEntry = value
            End Set
        End Property

        ''' <summary>
        ''' Text slot size, passed to GetTimeSlotValue next to MinimumTimeIncrement.
        ''' </summary>
        Public Property SSTimeIncr() As String
            Get
                Return _SSTimeIncr
            End Get
            Set(ByVal Value As String)
                _SSTimeIncr = Value
            End Set
        End Property

        Public Property WUD() As Double
            Get
                Return _WUD
            End Get
            Set(ByVal Value As Double)
                _WUD = Value

            End Set
        End Property

        ''' <summary>
        ''' Passed to the comp-time and overtime calculator, which works out the week the entry
        ''' falls in.
        ''' </summary>
        Public Property FirstDayOfWeek() As Integer
            Get
                Return _FirstDayOfWeek
            End Get
            Set(ByVal value As Integer)
                _FirstDayOfWeek = value
            End Set
        End Property

        ''' <summary>
        ''' Normally set by InsertTimeEntry from the calculator. It also relaxes SaveRecord's
        ''' overtime guard.
        ''' </summary>
        Public Property IsSplited() As Boolean
            Get
                Return _IsSplited
            End Get
            Set(ByVal value As Boolean)
                _IsSplited = value
            End Set
        End Property

        ''' <summary>
        ''' When True, UpdateTimeEntry skips the rate lookup, so batch edits keep their supplied
        ''' rates.
        ''' </summary>
        Public Property FromBatchChange() As Boolean
            Get
                Return _FromBatchChange
            End Get
            Set(ByVal Value As Boolean)
                _FromBatchChange = Value
            End Set
        End Property


        ''' <summary>
        ''' Consulted only for NoTax projects in InsertTimeEntry. True keeps the entry's taxes,
        ''' False zeroes them.
        ''' </summary>
        Public Property UpdateTaxes() As Boolean
            Get
                Return _UpdateTaxes
            End Get
            Set(ByVal Value As Boolean)
                _UpdateTaxes = Value
            End Set
        End Property

        ''' <summary>
        ''' A Nothing value leaves the start slot unset: an insert then saves it as null, and an
        ''' update keeps the stored column.
        ''' </summary>
        Public Property StartTime() As Nullable(Of DateTime)
            Get
                Return _sstartTime
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                _sstartTime = value
            End Set
        End Property

        Public Property StopTime() As Nullable(Of DateTime)
            Get
                Return _sstopTime
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                _sstopTime = value
            End Set
        End Property

        ''' <summary>
        ''' A null or empty table is ignored, which keeps the previous table and ids. A valid table
        ''' also overwrites ProjectID and ProjectName from its first row, so set ProjectID after
        ''' ProjectTable if the two must differ.
        ''' </summary>
        Public Property ProjectTable() As DataTable
            Get
                Return _ProjectTable
            End Get
            Set(ByVal value As DataTable)
                If value IsNot Nothing Then
                    If value.Rows.Count > 0 Then
                        _ProjectTable = value
                        _ProjectID = _ProjectTable.Rows(0)("ProjectID")
                        _ProjectName = _ProjectTable.Rows(0)("ProjectName")
                    End If
                End If
            End Set
        End Property


        ''' <summary>
        ''' An empty classification is saved as an empty string, not as null.
        ''' </summary>
        Public Property TEClassification() As String
            Get
                Return _TEClassification
            End Get
            Set(ByVal value As String)
                _TEClassification = value
            End Set
        End Property

        Public Property TEIncomeAccountID() As String
            Get
                Return _TEIncomeAccountID
            End Get
            Set(ByVal value As String)
                _TEIncomeAccountID = value
            End Set
        End Property

        ''' <summary>
        ''' Parsed as a GUID when saved. Text that is not a GUID makes Guid.Parse throw inside the
        ''' save.
        ''' </summary>
        Public Property ClassID() As String
            Get
                Return _ClassID
            End Get
            Set(ByVal Value As String)
                _ClassID = Value
            End Set
        End Property


        ''' <summary>
        ''' The setter discards the value it is given and stores gf_GetClassName of the current
        ''' ClassID. Set ClassID before assigning this.
        ''' </summary>
        Public Property ClassName() As String
            Get
                Return _ClassName
            End Get
            Set(ByVal Value As String)
                _ClassName = gf_GetClassName(_ClassID)
            End Set
        End Property

        ''' <summary>
        ''' An empty value is written as null by UpdateTimeEntry.
        ''' </summary>
        Public Property TransactionID() As String
            Get
                Return _TransactionID
            End Get
            Set(ByVal Value As String)
                _TransactionID = Value
            End Set
        End Property



        Public Property TEExpenseAccountID() As String
            Get
                Return _TEExpenseAccountID
            End Get
            Set(ByVal value As String)
                _TEExpenseAccountID = value
            End Set
        End Property

        ''' <summary>
        ''' Like ProjectTable, it ignores null or empty tables. A valid table overwrites ActivityID
        ''' from its first row. InsertTimeEntry reads AC_Memo, the tax rates and ActivityDescription
        ''' from that row.
        ''' </summary>
        Public Property ActivityTable() As DataTable
            Get
                Return _ActivityTable
            End Get
            Set(ByVal value As DataTable)
                If value IsNot Nothing Then
                    If value.Rows.Count > 0 Then
                        _ActivityTable = value
                        _ActivityID = _ActivityTable.Rows(0)("ActivityID")
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ignores null or empty tables and overwrites EmployeeID from the first row. That row's
        ''' AutoApproveTime column feeds the approval rules.
        ''' </summary>
        Public Property EmployeeTable() As DataTable
            Get
                Return _EmployeeTable
            End Get
            Set(ByVal value As DataTable)
                If value IsNot Nothing Then
                    If value.Rows.Count > 0 Then
                        _EmployeeTable = value
                        _EmployeeID = _EmployeeTable.Rows(0)("EmployeeID")
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' When empty on insert, InsertTimeEntry fills it from the activity's ActivityDescription.
        ''' An empty value is not written, so an update keeps the stored description.
        ''' </summary>
        Public Property Description() As String
            Get
                Return _TEDescription
            End Get
            Set(ByVal value As String)
                _TEDescription = value
            End Set
        End Property

        Public Property TEOther1() As String
            Get
                Return _TEOther1
            End Get
            Set(ByVal value As String)
                _TEOther1 = value
            End Set
        End Property

        Public Property TEID() As String
            Get
                Return _TEID
            End Get
            Set(ByVal value As String)
                _TEID = value
            End Set
        End Property

        Public Property EmployeeID() As String
            Get
                Return _EmployeeID
            End Get
            Set(ByVal value As String)
                _EmployeeID = value
            End Set
        End Property

        Public Property ProjectID() As String
            Get
                Return _ProjectID
            End Get
            Set(ByVal value As String)
                _ProjectID = value
            End Set
        End Property

        Public Property ActivityID() As String
            Get
                Return _ActivityID
            End Get
            Set(ByVal value As String)
                _ActivityID = value
            End Set
        End Property

        ''' <summary>
        ''' Comes from the first row of ProjectTable or from a loaded entry. There is no setter.
        ''' </summary>
        Public ReadOnly Property ProjectName() As String
            Get
                Return _ProjectName
            End Get
        End Property

        Public Property TEDate() As Date
            Get
                Return _TEDate
            End Get
            Set(ByVal value As Date)
                _TEDate = value
            End Set
        End Property

        ''' <summary>
        ''' -1 is billable and 0 is non-billable. Contract fitting and Marketing/Overhead projects
        ''' can change it during a save.
        ''' </summary>
        Public Property Billable() As Integer
            Get
                Return _TEBill
            End Get
            Set(ByVal value As Integer)
                _TEBill = value
            End Set
        End Property

        Public Property BillRate() As Double
            Get
                Return _TEBillRate
            End Get
            Set(ByVal value As Double)
                _TEBillRate = value
            End Set
        End Property

        Public Property CostRate() As Double
            Get
                Return _TECostRate
            End Get
            Set(ByVal value As Double)
                _TECostRate = value
            End Set
        End Property

        Public Property BillStatus() As String
            Get
                Return _TEBillStatus
            End Get
            Set(ByVal value As String)
                _TEBillStatus = value
            End Set
        End Property

        ''' <summary>
        ''' The value must not be Nothing, because its Length is read. Setting a memo also sets the
        ''' exists flag that is saved as TEMemoExists.
        ''' </summary>
        Public Property Memo() As String
            Get
                Return _TEMemo
            End Get
            Set(ByVal value As String)
                _TEMemo = value
                If _TEMemo.Length > 0 Then
                    _TEMemoExists = -1
                Else
                    _TEMemoExists = 0
                End If
            End Set
        End Property

        Public Property ExtraWork() As Integer
            Get
                Return _TEXtraWork
            End Get
            Set(ByVal value As Integer)
                _TEXtraWork = value
            End Set
        End Property

        ''' <summary>
        ''' Any nonzero stored value reads as True. Writing True stores -1.
        ''' </summary>
        Public Property IsOverTime() As Boolean
            Get
                If _TEOT = 0 Then
                    Return False
                Else
                    Return True
                End If
            End Get
            Set(ByVal value As Boolean)
                If value = False Then
                    _TEOT = 0
                Else
                    _TEOT = -1
                End If
            End Set
        End Property

        Public Property Flag1() As Integer
            Get
                Return _TEFlag1
            End Get
            Set(ByVal value As Integer)
                _TEFlag1 = value
            End Set
        End Property

        Public Property Flag2() As Integer
            Get
                Return _TEFlag2
            End Get
            Set(ByVal value As Integer)
                _TEFlag2 = value
            End Set
        End Property

        Public Property Flag3() As Integer
            Get
                Return _TEFlag3
            End Get
            Set(ByVal value As Integer)
                _TEFlag3 = value
            End Set
        End Property

        ''' <summary>
        ''' Maps straight to the posted flag. Insert and update rewrite it according to
        ''' auto-approval and security settings before saving.
        ''' </summary>
        Public Property IsApproved() As Integer
            Get
                Return _TEPosted
            End Get
            Set(ByVal value As Integer)
                _TEPosted = value
            End Set
        End Property

        Public Property ApprovedBy() As String
            Get
                Return _ApprovedBy
            End Get
            Set(ByVal value As String)
                _ApprovedBy = value
            End Set
        End Property

        ''' <summary>
        ''' 2 is the status that the saves pair with a posted entry. SaveRecord starts a workflow
        ''' record when it is 2.
        ''' </summary>
        Public Property ApprovalStatus() As Integer
            Get
                Return _ApprovalStatus
            End Get
            Set(ByVal value As Integer)
                _ApprovalStatus = value
            End Set
        End Property

        Public Property Tax1() As Double
            Get
                Return _TETax1
            End Get
            Set(ByVal value As Double)
                _TETax1 = value
            End Set
        End Property

        Public Property Tax2() As Double
            Get
                Return _TETax2
            End Get
            Set(ByVal value As Double)
                _TETax2 = value
            End Set
        End Property

        Public Property Tax3() As Double
            Get
                Return _TETax3
            End Get
            Set(ByVal value As Double)
                _TETax3 = value
            End Set
        End Property


        ''' <summary>
        ''' Insert may reset it to 0 when no tax applies.
        ''' </summary>
        Public Property TimeEntryTaxFlag() As Integer
            Get
                Return _TETaxFlag
            End Get
            Set(ByVal value As Integer)
                _TETaxFlag = value
            End Set
        End Property

        ''' <summary>
        ''' Returns True for the unset value 99 as well, because only 0 reads as False.
        ''' </summary>
        Public Property ShowMemoOnInvoice() As Boolean
            Get
                If _ShowMemoOnInvoice = 0 Then Return False Else Return True
            End Get
            Set(ByVal value As Boolean)
                If value = False Then
                    _ShowMemoOnInvoice = 0
                Else
                    _ShowMemoOnInvoice = -1
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same mapping as ShowMemoOnInvoice. A True value, or the unset 99, makes the saves write
        ''' a ProjectJournal row for a non-empty memo.
        ''' </summary>
        Public Property ShowMemoOnJournal() As Boolean
            Get
                If _ShowMemoOnJournal = 0 Then Return False Else Return True
            End Get
            Set(ByVal value As Boolean)
                If value = False Then
                    _ShowMemoOnJournal = 0
                Else
                    _ShowMemoOnJournal = -1
                End If
            End Set
        End Property

        ''' <summary>
        ''' Converted with New Guid when saved. An empty string leaves the column as it was.
        ''' </summary>
        Public Property VendorBillID() As String
            Get
                Return _VendorBillID
            End Get
            Set(ByVal value As String)
                _VendorBillID = value
            End Set
        End Property

        ''' <summary>
        ''' On insert, an empty Other1 to Other3 is saved as null while Other4 to Other6 are saved
        ''' as empty strings. On update, all six empty values become null.
        ''' </summary>
        Public Property Other1() As String
            Get
                Return _Other1
            End Get
            Set(ByVal value As String)
                _Other1 = value
            End Set
        End Property

        Public Property Other2() As String
            Get
                Return _Other2
            End Get
            Set(ByVal value As String)
                _Other2 = value
            End Set
        End Property

        Public Property Other3() As String
            Get
                Return _Other3
            End Get
            Set(ByVal value As String)
                _Other3 = value
            End Set
        End Property

        Public Property Other4() As String
            Get
                Return _Other4
            End Get
            Set(ByVal value As String)
                _Other4 = value
            End Set
        End Property

        Public Property Other5() As String
            Get
                Return _Other5
            End Get
            Set(ByVal value As String)
                _Other5 = value
            End Set
        End Property

        Public Property Other6() As String
            Get
                Return _Other6
            End Get
            Set(ByVal value As String)
                _Other6 = value
            End Set
        End Property

        Public Property CreatedOn() As Date
            Get
                Return _CreatedOn
            End Get
            Set(ByVal value As Date)
                _CreatedOn = value
            End Set
        End Property

        ''' <summary>
        ''' Exposed as String but stored in a Boolean field, so VB converts on both sides. "True"
        ''' and "False" work, but text that cannot convert raises InvalidCastException in the
        ''' setter.
        ''' </summary>
        Public Property EvaluateTEBillableOnly() As String
            Get
                Return _EvaluateTEBillableOnly
            End Get
            Set(ByVal value As String)
                _EvaluateTEBillableOnly = value
            End Set
        End Property

        ''' <summary>
        ''' Same String-to-Boolean conversion as EvaluateTEBillableOnly. True saves aHours
        ''' unrounded.
        ''' </summary>
        Public Property EvaluateApplyToBHoursOnly() As String
            Get
                Return _EvaluateApplyToBHoursOnly
            End Get
            Set(ByVal value As String)
                _EvaluateApplyToBHoursOnly = value
            End Set
        End Property

        ''' <summary>
        ''' The hours used for the zero-hour, assigned-hours and overtime checks. InsertTimeEntry
        ''' may replace them with a fee-schedule minimum or with the calculator's regular portion.
        ''' </summary>
        Public Property aHours() As Double
            Get
                Return _aHours
            End Get
            Set(ByVal value As Double)
                _aHours = value
            End Set
        End Property

        ''' <summary>
        ''' The hours used for amounts. Saves round them with RedoHours, and UpdateProjectTable may
        ''' cut them to fit a contract.
        ''' </summary>
        Public Property TEHours() As Double
            Get
                Return _TEHours
            End Get
            Set(ByVal value As Double)
                _TEHours = value
            End Set
        End Property

        Public Property IsSub() As Integer
            Get
                Return _isSub
            End Get
            Set(ByVal value As Integer)
                _isSub = value
            End Set
        End Property

        Public Property IsCompTime() As Integer
            Get
                Return _TECompTime
            End Get
            Set(ByVal value As Integer)
                _TECompTime = value
            End Set
        End Property

        ''' <summary>
        ''' Assigned only inside catch blocks, so a message from an earlier call stays until another
        ''' failure replaces it.
        ''' </summary>
        Public ReadOnly Property ErrorMessage() As String
            Get
                Return _ErrorMessage
            End Get
        End Property

        ''' <summary>
        ''' Success and refusal messages end up here. SaveRecord adds its success text only when
        ''' this is still empty, so a warning set earlier in the same instance survives a successful
        ''' save.
        ''' </summary>
        Public ReadOnly Property ReturnMessage() As String
            Get
                Return _ReturnMessage
            End Get
        End Property

        ''' <summary>
        ''' Forwarded to both the rates object and the calculator before they compute rates or
        ''' overtime.
        ''' </summary>
        Public WriteOnly Property IGNORE_OTRatesFor_COMP_VAC_SICK_HOL() As Boolean
            Set(ByVal Value As Boolean)
                _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = Value
            End Set
        End Property

        ''' <summary>
        ''' Replaces the helper whose ConvertToTimeFormat turns stored start and stop slots back
        ''' into times when an entry is loaded.
        ''' </summary>
        Public WriteOnly Property GeneralTimeEntry() As GeneralTimeEntry
            Set(ByVal value As GeneralTimeEntry)
                _GeneralTEFunction = value
            End Set
        End Property

        ''' <summary>
        ''' Allows a pre-configured calculator to be injected. Insert and update rebuild it if it is
        ''' Nothing.
        ''' </summary>
        Public Property ComputeCompTime() As CalculateCompTimeOverTime
            Get
                Return _calCompTimeOtime
            End Get
            Set(ByVal value As CalculateCompTimeOverTime)
                _calCompTimeOtime = value
            End Set
        End Property

        ''' <summary>
        ''' The rates object that InsertTimeEntry and UpdateTimeEntry configure and query. Its
        ''' SFSTax values and FeeSchedMinHrs also override taxes and hours.
        ''' </summary>
        Public Property GetCorrectRates() As RatesForTimeEntry
            Get
                Return _objCorrectRates
            End Get
            Set(ByVal value As RatesForTimeEntry)
                _objCorrectRates = value
            End Set
        End Property

        ''' <summary>
        ''' Read after InsertTimeEntry to learn every row id it created, separated by commas.
        ''' </summary>
        Public Property InsertedGUIDArray() As String
            Get
                Return _InsertedGUIDArray
            End Get
            Set(ByVal value As String)
                _InsertedGUIDArray = value
            End Set
        End Property

        ''' <summary>
        ''' Fill adds the query's rows to the existing _dt_TE. On the first failure it waits one
        ''' second and tries once more, and a second failure propagates to the caller.
        ''' </summary>
        Private Sub GetTEDataTableSchema(ByVal sql As String)
            _da_TE = New OleDbDataAdapter(sql, _Connection)
            Try
                _da_TE.Fill(_dt_TE)
            Catch ex As Exception
                Threading.Thread.Sleep(1000)
                _da_TE.Fill(_dt_TE)
            End Try

            ' The builder must be tied to the new adapter so that _da_TE.Update can generate its
            ' INSERT and UPDATE commands for the table just filled.
            If _cb_TE IsNot Nothing Then _cb_TE = Nothing
            _cb_TE = New OleDbCommandBuilder(_da_TE)
            ' OverwriteChanges makes the generated UPDATE match the row by primary key only. A
            ' change made by someone else after the load is therefore overwritten rather than
            ' reported as a concurrency conflict.
            _cb_TE.ConflictOption = ConflictOption.OverwriteChanges
        End Sub

        ''' <summary>
        ''' Returns True when the entry must be blocked, and then ReturnMessage carries the reason.
        ''' False means the entry may go ahead, possibly with a warning. Without a ProjectTable, the
        ''' first read below throws; the catch records ErrorMessage and the function returns False.
        ''' </summary>
        Public Function LockAtContractAmount(Optional ByVal pPrevAmt As Double = 0.0, Optional ByVal pIsInsertMode As Boolean = True) As Boolean
            If _ProjectTable IsNot Nothing AndAlso _ProjectTable.Rows(0) Is Nothing Then Return False
            Dim lvProjectConType As String = ""
            Dim ExpPartofContract As Double
            Dim ls_amtSpent As Double = 0.0
            Dim ls_amtSpentExp As Double = 0.0
            Dim ls_LaborBudget As Double = 0
            Dim ls_ExpenseBudget As Double = 0

            Try
                ' A null budget column reads as 0 rather than failing the CDbl conversion.
                If IsDBNull(_ProjectTable.Rows(0)("calc_TotalLaborBillAmtWOExtra")) = False Then
                    ls_LaborBudget = CDbl(_ProjectTable.Rows(0)("calc_TotalLaborBillAmtWOExtra"))
                Else
                    ls_LaborBudget = 0
                End If
                If IsDBNull(_ProjectTable.Rows(0)("calc_TotNonReimbExpCost")) = False Then
                    ls_ExpenseBudget = CDbl(_ProjectTable.Rows(0)("calc_TotNonReimbExpCost"))
                Else
                    ls_ExpenseBudget = 0
                End If

                ' ProjectConAmt is the contract amount. A null value is treated as 0, which later
                ' lets the entry through without any contract check.
                If IsDBNull(_ProjectTable.Rows(0)("ProjectConAmt")) = False Then
                    ExpPartofContract = _ProjectTable.Rows(0)("ProjectConAmt")
                Else
                    ExpPartofContract = 0
                End If

                ' A null contract type is treated as "Hourly".
                If IsDBNull(_ProjectTable.Rows(0)("ProjectConType")) = False Then
                    lvProjectConType = _ProjectTable.Rows(0)("ProjectConType")
                Else
                    lvProjectConType = "Hourly"
                End If
                ' A nonzero PreventTEEL blocks all entries on the project, before any budget is
                ' looked at.
                If _ProjectTable IsNot Nothing AndAlso IsDBNull(_ProjectTable.Rows(0)("PreventTEEL")) = False AndAlso _ProjectTable.Rows(0)("PreventTEEL") <> 0 Then
                    _ReturnMessage = "You cannot record entries, because Prevent TE rule is set ON for the selected project."
                    Return True
                End If
                ' A project with no contract amount has nothing to exceed.
                If ExpPartofContract = 0 Then Return False
                'Evaluate and lock
                'Step 1: Calc  amount spent so far in current project
                Call gp_ContractAmountSpent(_ProjectTable.Rows(0)("ProjectID"), _EvaluateTEBillableOnly, _ProjectTable.Rows(0)("ExpPartofContract"), ls_amtSpentExp, ls_amtSpent)
                ' When editing, the entry's stored amount is already inside the spent total, so
                ' its new amount is added and its stored amount removed. Example: spent 1000
                ' including a stored entry worth 200, edited to 300, gives 1000 + 300 - 200 =
                ' 1100.
                If Not pIsInsertMode Then
                    ls_amtSpentExp = ls_amtSpentExp + ff_ContractAmountSpentByCurrentEntry(_ProjectTable.Rows(0)("ExpPartofContract")) - fp_OriginalAmount(_ProjectTable.Rows(0)("ProjectID"), _EvaluateTEBillableOnly, _TEID)
                End If
                'Step 2: if time to be added >amount remaining in budget the  lock the screen
                If ExpPartofContract <= ls_amtSpentExp Then
                    ' An existing entry that lands exactly on the contract amount is allowed.
                    If ExpPartofContract = ls_amtSpentExp AndAlso TEID <> "" Then
                        Return False
                    End If
                    ' StopatLimit = -1 is the hard stop and blocks the entry.
                    If _ProjectTable.Rows(0)("StopatLimit") = -1 Then
                        _ReturnMessage = "Settings for this project prevent entries when over-budget."
                        Return True
                    ElseIf _ProjectTable.Rows(0)("StopatLimit") = 0 And _ProjectTable.Rows(0)("SkipTEEVal") = 0 Then
                        If _ProjectTable.Rows(0)("ProjectConType") <> "Hourly" And _ProjectTable.Rows(0)("ProjectConType") <> "Cost + Percentage" And _ProjectTable.Rows(0)("ProjectConType") <> "Cost + Fixed Fee" Then
                            If pIsInsertMode AndAlso _TEBill = -1 Then
                                _TEBill = 0
                            End If
                            _ReturnMessage = "You have exceeded the contract amount. Hours will be adjusted to fit within the contract amount. If applicable a Non-Billable time entry will be added for the remaining time."
                        End If
                        Return False
                    ElseIf _ProjectTable.Rows(0)("StopatLimit") = 0 And _ProjectTable.Rows(0)("SkipTEEVal") = -1 Then
                        Return False
                    End If
                Else
                    Return False
                End If
            Catch ex As Exception
                _ErrorMessage = ex.Message
            Finally
            End Try
        End Function

        ''' <summary>
        ''' Returns the stored entry's amount, hours × bill rate plus the three tax percentages.
        ''' Example: 2 h at 100 with taxes 5, 3 and 0 gives 200 + 200 × 0.08 = 216. It returns 0 for
        ''' a new entry (empty TEID), for extra-work rows, for an empty query result, and for
        ''' non-billable rows when only billable entries are evaluated.
        ''' </summary>
        Public Function fp_OriginalAmount(ByVal ls_ProjectID As String, ByVal lb_EvaluateTEBillableOnly As Boolean, ByVal ls_CurTEID As String) As Double
            fp_OriginalAmount = 0
            Dim ls_sql As String
            Dim ls_amt As String
            If ls_CurTEID = "" Then Return fp_OriginalAmount
            If lb_EvaluateTEBillableOnly = False Then
                ls_sql = " SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                ls_sql = ls_sql & " From TimeEntry Where TEXtraWork=0 AND ProjectID='" & SqlText(ls_ProjectID) & "'"
                If _databaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                    ' Access needs the {guid {...}} literal for the TEID comparison; SQL Server
                    ' takes the GUID as a quoted string.
                    ls_sql = ls_sql & " AND TEID={guid {" & SqlText(ls_CurTEID) & "}};"
                Else
                    ls_sql = ls_sql & " AND TEID='{" & SqlText(ls_CurTEID) & "}';"
                End If
                ' An empty scalar (no matching row) leaves the result at 0 instead of failing the
                ' CDbl conversion.
                ls_amt = gf_ExecuteQueryScalar(ls_sql, _Connection)
                If ls_amt <> "" Then fp_OriginalAmount = CDbl(ls_amt)

            Else
                ls_sql = " SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                ls_sql = ls_sql & " From TimeEntry Where TEXtraWork=0 AND TEBill=-1 AND ProjectID='" & SqlText(ls_ProjectID) & "'"
                If _databaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                    ls_sql = ls_sql & " AND TEID={guid {" & SqlText(ls_CurTEID) & "}};"
                Else
                    ls_sql = ls_sql & " AND TEID='{" & SqlText(ls_CurTEID) & "}';"
                End If
                ls_amt = gf_ExecuteQueryScalar(ls_sql, _Connection)
                If ls_amt <> "" Then fp_OriginalAmount = CDbl(ls_amt)
            End If
        End Function

        ''' <summary>
        ''' Computes the current in-memory entry's amount with the same formula as
        ''' fp_OriginalAmount. Both values of the expense-part flag lead to the same calculation;
        ''' EvaluateTEBillableOnly decides whether a non-billable entry counts. Extra work counts as
        ''' 0.
        ''' </summary>
        Private Function ff_ContractAmountSpentByCurrentEntry(ByVal lb_ExpPartOfContractAmt As Boolean) As Double
            ff_ContractAmountSpentByCurrentEntry = 0
            Dim ls_StopAtLimit As String = ""
            If _ProjectTable Is Nothing Then
                ls_StopAtLimit = "0"
            Else
                ' Appending "" turns a null StopatLimit into an empty string, which the next check
                ' treats as "0".
                ls_StopAtLimit = _ProjectTable.Rows(0)("StopatLimit") & ""
            End If

            If ls_StopAtLimit = "" Then ls_StopAtLimit = "0"

            ' A new entry on a project without a hard stop contributes nothing.
            If _TEID = "" And ls_StopAtLimit = "0" Then Return ff_ContractAmountSpentByCurrentEntry

            If lb_ExpPartOfContractAmt = False Then
                If _EvaluateTEBillableOnly = False Then

                    If _TEXtraWork = 0 Then
                        Try
                            ff_ContractAmountSpentByCurrentEntry = _TEHours * _TEBillRate + _TEHours * _TEBillRate * ((_TETax1 + _TETax2 + _TETax3) / 100)
                        Catch ex As Exception

                        End Try
                    End If
                Else
                    If _TEXtraWork = 0 And _TEBill = -1 Then
                        Try
                            ff_ContractAmountSpentByCurrentEntry = _TEHours * _TEBillRate + _TEHours * _TEBillRate * ((_TETax1 + _TETax2 + _TETax3) / 100)
                        Catch ex As Exception

                        End Try
                    End If
                End If
            Else
                If _EvaluateTEBillableOnly = False Then
                    If _TEXtraWork = 0 Then
                        Try
                            ff_ContractAmountSpentByCurrentEntry = _TEHours * _TEBillRate + _TEHours * _TEBillRate * ((_TETax1 + _TETax2 + _TETax3) / 100)
                        Catch ex As Exception

                        End Try
                    End If
                Else
                    If _TEXtraWork = 0 And _TEBill = -1 Then
                        Try
                            ff_ContractAmountSpentByCurrentEntry = _TEHours * _TEBillRate + _TEHours * _TEBillRate * ((_TETax1 + _TETax2 + _TETax3) / 100)
                        Catch ex As Exception

                        End Try
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Inserts one row built from the current fields and returns whether it was saved.
        ''' InsertTimeEntry calls it once per piece with a fresh GUID. pIsSplittedTime marks the
        ''' non-billable remainder of a contract fit, which may have zero aHours.
        ''' </summary>
        Private Function SaveRecord(Optional ByVal pGUID As String = "", Optional ByVal pIsSplittedTime As Boolean = False) As Boolean
            ' Refuses unsplit overtime when overtime entry is switched off. It returns False with
            ' no message, and the caller's ReturnMessage keeps whatever it held before.
            If _allowOTEntry = False AndAlso Me.IsSplited = False AndAlso _TEOT <> 0 Then
                Return False
            End If

            Try
                ' Rebuilds the adapter and command builder around an empty query, so Update below
                ' sends only the new row as an INSERT.
                GetTEDataTableSchema("SELECT * FROM TimeEntry WHERE 1=2;")
                Dim rowTE As DataRow = _dt_TE.NewRow
                If pGUID <> "" Then
                    ' Passing the GUID through New Guid normalizes its text form and rejects a
                    ' malformed id by throwing into the catch below.
                    _TEID = New Guid(pGUID).ToString
                Else
                    _TEID = Guid.NewGuid.ToString
                End If
                rowTE("TEID") = _TEID
                'HasLinkedFiles is an override column and is on every table for future use
                rowTE("HasLinkedFiles") = 0
                rowTE("EmployeeID") = _EmployeeID
                rowTE("ProjectID") = _ProjectID
                rowTE("ActivityID") = _ActivityID
                If _EvaluateApplyToBHoursOnly Then
                    rowTE("aHours") = _aHours
                Else
                    ' RedoHours rounds the hours to the MinimumTimeIncrement step before they are
                    ' stored.
                    rowTE("aHours") = BQWS_TimeEntry.GeneralTimeEntry.RedoHours(_aHours, _minTimeIncr)
                End If
                rowTE("TEHours") = BQWS_TimeEntry.GeneralTimeEntry.RedoHours(_TEHours, _minTimeIncr)
                ' The zero-hour check runs on the rounded value, so hours that round to zero are
                ' refused unless the FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY setting is nonzero. Split
                ' remainders skip this check.
                If rowTE("aHours") = 0 AndAlso pIsSplittedTime = False Then
                    If gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0") = 0 Then
                        _ReturnMessage = "Zero Hour Time Entry is not allowed."
                        Return False
                    End If
                End If

                If _TEDescription <> "" Then
                    rowTE("TEDescription") = _TEDescription
                End If
                rowTE("TEDate") = _TEDate
                rowTE("TEBill") = _TEBill
                rowTE("TEBillRate") = _TEBillRate
                If _TEBillStatus = "" Then
                    _TEBillStatus = "N"
                End If
                rowTE("TEBillStatus") = _TEBillStatus
                If _TEMemo <> "" Then
                    rowTE("TEMemo") = _TEMemo
                    ' Any nonzero value, including the unset 99, adds a ProjectJournal row of
                    ' JType 7 whose LinkID is the new entry's TEID. UpdateTimeEntry later uses
                    ' that link to find and replace the row.
                    If _ShowMemoOnJournal Then
                        Dim ls_JournalID As String
                        ls_JournalID = Guid.NewGuid.ToString
                        Dim lsSQL As String
                        lsSQL = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                        lsSQL &= "LinkID,LastUpdated) VALUES("
                        If _databaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                            lsSQL &= " {guid {" & ls_JournalID & "}},'"
                        Else
                            lsSQL &= " '{" & ls_JournalID & "}','"
                        End If
                        lsSQL &= SqlText(_ProjectID) & "',"
                        If _databaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                            ' Access date literals are wrapped in #, SQL Server ones in quotes.
                            ' MakeUSDATE supplies the text in both cases.
                            lsSQL &= "#" & MakeUSDATE(_TEDate) & "#,'"
                        Else
                            lsSQL &= "'" & MakeUSDATE(_TEDate) & "','"
                        End If
                        lsSQL &= SqlText(_EmployeeID) & "','"
                        lsSQL &= _TEMemo.Replace("'", "''") & "',-1,7,"
                        If _databaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                            lsSQL &= " {guid {" & rowTE("TEID").ToString & "}},"
                        Else
                            lsSQL &= " '{" & rowTE("TEID").ToString & "}',"
                        End If
                        If _databaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                            ' LastUpdated is stored in UTC, like CreatedOn and LastUpdated on the
                            ' time entry itself.
                            lsSQL &= "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# )"
                        Else
                            lsSQL &= "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' )"
                        End If
                        gf_ExecuteQuery(_Connection, lsSQL)
                    End If
                End If
                rowTE("TECostRate") = _TECostRate
                rowTE("TEXtraWork") = _TEXtraWork
                If _ProjectName <> "" Then
                    rowTE("ProjectName") = _ProjectName
                End If
                rowTE("TEOT") = _TEOT
                rowTE("TECompTime") = _TECompTime
                rowTE("TEMemoExists") = _TEMemoExists
                rowTE("TEFlag1") = _TEFlag1
                rowTE("TEFlag2") = _TEFlag2
                rowTE("TEFlag3") = _TEFlag3
                rowTE("TEPosted") = _TEPosted
                rowTE("TETax1") = _TETax1
                rowTE("TETax2") = _TETax2
                rowTE("TETax3") = _TETax3
                rowTE("TETaxFlag") = _TETaxFlag
                ' The employee's isSub value from the database replaces whatever the caller set.
                ' An empty result counts as 0.
                Dim ls_sql = "SELECT isSub FROM Employee WHERE EmployeeID='" & SqlText(Me.EmployeeID.ToString) & "';"
                Dim ls_isSub As String = gf_ExecuteQueryScalar(ls_sql, HttpContext.Current.Session("cnGlobal"))
                If ls_isSub <> "" Then
                    _isSub = ls_isSub
                Else
                    _isSub = 0
                End If
                rowTE("IsSub") = _isSub
                ' A slot of 0 means no time was given and is stored as null.
                rowTE("StartTime") = If(_StartTime = 0, DBNull.Value, CObj(_StartTime))
                rowTE("StopTime") = If(_StopTime = 0, DBNull.Value, CObj(_StopTime))
                If _ShowMemoOnInvoice <> 99 Then
                    rowTE("ShowMemoOnInvoice") = _ShowMemoOnInvoice
                End If
                If _ShowMemoOnJournal <> 99 Then
                    rowTE("ShowMemoOnJournal") = _ShowMemoOnJournal
                End If
                If _VendorBillID <> "" Then
                    ' VendorBillID is only written when present, converted to a Guid for the
                    ' column.
                    rowTE("VendorBillID") = New Guid(_VendorBillID)
                End If
                rowTE("Other1") = _Other1
                rowTE("Other2") = _Other2
                rowTE("Other3") = _Other3
                rowTE("Other4") = _Other4
                rowTE("Other5") = _Other5
                rowTE("Other6") = _Other6
                rowTE("CreatedOn") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                rowTE("WUD") = _WUD
                rowTE("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                If _ApprovedBy <> "" Then
                    rowTE("ApprovedBy") = _ApprovedBy
                End If

                rowTE("ApprovalStatus") = _ApprovalStatus
                ' Other1 to Other3 become null when empty; Other4 to Other6 keep empty strings on
                ' insert.
                If rowTE("Other1") = "" Then rowTE("Other1") = DBNull.Value
                If rowTE("Other2") = "" Then rowTE("Other2") = DBNull.Value
                If rowTE("Other3") = "" Then rowTE("Other3") = DBNull.Value
                If _TEClassification <> "" Then
                    rowTE("Classification") = _TEClassification
                Else
                    rowTE("Classification") = ""
                End If
                ' An empty account id or "12000" is written as null.
                If _TEIncomeAccountID <> "" AndAlso _TEIncomeAccountID <> "12000" Then
                    rowTE("IncomeAccountID") = _TEIncomeAccountID
                Else
                    rowTE("IncomeAccountID") = DBNull.Value
                End If
                If _TEExpenseAccountID <> "" AndAlso _TEExpenseAccountID <> "12000" Then
                    rowTE("ExpenseAccountID") = _TEExpenseAccountID
                Else
                    rowTE("ExpenseAccountID") = DBNull.Value
                End If
                If _ClassID <> "" Then
                    ' Guid.Parse throws on text that is not a GUID. The catch then reports the
                    ' error and the row is not saved.
                    rowTE("ClassID") = [Guid].Parse(_ClassID)
                Else
                    rowTE("ClassID") = DBNull.Value
                End If
                rowTE("HasLinkedFiles") = 0
                _dt_TE.Rows.Add(rowTE)
                ' Runs the INSERT generated by the command builder. A database error is caught
                ' below and turned into ErrorMessage.
                _da_TE.Update(_dt_TE)
                If String.IsNullOrEmpty(ReturnMessage) Then
                    _ReturnMessage = "Data saved successfully."
                End If

                ' A row saved as approved also gets a workflow record written under the current
                ' session user.
                If _ApprovalStatus = 2 Then
                    gf_WriteToWorkFlow(_TEID.ToString, 8, 2, CStr(HttpContext.Current.Session("gs_UserID")), _EmployeeID & "", "", "Billing and Payroll", Nothing, Nothing, "", -1)
                End If
                Call WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString(), "Time Entry", "New", _ProjectID)

                ' The session keeps the id of the last saved row, so with split entries it points
                ' at the final piece.
                HttpContext.Current.Session("TC1_AJAX_LinkFileGuid") = _TEID.ToString()
                Return True
            Catch ex As Exception
                ' A custom database message wins. Otherwise the raw message is JavaScript-encoded
                ' so it can be placed inside a script string.
                Dim CustomErrorMsg = gf_ExtractCustomExceptionMessage(ex)
                If CustomErrorMsg <> "" Then
                    _ErrorMessage = CustomErrorMsg
                Else
                    _ErrorMessage = HttpUtility.JavaScriptStringEncode(ex.Message.ToString)
                End If
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Overwrites the stored row with the current fields and returns True on success. It runs
        ''' the contract lock in edit mode and the assigned-hours stop, then refreshes rates,
        ''' approval, times and the journal link. Project totals are not posted from this method.
        ''' </summary>
        Public Function UpdateTimeEntry(ByVal PrevHrs As Double) As Boolean
            ' Edit mode makes LockAtContractAmount count this entry at its new amount minus its
            ' stored one.
            If LockAtContractAmount(PrevHrs, False) Then
                Return False
            End If
            Dim ls_Sql As String = "SELECT IsSub FROM Employee WHERE EmployeeID = '" & SqlText(_EmployeeID) & "';"
            Dim ls_isSub As String
            Try
                ls_isSub = gf_ExecuteQueryScalar(ls_Sql, _Connection)
                ' "-1" from the database sets _isSub to True, which VB stores in the Integer as
                ' -1.
                If ls_isSub = "-1" Then
                    _isSub = True
                Else
                    _isSub = 0
                End If
            Catch ex As Exception
                Call gp_ExceptionHandler(ex, False)
            End Try
            If _objEmpProjData Is Nothing Then
                _objEmpProjData = New BQWS_EmployeeProjectData.EmployeeProjectData(_Connection, _databaseType)
            End If
            If _calCompTimeOtime Is Nothing Then
                _calCompTimeOtime = New CalculateCompTimeOverTime(_Connection, _databaseType)
            End If

            _objEmpProjData.ActivityID = _ActivityID
            _objEmpProjData.EmployeeID = _EmployeeID
            _objEmpProjData.ProjectID = _ProjectID
            _objEmpProjData.TEELDate = _TEDate.ToString

            Dim Booked As Double = 0
            Dim fta As Double = _aHours
            Dim Radvised As Double = 0
            Dim StopHere As Boolean
            Dim strMsg As String = ""
            ' The assigned-hours check. Its results are read through Booked, Radvised and
            ' StopHere.
            gp_CheckControlHoursUnits(HttpContext.Current.Session, _ProjectID, _EmployeeID, _ActivityID, 0, Booked, Radvised, StopHere, _TEID, _TEDate.ToString)

            If StopHere Then

                Dim stopAtBudgetHours As String

                ' A block needs a positive assignment that Booked plus this entry's aHours
                ' exceeds, and StopatCtrlHrs = -1 on the project. Example: Radvised 40, Booked 38
                ' and aHours 4 give 40 - 42 = -2, and the message reports 2 hours over.
                If Radvised > 0 AndAlso (Radvised - (Booked + fta)) < 0 Then
                    stopAtBudgetHours = gf_ExecuteQueryScalar("SELECT StopatCtrlHrs FROM Project WHERE ProjectID = '" & SqlText(_ProjectID) & "';", _Connection)
                    If stopAtBudgetHours = "-1" Then
                        strMsg = "By recording this time you have exceeded the assigned " & Radvised.ToString & " hours "
                        strMsg &= "by " & Booked + fta - Radvised & " hours.\n"

                        strMsg += "The settings for this " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " prevent you from recording time beyond the "
                        strMsg &= "assigned hours. Please contact your supervisor."
                        _ReturnMessage = strMsg
                        Return False
                    End If
                End If

            End If

            'End of code for enforcing hourly control option in assignment
            If _databaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                ' Loads the stored row into _dt_TE and rebuilds the command builder, so Update
                ' below sends an UPDATE for that row.
                GetTEDataTableSchema("SELECT * FROM TimeEntry WHERE TEID = {guid {" & SqlText(TEID) & "}};")
            ElseIf _databaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                GetTEDataTableSchema("SELECT * FROM TimeEntry WHERE TEID = '{" & SqlText(TEID) & "}';")
            End If
            ' Marketing and Overhead projects force a billable entry to non-billable.
            If _TEBill = -1 Then
                Dim projectConType As String = ""
                If _ProjectTable IsNot Nothing AndAlso _ProjectTable.Rows.Count > 0 Then
                    projectConType = _ProjectTable.Rows(0)("ProjectConType")
                End If
                Select Case projectConType.ToUpper
                    Case "MARKETING", "OVERHEAD"
                        _TEBill = 0
                End Select
            End If
            ' With no stored row the method returns False, while ReturnMessage carries the success
            ' text.
            If _dt_TE IsNot Nothing AndAlso _dt_TE.Rows.Count <= 0 Then
                _ReturnMessage = "Data updated successfully."
                Return False
            End If
            Dim rowTE As DataRow = _dt_TE.Rows(0)
            rowTE.BeginEdit()
            ' Rates are fetched again only when the employee, project or activity differs from the
            ' stored row, or when the overtime flag changed. Batch edits keep their rates.
            If FromBatchChange = False Then
                If rowTE("EmployeeID") <> _EmployeeID Or rowTE("ProjectID") <> _ProjectID Or rowTE("ActivityID") <> _ActivityID Then
                    _objCorrectRates.ActivityTable = _ActivityTable
                    _objCorrectRates.EmployeeTable = _EmployeeTable
                    _objCorrectRates.ProjectTable = _ProjectTable
                    _objCorrectRates.IsOverTime = _TEOT
                    _objCorrectRates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
                    _objCorrectRates.GetRates(_TEBillRate, _TECostRate)

                ElseIf _TEOT <> rowTE("TEOT") Then
                    _objCorrectRates.ActivityTable = _ActivityTable
                    _objCorrectRates.EmployeeTable = _EmployeeTable
                    _objCorrectRates.ProjectTable = _ProjectTable
                    _objCorrectRates.IsOverTime = _TEOT
                    _objCorrectRates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
                    _objCorrectRates.GetRates(_TEBillRate, _TECostRate)
                    ' Fee-schedule taxes replace the entry's taxes only when at least one of them
                    ' is not -9999. Any that are -9999 become 0.
                    If _objCorrectRates.SFSTax1 <> -9999 Or _objCorrectRates.SFSTax2 <> -9999 Or _objCorrectRates.SFSTax3 <> -9999 Then
                        _TETax1 = IIf(_objCorrectRates.SFSTax1 = -9999, 0.0, _objCorrectRates.SFSTax1)
                        _TETax2 = IIf(_objCorrectRates.SFSTax2 = -9999, 0.0, _objCorrectRates.SFSTax2)
                        _TETax3 = IIf(_objCorrectRates.SFSTax3 = -9999, 0.0, _objCorrectRates.SFSTax3)

                    End If
                End If
            End If

            If _TEClassification <> "" Then
                rowTE("Classification") = _TEClassification
            Else
                rowTE("Classification") = ""
            End If
            If _TEIncomeAccountID <> "" AndAlso _TEIncomeAccountID <> "12000" Then

                rowTE("IncomeAccountID") = _TEIncomeAccountID
            Else
                rowTE("IncomeAccountID") = DBNull.Value
            End If
            If _TEExpenseAccountID <> "" AndAlso _TEExpenseAccountID <> "12000" Then

                rowTE("ExpenseAccountID") = _TEExpenseAccountID
            Else
                rowTE("ExpenseAccountID") = DBNull.Value
            End If

            If _ClassID <> "" Then
                rowTE("ClassID") = [Guid].Parse(_ClassID)

            Else
                rowTE("ClassID") = DBNull.Value
            End If

            rowTE("EmployeeID") = _EmployeeID
            rowTE("ProjectID") = _ProjectID
            rowTE("ActivityID") = _ActivityID
            If _EvaluateApplyToBHoursOnly Then
                rowTE("aHours") = _aHours
            Else
                rowTE("aHours") = BQWS_TimeEntry.GeneralTimeEntry.RedoHours(_aHours, _minTimeIncr)
            End If
            rowTE("TEHours") = BQWS_TimeEntry.GeneralTimeEntry.RedoHours(_TEHours, _minTimeIncr)
            If _TEDescription <> "" Then
                rowTE("TEDescription") = _TEDescription
            End If
            rowTE("TEDate") = _TEDate
            rowTE("TEBill") = _TEBill
            rowTE("TEBillRate") = _TEBillRate
            If _TEBillStatus = "" Then
                _TEBillStatus = "N"
            End If
            rowTE("TEBillStatus") = _TEBillStatus
            If _TEMemo.Length > 0 Then
                _TEMemoExists = -1
            Else
                _TEMemoExists = 0
            End If
            If _TEMemo <> "" Then
                rowTE("TEMemo") = _TEMemo
            Else
                rowTE("TEMemo") = DBNull.Value
            End If
            rowTE("TECostRate") = _TECostRate
            rowTE("TEXtraWork") = _TEXtraWork
            If _ProjectName <> "" Then
                rowTE("ProjectName") = _ProjectName
            End If
            rowTE("TEOT") = _TEOT
            rowTE("TECompTime") = _TECompTime
            rowTE("TEMemoExists") = _TEMemoExists
            rowTE("TEFlag1") = _TEFlag1
            rowTE("TEFlag2") = _TEFlag2
            rowTE("TEFlag3") = _TEFlag3
            ' 1234567890 in a tax field is saved as 0.
            If _TETax1 = 1234567890 Then
                rowTE("TETax1") = 0
            Else
                rowTE("TETax1") = _TETax1
            End If
            If _TETax2 = 1234567890 Then
                rowTE("TETax2") = 0
            Else
                rowTE("TETax2") = _TETax2
            End If
            If _TETax3 = 1234567890 Then
                rowTE("TETax3") = 0
            Else
                rowTE("TETax3") = _TETax3
            End If
            rowTE("TETaxFlag") = _TETaxFlag
            rowTE("IsSub") = _isSub
            ' IsApproved is the same field as _TEPosted. Any nonzero value is normalized to posted
            ' (-1) with status 2, and 0 clears both.
            If IsApproved = 0 Then
                _TEPosted = 0
                _ApprovalStatus = 0
            Else
                _TEPosted = -1
                _ApprovalStatus = 2
            End If
            ' Employee auto-approval keeps an approved entry posted; it does not approve an entry
            ' that is not already marked approved.
            If _EmployeeTable IsNot Nothing AndAlso _EmployeeTable.Rows.Count > 0 AndAlso Val(_EmployeeTable.Rows(0)("AutoApproveTime") & "") AndAlso IsApproved <> 0 Then
                _TEPosted = -1
            End If

            ' Without security setting 6 for time entry, an update cannot newly post an entry. A
            ' row that was already posted keeps the state set above.
            If gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 6) = False Then
                If rowTE("TEPosted") <> -1 Then _TEPosted = 0
            End If
            ' Editing one's own entry also needs security setting 21 for the entry to stay posted.
            If _EmployeeID.ToUpper = HttpContext.Current.Session("gs_UserID").ToString.ToUpper Then
                If gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 21) = False Then
                    _TEPosted = 0
                End If
            End If
            ' A posted entry stores its approver in upper case. Otherwise the approver is cleared,
            ' and because an empty ApprovedBy is not written below, the stored column keeps its
            ' old value.
            If _TEPosted = -1 Then
                _ApprovedBy = _ApprovedBy.ToUpper
                _ApprovalStatus = "2" 'Approved
            Else
                _ApprovedBy = String.Empty
            End If

            Dim tmpTimeVal As String = ""
            Try
                If _sstartTime.HasValue Then
                    ' The time is formatted with the invariant culture before slot conversion, so
                    ' the text layout does not depend on the server's locale. A failure is logged
                    ' and the column keeps its stored value.
                    tmpTimeVal = _sstartTime.Value.ToString("h:mm:ss tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)
                    _StartTime = BQWS_TimeEntry.GeneralTimeEntry.GetTimeSlotValue(tmpTimeVal, _minTimeIncr.ToString(), _SSTimeIncr)
                    rowTE("StartTime") = _StartTime
                End If

            Catch ex As Exception
                Call gp_ExceptionHandler(ex, False)

            End Try
            Try
                If _sstopTime.HasValue Then
                    tmpTimeVal = _sstopTime.Value.ToString("h:mm:ss tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)
                    _StopTime = BQWS_TimeEntry.GeneralTimeEntry.GetTimeSlotValue(tmpTimeVal, _minTimeIncr.ToString(), _SSTimeIncr)
                    rowTE("StopTime") = _StopTime
                End If
            Catch ex As Exception
                Call gp_ExceptionHandler(ex, False)
            End Try

            rowTE("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            ' These two are written unconditionally here and again below when they are set. An
            ' unset 99 is therefore stored as it is.
            rowTE("ShowMemoOnInvoice") = _ShowMemoOnInvoice
            rowTE("ShowMemoOnJournal") = _ShowMemoOnJournal


            rowTE("Other1") = _Other1
            rowTE("Other2") = _Other2
            rowTE("Other3") = _Other3
            rowTE("Other4") = _Other4
            rowTE("Other5") = _Other5
            rowTE("Other6") = _Other6
            ' Unlike the insert, all six Other fields are saved as null when empty.
            If rowTE("Other1") = "" Then rowTE("Other1") = DBNull.Value
            If rowTE("Other2") = "" Then rowTE("Other2") = DBNull.Value
            If rowTE("Other3") = "" Then rowTE("Other3") = DBNull.Value
            If rowTE("Other4") = "" Then rowTE("Other4") = DBNull.Value
            If rowTE("Other5") = "" Then rowTE("Other5") = DBNull.Value
            If rowTE("Other6") = "" Then rowTE("Other6") = DBNull.Value
            If _ApprovedBy <> "" Then
                rowTE("ApprovedBy") = _ApprovedBy
            End If
            rowTE("ApprovalStatus") = _ApprovalStatus
            rowTE("TEPosted") = _TEPosted
            If _TEOther1 <> String.Empty Then
                rowTE("TEOther1") = _TEOther1
            End If
            If _ShowMemoOnInvoice <> 99 Then
                rowTE("ShowMemoOnInvoice") = _ShowMemoOnInvoice
            End If
            If _ShowMemoOnJournal <> 99 Then
                rowTE("ShowMemoOnJournal") = _ShowMemoOnJournal
            End If
            If _VendorBillID <> "" Then
                rowTE("VendorBillID") = New Guid(_VendorBillID)
            End If
            Dim sql As String = ""
            Dim ls_jourID As String = ""
            ' Any journal row linked to this entry is deleted first, and its JournalID is
            ' remembered so the reinserted row keeps the same id.
            If _TEID.Trim <> "" Then
                sql = "SELECT JournalID FROM ProjectJournal WHERE JType = 7 AND LinkID= '" & SqlText(_TEID) & "';"
                ls_jourID = gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))
                sql = "DELETE FROM ProjectJournal WHERE JType = 7 AND LinkID= '" & SqlText(_TEID) & "';"
                gf_ExecuteQuery(_Connection, sql)
            End If

            ' A journal row is written back only when a memo exists and ShowMemoOnJournal is
            ' nonzero, so clearing the memo leaves the entry with no journal row.
            If Not _TEMemoExists = 0 And Not _ShowMemoOnJournal = 0 Then
                If ls_jourID = "" Then
                    ls_jourID = Guid.NewGuid.ToString
                End If
                sql = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                sql &= "LinkID,LastUpdated) VALUES ("
                If _databaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                    sql &= " {guid {" & SqlText(ls_jourID) & "}},'"
                Else
                    sql &= " '{" & SqlText(ls_jourID) & "}','"
                End If
                sql &= SqlText(_ProjectID) & "',"
                If _databaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                    sql &= "'" & MakeUSDATE(_TEDate) & "','"
                Else
                    sql &= "#" & MakeUSDATE(_TEDate) & "#,'"
                End If
                sql &= SqlText(_EmployeeID) & "','"
                sql &= _TEMemo.Replace("'", "''") & "',-1,7,'"
                sql &= SqlText(_TEID) & "',"
                If _databaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                    sql &= "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' )"
                Else
                    sql &= "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# )"
                End If
                gf_ExecuteQuery(_Connection, sql)
            End If
            rowTE("WUD") = Me.WUD
            ' An empty TransactionID is stored as null.
            If TransactionID = "" Then
                rowTE("TransactionID") = DBNull.Value
            Else
                rowTE("TransactionID") = TransactionID
            End If
            rowTE.EndEdit()
            'successful update

            Try
                ' A custom database message returns False at once. Any other failure waits one
                ' second and retries once; a second failure propagates out of this method.
                _da_TE.Update(_dt_TE)
            Catch ex As Exception
                Dim ErrMsg = gf_ExtractCustomExceptionMessage(ex)
                If ErrMsg <> "" Then
                    _ErrorMessage = ErrMsg
                    Return False
                End If
                Threading.Thread.Sleep(1000)
                _da_TE.Update(_dt_TE)
            End Try

            Call WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString(), "Time Entry", "Modify", _ProjectID)
            _ReturnMessage = "Data updated successfully."
            Return True
        End Function

        Public Function InsertTimeEntry(Optional ByVal pCallingPage As String = "") As Boolean
            Dim Booked As Double
            Dim fta As Double
            Dim Radvised As Double
            Dim lv_TEHours As Double = _TEHours
            Dim lv_aHours As Double = _aHours
            Dim pGUID As String = ""
            _InsertedGUIDArray = ""
            Dim ls_Sql As String = "SELECT IsSub FROM Employee WHERE EmployeeID = '" & SqlText(_EmployeeID) & "';"
            Dim ls_isSub As String

            Try
                ' Errors from this lookup are swallowed; _isSub then keeps its previous value.
                ls_isSub = gf_ExecuteQueryScalar(ls_Sql, _Connection)
                If ls_isSub = "-1" Then
                    _isSub = True
                Else
                    _isSub = 0
                End If
            Catch ex As Exception

            End Try
            ' A nonzero PreventTEEL on the project blocks the insert before any other work is
            ' done.
            If _ProjectTable IsNot Nothing AndAlso IsDBNull(_ProjectTable.Rows(0)("PreventTEEL")) = False AndAlso _ProjectTable.Rows(0)("PreventTEEL") <> 0 Then
                _ReturnMessage = "Prevent TimeEntry/ExpenseEntry rule has been set for this project. TimeEntry will not be saved."
                Return False
            End If

            If _TEMemo.Length > 0 Then
                _TEMemoExists = -1
            Else
                ' With no memo given, the activity's AC_Memo is used, and a null AC_Memo counts as
                ' empty.
                If _ActivityTable IsNot Nothing Then
                    _TEMemo = IIf(_ActivityTable.Rows(0)("AC_Memo") Is DBNull.Value, "", _ActivityTable.Rows(0)("AC_Memo").ToString)
                    If _TEMemo.Length > 0 Then
                        _TEMemoExists = -1
                    End If
                End If
            End If
            Dim tmpTimeVal As String = ""
            ' Start and stop slots are taken only from times that have values. A missing time
            ' leaves the slot at its current value, 0 on a fresh object, which SaveRecord stores
            ' as null.
            If _sstartTime.HasValue Then
                tmpTimeVal = _sstartTime.Value.ToString("h:mm:ss tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)
                _StartTime = BQWS_TimeEntry.GeneralTimeEntry.GetTimeSlotValue(tmpTimeVal, _minTimeIncr.ToString(), _SSTimeIncr)
            End If

            If _sstopTime.HasValue Then
                tmpTimeVal = _sstopTime.Value.ToString("h:mm:ss tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)
                _StopTime = BQWS_TimeEntry.GeneralTimeEntry.GetTimeSlotValue(tmpTimeVal, _minTimeIncr.ToString(), _SSTimeIncr)
            End If

            ' A tax of 0 takes the activity's rate when that rate is neither empty nor "0". A tax
            ' of 1234567890 becomes 0 without looking at the activity, and any other value is
            ' kept.
            If _TETax1 = 0 Then
                If _ActivityTable IsNot Nothing Then
                    If _ActivityTable.Rows(0)("Tax1_Rate").ToString <> "" And _ActivityTable.Rows(0)("Tax1_Rate").ToString <> "0" Then
                        _TETax1 = _ActivityTable.Rows(0)("Tax1_Rate")
                    End If
                End If
            ElseIf _TETax1 = 1234567890 Then
                _TETax1 = 0
            End If
            If _TETax2 = 0 Then
                If _ActivityTable IsNot Nothing Then
                    If _ActivityTable.Rows(0)("Tax2_Rate").ToString <> "" And _ActivityTable.Rows(0)("Tax2_Rate").ToString <> "0" Then
                        _TETax2 = _ActivityTable.Rows(0)("Tax2_Rate")
                    End If
                End If
            ElseIf _TETax2 = 1234567890 Then
                _TETax2 = 0
            End If
            If _TETax3 = 0 Then
                If _ActivityTable IsNot Nothing Then
                    If _ActivityTable.Rows(0)("Tax3_Rate").ToString <> "" And _ActivityTable.Rows(0)("Tax3_Rate").ToString <> "0" Then
                        _TETax3 = _ActivityTable.Rows(0)("Tax3_Rate")
                    End If
                End If
            ElseIf _TETax3 = 1234567890 Then
                _TETax3 = 0
            End If

            If _ProjectTable IsNot Nothing Then
                ' NoTax = -1 on the project zeroes all taxes and the tax flag, unless UpdateTaxes
                ' is set. Otherwise the flag is cleared only when no tax is left.
                If _ProjectTable.Rows(0)("NoTax") = -1 Then
                    If _UpdateTaxes = False Then
                        _TETaxFlag = 0
                        _TETax1 = 0
                        _TETax2 = 0
                        _TETax3 = 0
                    End If
                Else
                    If _TETax1 = 0 And _TETax2 = 0 And _TETax3 = 0 Then
                        _TETaxFlag = 0
                    End If
                End If
            Else
                If _TETax1 = 0 And _TETax2 = 0 And _TETax3 = 0 Then
                    _TETaxFlag = 0
                End If
            End If

            ' An unapproved entry becomes approved when the project's AutoApproveTE is -1. An
            ' entry already marked approved is normalized to posted with status 2.
            If IsApproved = 0 Then
                If _ProjectTable IsNot Nothing Then
                    If _ProjectTable.Rows(0)("AutoApproveTE") = -1 Then
                        _TEPosted = -1
                        IsApproved = -1
                        _ApprovalStatus = 2
                    Else
                        _TEPosted = 0
                        IsApproved = 0
                        _ApprovalStatus = 0
                    End If
                Else
                    _TEPosted = 0
                    IsApproved = 0
                    _ApprovalStatus = 0
                End If
            Else
                _TEPosted = -1
                IsApproved = -1
                _ApprovalStatus = 2
            End If
            If _EmployeeTable IsNot Nothing AndAlso _EmployeeTable.Rows.Count > 0 AndAlso Val(_EmployeeTable.Rows(0)("AutoApproveTime") & "") Then
                _TEPosted = -1
            End If

            ' Without security setting 6 for time entry, the new entry is not posted, whatever was
            ' set above.
            If gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 6) = False Then
                _TEPosted = 0
            End If
            ' Entering one's own time also needs security setting 21 for the entry to be posted.
            If _EmployeeID.ToUpper = HttpContext.Current.Session("gs_UserID").ToString.ToUpper Then
                If gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 21) = False Then
                    _TEPosted = 0
                End If
            End If
            If _TEPosted = -1 Then
                _ApprovedBy = _ApprovedBy.ToUpper
                _ApprovalStatus = "2"
            Else
                _ApprovedBy = String.Empty
            End If
            ' This runs after the permission checks. Project or employee auto-approval therefore
            ' sets the entry back to posted and records the current session user as approver, even
            ' when those checks had cleared it.
            If (_ProjectTable IsNot Nothing AndAlso Val(_ProjectTable.Rows(0)("AutoApproveTE") & "")) Or (_EmployeeTable IsNot Nothing AndAlso Val(_EmployeeTable.Rows(0)("AutoApproveTime") & "")) Then
                _TEPosted = -1
                _ApprovedBy = HttpContext.Current.Session("gs_UserID").ToString.ToUpper
                _ApprovalStatus = "2"
            End If
            ' With no description given, the activity's ActivityDescription is used, or "" without
            ' an activity table.
            If _TEDescription.Length <= 0 Then _TEDescription = CStr(If(_ActivityTable IsNot Nothing, _ActivityTable.Rows(0)("ActivityDescription"), ""))
            If _TEBill = -1 Then
                Dim projectConType As String = CStr(If(_ProjectTable IsNot Nothing, _ProjectTable.Rows(0)("ProjectConType"), ""))
                Select Case projectConType.ToUpper
                    Case "MARKETING", "OVERHEAD"
                        _TEBill = 0
                End Select
            End If
            ' The rates object reads the same employee, project and activity rows and the overtime
            ' flag before GetRates computes rates.
            _objCorrectRates.ActivityTable = _ActivityTable
            _objCorrectRates.EmployeeTable = _EmployeeTable
            _objCorrectRates.ProjectTable = _ProjectTable
            _objCorrectRates.IsOverTime = _TEOT
            _objCorrectRates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL

            _objCorrectRates.GetRates()
            If pCallingPage.ToUpper = "STC" OrElse pCallingPage.ToUpper = "TODO" Then
                _TEBillRate = _objCorrectRates.BillRate
                _TECostRate = _objCorrectRates.CostRate
            Else
                If _TEBillRate = _objCorrectRates.BillRate Then
                    _TEBillRate = _objCorrectRates.BillRate
                End If
                If _TECostRate = _objCorrectRates.CostRate Then
                    _TECostRate = _objCorrectRates.CostRate
                End If
            End If

            ' Fee-schedule taxes win over the activity taxes, as in UpdateTimeEntry. A -9999 tax
            ' becomes 0 when at least one is set.
            If _objCorrectRates.SFSTax1 <> -9999 Or _objCorrectRates.SFSTax2 <> -9999 Or _objCorrectRates.SFSTax3 <> -9999 Then
                _TETax1 = IIf(_objCorrectRates.SFSTax1 = -9999, 0.0, _objCorrectRates.SFSTax1)
                _TETax2 = IIf(_objCorrectRates.SFSTax2 = -9999, 0.0, _objCorrectRates.SFSTax2)
                _TETax3 = IIf(_objCorrectRates.SFSTax3 = -9999, 0.0, _objCorrectRates.SFSTax3)
            End If
            ' A block replaces LockAtContractAmount's own message with a generic over-budget one.
            ' Non-blocking warnings it set stay in ReturnMessage.
            If LockAtContractAmount(, True) Then
                _ReturnMessage = "Settings for this project prevents Time Entries when over-budget."
                Return False
            End If
            Dim ProjID As String
            ProjID = CStr(If(_ProjectTable IsNot Nothing, _ProjectTable.Rows(0)("ProjectID"), ""))
            ' When the project has a fee schedule with a minimum other than "" or "0", both hour
            ' values are replaced by that minimum.
            If _objCorrectRates.gf_GetCorrectFSID(ProjID) <> "" Then
                'get miminimum time from fee schedule detail where actid is same as what has been entered
                If _objCorrectRates.FeeSchedMinHrs <> "" And _objCorrectRates.FeeSchedMinHrs <> "0" Then
                    _aHours = CDbl(_objCorrectRates.FeeSchedMinHrs)
                    _TEHours = _aHours
                End If
            End If

            ' Zero aHours are refused unless the FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY setting is
            ' nonzero.
            If _aHours = 0 And gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0") = 0 Then
                _ReturnMessage = "Zero Hour Time Entry is not allowed."
                Return False
            End If

            ' The session's AllowNegTE flag controls whether either hour value may be negative.
            If HttpContext.Current.Session("AllowNegTE") = False And (_aHours < 0 Or _TEHours < 0) Then
                _ReturnMessage = "Negative Time Entry is not allowed."
                Return False
            End If
            ' A still-empty memo takes the memo found by the rates object.
            If _TEMemo = "" Then
                _TEMemo = _objCorrectRates.Memo
            End If
            If _objEmpProjData Is Nothing Then
                _objEmpProjData = New BQWS_EmployeeProjectData.EmployeeProjectData(_Connection, _databaseType)
            End If
            If _calCompTimeOtime Is Nothing Then
                _calCompTimeOtime = New CalculateCompTimeOverTime(_Connection, _databaseType)
            End If

            _objEmpProjData.ActivityID = _ActivityID
            _objEmpProjData.EmployeeID = _EmployeeID
            _objEmpProjData.ProjectID = _ProjectID
            _objEmpProjData.TEELDate = _TEDate.ToString

            Booked = 0
            fta = _aHours
            Radvised = 0
            Dim StopHere As Boolean
            Dim strMsg As String = ""
            ' Same assigned-hours check as UpdateTimeEntry, with aHours as the hours to add. This
            ' message breaks its line with <br> for HTML.
            gp_CheckControlHoursUnits(HttpContext.Current.Session, _ProjectID, _EmployeeID, _ActivityID, 0, Booked, Radvised, StopHere, _TEID, _TEDate.ToString)

            If StopHere Then

                Dim stopAtBudgetHours As String

                If Radvised > 0 AndAlso (Radvised - (Booked + fta)) < 0 Then
                    stopAtBudgetHours = gf_ExecuteQueryScalar("SELECT StopatCtrlHrs FROM Project WHERE ProjectID = '" & SqlText(_ProjectID) & "';", _Connection)
                    If stopAtBudgetHours = "-1" Then
                        strMsg = "By recording this time you have exceeded the assigned " & Radvised.ToString & " hours "
                        strMsg &= "by " & Booked + fta - Radvised & " hours.<br>"

                        strMsg += "The settings for this " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " prevent you from recording time beyond the "
                        strMsg &= "assigned hours. Please contact your supervisor."
                        _ReturnMessage = strMsg
                        Return False
                    End If
                End If

            End If

            'End of code for enforcing hourly control option in assignment
            _calCompTimeOtime.ActivityCode = _ActivityID
            _calCompTimeOtime.EmployeeDataTable = _EmployeeTable
            _calCompTimeOtime.aHours = _aHours
            _calCompTimeOtime.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
            _calCompTimeOtime.TimeEntryDate = _TEDate
            _calCompTimeOtime.FirstDayOfWeek = _FirstDayOfWeek
            ' The calculator receives the hours, date and week start. Afterwards aHours is the
            ' regular portion and ExtraHours, when positive, is the overtime or comp-time portion.
            _calCompTimeOtime.CalculateOverTimeCompTime()
            _IsSplited = _calCompTimeOtime.IsSplited
            _aHours = _calCompTimeOtime.aHours
            ' For a split entry TEHours is capped to the regular hours. Example: 10 entered with 8
            ' standard gives TEHours 8 here, and the 2 remaining are saved later.
            If _TEHours > _aHours And _IsSplited = True Then
                _TEHours = _aHours
            End If
            'TEXtraWork false
            'Update the contof 'actual' time recorded by the employee with the time entered for billable
            If _TEXtraWork = 0 AndAlso Not _IsSplited AndAlso UpdateProjectTable(_TEHours) And _TEHours <> 0 Then
                pGUID = Guid.NewGuid.ToString
                If _InsertedGUIDArray = "" Then
                    _InsertedGUIDArray = pGUID
                Else
                    _InsertedGUIDArray = _InsertedGUIDArray & "," & pGUID
                End If

                If Not SaveRecord(pGUID) Then Return False
                ' The hours that did not fit are saved as a second, non-billable row. Example: 5 h
                ' entered with room for 3 gives TEHours 5 - 3 = 2, and aHours, already capped to 3
                ' by UpdateProjectTable, also becomes 2.
                If _ExtraHours > 0 Then
                    _TEHours = lv_TEHours - _TEHours
                    _aHours = lv_aHours - _aHours
                    _TEBill = 0
                    pGUID = Guid.NewGuid.ToString
                    If _InsertedGUIDArray = "" Then
                        _InsertedGUIDArray = pGUID
                    Else
                        _InsertedGUIDArray = _InsertedGUIDArray & "," & pGUID
                    End If
                    If Not SaveRecord(pGUID, True) Then Return False
                    _ReturnMessage = "You have exceeded the contract amount. " + HttpContext.Current.Session("gs_MyProductName") + " will adjust the hours to fit within the contract and if applicable a Non-Billable time entry will be added for the remaining time. " & _ReturnMessage
                End If
                Return True
            End If
            ' UpdateProjectTable raised this flag because StopatLimit refused the entry; nothing
            ' was saved or posted.
            If _IsContractAmountExceeding Then
                _IsContractAmountExceeding = False
                Me._ReturnMessage = "You have exceeded the contract amount. "
                Return False
            End If
            ' Overtime or comp-time split: the regular hours are saved first at non-overtime
            ' rates, then the extra hours as a second row with the overtime or comp flags.
            If _calCompTimeOtime.ExtraHours > 0 Then
                'FIRSTLY SAVE ALL THE REGULAR HOURS  AND THEN THE REMAINING OTHOURS AND CTHOURS
                Dim OldStopTime As Double
                If _calCompTimeOtime.aHours > 0 Then
                    OldStopTime = _StopTime
                    _objCorrectRates.IsOverTime = False
                    _objCorrectRates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
                    _objCorrectRates.GetRates(_TEBillRate, _TECostRate)
                    pGUID = Guid.NewGuid.ToString
                    If _InsertedGUIDArray = "" Then
                        _InsertedGUIDArray = pGUID
                    Else
                        _InsertedGUIDArray = _InsertedGUIDArray & "," & pGUID
                    End If
                    Try
                        If _sstartTime.HasValue Then
                            ' The first piece ends at the start time plus its regular hours. The
                            ' second piece then starts there and keeps the original stop slot.
                            _StopTime = BQWS_TimeEntry.GeneralTimeEntry.GetTimeSlotValue(_sstartTime.Value.AddHours(_aHours).ToLongTimeString, _minTimeIncr.ToString(), _SSTimeIncr)
                        End If
                    Catch ex As Exception
                        gp_ExceptionHandler(ex, False)
                    End Try

                    ' Split pieces skip UpdateProjectTable above, so each saved piece is posted as
                    ' it is (no contract fit), the amounts DeleteTimeEntry takes off again.
                    If SaveRecord(pGUID) Then UpdateProjectTable(_TEHours, True)
                    _StartTime = _StopTime
                    _StopTime = OldStopTime
                End If
                'preserve the hours entered by the user for split time entries.

                _TEHours = lv_TEHours - _TEHours


                ' _aHours still holds the regular hours here, so the message shows the standard
                ' that was exceeded, for example 8.
                If _calCompTimeOtime.IsOTEntry AndAlso _aHours > 0 Then
                    strMsg = "By recording this time you " _
                                           & "have exceeded the Daily Standard hours" _
                                           & "(" & _aHours & "). A portion or all of " _
                                           & "this time entry qualifies for Overtime. " _
                                           & "Websuite will automatically make " _
                                           & "that adjustment by splitting this " & "Time Entry."
                    _ReturnMessage = strMsg

                ElseIf _calCompTimeOtime.IsCompTimeEntry AndAlso _aHours > 0 Then

                    strMsg = "By recording this time you have exceeded " _
                           & "the Standard Comp. Time hours" _
                           & "(" & _aHours & "). Therefore a portion " _
                           & "or all of this time entry qualifies " _
                           & "for Compensation Time. Websuite will automatically " _
                           & "make that adjustment by splitting this Time Entry."
                    _ReturnMessage = strMsg
                End If
                ' The second piece's aHours are the calculator's extra hours. Its rates are reset
                ' to 0 and looked up again as overtime rates.
                _aHours = _calCompTimeOtime.ExtraHours()
                _TEOT = _calCompTimeOtime.IsOTEntry
                _TECompTime = _calCompTimeOtime.IsCompTimeEntry
                _TEBillRate = 0

                _TECostRate = 0
                _objCorrectRates.IsOverTime = _TEOT
                _objCorrectRates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
                _objCorrectRates.GetRates(_TEBillRate, _TECostRate)
                pGUID = Guid.NewGuid.ToString
                If _InsertedGUIDArray = "" Then
                    _InsertedGUIDArray = pGUID
                Else
                    _InsertedGUIDArray = _InsertedGUIDArray & "," & pGUID
                End If
                If Not SaveRecord(pGUID) Then Return False
                ' The overtime or comp piece is posted to the project totals as it is, with no
                ' contract fit.
                UpdateProjectTable(_TEHours, True)
                Return True
            Else
                ' if the aHours of employee hours already is OT then save all the time
                If _TEOT = 0 Then
                    _TEOT = _calCompTimeOtime.IsOTEntry
                    If _TEOT Then
                        _TEBillRate = 0
                        _TECostRate = 0
                    End If
                End If
                _TECompTime = _calCompTimeOtime.IsCompTimeEntry
                _objCorrectRates.IsOverTime = _TEOT
                _objCorrectRates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
                _objCorrectRates.GetRates()
                If pCallingPage.ToUpper = "STC" Then
                    _TEBillRate = _objCorrectRates.BillRate
                    _TECostRate = _objCorrectRates.CostRate
                Else
                    If _TEBillRate = _objCorrectRates.BillRate Then
                        _TEBillRate = _objCorrectRates.BillRate
                    End If
                    If _TECostRate = _objCorrectRates.CostRate Then
                        _TECostRate = _objCorrectRates.CostRate
                    End If
                End If

                ' Restores the entered TEHours, which UpdateProjectTable may have replaced with
                ' the fitted hours. A fee-schedule minimum then sets them equal to aHours.
                _TEHours = lv_TEHours
                pGUID = Guid.NewGuid.ToString
                If _InsertedGUIDArray = "" Then
                    _InsertedGUIDArray = pGUID
                Else
                    _InsertedGUIDArray = _InsertedGUIDArray & "," & pGUID
                End If
                _TEHours = lv_TEHours
                If _objCorrectRates.FeeSchedMinHrs <> "" And _objCorrectRates.FeeSchedMinHrs <> "0" Then
                    _TEHours = _aHours
                End If

                'SaveTime
                If Not SaveRecord(pGUID) Then Return False
                ' Extra work (and a split entry) skipped UpdateProjectTable above: it is posted
                ' once saved, as it is.
                If _TEXtraWork <> 0 OrElse _IsSplited Then UpdateProjectTable(_TEHours, True)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Reverses the entry's amounts on the project, using the stored hours and rates that
        ''' GetTimeEntryDetails loads, and then deletes the row. A missing entry exits with the
        ''' "does not exist" message and nothing is changed. After the call, TEHours holds the
        ''' negated hours written back by UpdateProjectTable.
        ''' </summary>
        Public Sub DeleteTimeEntry(ByVal TEID As Object)
            If Not GetTimeEntryDetails(CStr(TEID)) Then
                Exit Sub
            End If
            ' Negative hours with isDelete set move the project totals down by the entry's cost
            ' and, for billable entries, its taxed bill amount.
            UpdateProjectTable(-_TEHours, True, _TEBillRate, _TECostRate)
            Dim sql As String = ""
            If _databaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                sql = "DELETE FROM TimeEntry WHERE TEID={guid {" & SqlText(TEID) & "}};"
            ElseIf _databaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                sql = "DELETE FROM TimeEntry WHERE TEID='{" & SqlText(TEID) & "}'"
            End If
            ' One retry after a one-second wait. A second failure propagates after the project
            ' totals have already been reduced.
            Try
                gf_ExecuteQuery(_Connection, sql)
            Catch ex As Exception
                Threading.Thread.Sleep(1000)
                gf_ExecuteQuery(_Connection, sql)
            End Try
            Call WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString(), "Time Entry", "Delete", _ProjectID)
            _ReturnMessage = "Data deleted successfully."
        End Sub

        ''' <summary>
        ''' Same as the overload above, but deletes the entry named by the TEID property.
        ''' </summary>
        Public Sub DeleteTimeEntry()
            If Not GetTimeEntryDetails(Me.TEID) Then
                Exit Sub
            End If
            UpdateProjectTable(-_TEHours, True, _TEBillRate, _TECostRate)
            Dim sql As String = ""

            If _databaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                sql = "DELETE FROM TimeEntry WHERE TEID={guid {" & SqlText(_TEID) & "}};"
            ElseIf _databaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                sql = "DELETE FROM TimeEntry WHERE TEID='{" & SqlText(_TEID) & "}'"
            End If
            Try
                gf_ExecuteQuery(_Connection, sql)
            Catch ex As Exception
                Threading.Thread.Sleep(1000)
                gf_ExecuteQuery(_Connection, sql)
            End Try
            Call WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString(), "Time Entry", "Delete", _ProjectID)
            _ReturnMessage = "Data deleted successfully."
        End Sub

        ''' <summary>
        ''' Loads one stored entry into the fields, using the given TEID or, when it is empty, the
        ''' TEID property. It returns False with a message when no row matches. The TEID field
        ''' itself is not changed by the load.
        ''' </summary>
        Public Function GetTimeEntryDetails(Optional ByVal TEID As String = "") As Boolean

            If TEID = "" Then
                If _databaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                    _da_TE = New OleDbDataAdapter("SELECT * FROM TimeEntry WHERE TEID='{" & SqlText(_TEID) & "}';", _Connection)
                Else
                    _da_TE = New OleDbDataAdapter("SELECT * FROM TimeEntry WHERE TEID={guid {" & SqlText(_TEID) & "}};", _Connection)
                End If

            Else
                If _databaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                    _da_TE = New OleDbDataAdapter("SELECT * FROM TimeEntry WHERE TEID='{" & SqlText(TEID) & "}';", _Connection)
                Else
                    _da_TE = New OleDbDataAdapter("SELECT * FROM TimeEntry WHERE TEID={guid {" & SqlText(TEID) & "}};", _Connection)
                End If

            End If
            Dim row As DataRow
            Dim TE As New DataTable
            ' Constraints are off so that filling the named table cannot fail on key or null rules
            ' in the DataSet.
            _ds_TE.EnforceConstraints = False
            Try
                ' One retry after a one-second wait. The table is cleared at the end of a
                ' successful load, so the next load starts from an empty table.
                _da_TE.Fill(_ds_TE, "TimeEntryDetails")
            Catch ex As Exception
                Threading.Thread.Sleep(1000)
                _da_TE.Fill(_ds_TE, "TimeEntryDetails")
            End Try
            TE = _ds_TE.Tables("TimeEntryDetails")

            If TE.Rows.Count <= 0 Then
                _ReturnMessage = "This Time Entry does not exist."
                Return False
            End If
            row = TE.Rows(0)
            _EmployeeID = row("EmployeeID") & ""
            _ProjectID = row("ProjectID") & ""
            _ActivityID = row("ActivityID") & ""
            If IsDBNull(row("TEHours")) = False Then
                _TEHours = row("TEHours")
            Else
                _TEHours = 0
            End If
            If IsDBNull(row("aHours")) = False Then
                _aHours = row("aHours")
            Else
                _aHours = 0
            End If
            _TEDescription = row("TEDescription") & ""
            ' TEDate is read without a null check, so a null date throws out of this method.
            _TEDate = row("TEDate")
            If IsDBNull(row("TEBill")) = False Then
                _TEBill = row("TEBill")
            Else
                ' A null TEBill loads as billable (-1), matching the field's initial value.
                _TEBill = -1
            End If
            If IsDBNull(row("TEBillRate")) = False Then
                _TEBillRate = row("TEBillRate")
            Else
                _TEBillRate = 0
            End If
            _TEBillStatus = IIf(IsDBNull(row("TEBillStatus")), "", row("TEBillStatus"))

            ' The stored memo is converted by CRTF2Text before it reaches the Memo field.
            _TEMemo = IIf(IsDBNull(row("TEMemo")) = False, CRTF2Text(row("TEMemo") & ""), "")

            If IsDBNull(row("TECostRate")) = False Then
                _TECostRate = row("TECostRate")
            Else
                _TECostRate = 0
            End If
            If IsDBNull(row("TEXtraWork")) = False Then
                _TEXtraWork = row("TEXtraWork")
            Else
                _TEXtraWork = 0
            End If
            _ProjectName = row("ProjectName") & ""
            If IsDBNull(row("TEOT")) = False Then
                _TEOT = row("TEOT")
            Else
                _TEOT = 0
            End If
            If IsDBNull(row("TECompTime")) = False Then
                _TECompTime = row("TECompTime")
            Else
                _TECompTime = 0
            End If
            If IsDBNull(row("TEMemoExists")) = False Then
                _TEMemoExists = row("TEMemoExists")
            Else
                _TEMemoExists = 0
            End If
            If IsDBNull(row("TEFlag1")) = False Then
                _TEFlag1 = row("TEFlag1")
            Else
                _TEFlag1 = 0
            End If
            If IsDBNull(row("TEFlag2")) = False Then
                _TEFlag2 = row("TEFlag2")
            Else
                _TEFlag2 = 0
            End If
            If IsDBNull(row("TEFlag3")) = False Then
                _TEFlag3 = row("TEFlag3")
            Else
                _TEFlag3 = 0
            End If
            If IsDBNull(row("TEPosted")) = False Then
                _TEPosted = row("TEPosted")
            Else
                _TEPosted = 0
            End If
            If IsDBNull(row("TETax1")) = False Then
                _TETax1 = row("TETax1")
            Else
                _TETax1 = 0
            End If
            If IsDBNull(row("TETax2")) = False Then
                _TETax2 = row("TETax2")
            Else
                _TETax2 = 0
            End If
            If IsDBNull(row("TETax3")) = False Then
                _TETax3 = row("TETax3")
            Else
                _TETax3 = 0
            End If
            If IsDBNull(row("TETaxFlag")) = False Then
                _TETaxFlag = row("TETaxFlag")
            Else
                ' A null tax flag loads as 0, unlike the field's initial -1.
                _TETaxFlag = 0
            End If
            If IsDBNull(row("IsSub")) = False Then
                _isSub = row("IsSub")
            Else
                _isSub = 0
            End If

            If IsDBNull(row("TransactionID")) = False Then
                _TransactionID = row("TransactionID").ToString
            End If

            _Other1 = row("Other1") & ""
            _Other2 = row("Other2") & ""
            _Other3 = row("Other3") & ""
            _Other4 = row("Other4") & ""
            _Other5 = row("Other5") & ""
            _Other6 = row("Other6") & ""
            If IsDBNull(row("CreatedOn")) = False Then
                _CreatedOn = row("CreatedOn")
            Else
                _CreatedOn = Nothing
            End If
            Try
                If IsDBNull(row("StartTime")) = False Then
                    ' Stored slot values are converted back to times. A failed conversion leaves
                    ' the time as Nothing, and an update then keeps the stored slot.
                    _sstartTime = _GeneralTEFunction.ConvertToTimeFormat(row("StartTime"))
                Else
                    _sstartTime = Nothing
                End If
            Catch ex As Exception
                _sstartTime = Nothing
                Call gp_ExceptionHandler(ex, False)
            End Try
            Try
                If IsDBNull(row("StopTime")) = False Then
                    _sstopTime = _GeneralTEFunction.ConvertToTimeFormat(row("StopTime"))
                Else
                    _sstopTime = Nothing
                End If
            Catch ex As Exception
                _sstopTime = Nothing
                Call gp_ExceptionHandler(ex, False)
            End Try
            ' A null approver loads as the string "0".
            _ApprovedBy = CStr(IIf(IsDBNull(row("ApprovedBy")) = False, row("ApprovedBy"), "0"))
            If IsDBNull(row("ApprovalStatus")) = False Then
                _ApprovalStatus = row("ApprovalStatus")
            Else
                _ApprovalStatus = 0

            End If
            Try
                ' TEOther1 is read only when the loaded table has that column.
                If _ds_TE.Tables("TimeEntryDetails").Columns.Contains("TEOther1") Then
                    _TEOther1 = row("TEOther1") & ""
                End If
            Catch ex As Exception
                _TEOther1 = String.Empty
            End Try
            If IsDBNull(row("ShowMemoOnInvoice")) = False Then
                _ShowMemoOnInvoice = row("ShowMemoOnInvoice")
            Else
                ' A null ShowMemoOnInvoice loads as shown (-1), while a null ShowMemoOnJournal
                ' loads as not shown (0).
                _ShowMemoOnInvoice = -1
            End If

            If IsDBNull(row("ShowMemoOnJournal")) = False Then
                _ShowMemoOnJournal = row("ShowMemoOnJournal")
            Else
                _ShowMemoOnJournal = 0
            End If
            If IsDBNull(row("Classification")) = False Then
                TEClassification = row("Classification")
            Else
                TEClassification = ""
            End If

            If IsDBNull(row("IncomeAccountID")) = False Then
                TEIncomeAccountID = row("IncomeAccountID")
            Else
                TEIncomeAccountID = ""
            End If
            If IsDBNull(row("ExpenseAccountID")) = False Then
                TEExpenseAccountID = row("ExpenseAccountID")
            Else
                TEExpenseAccountID = ""
            End If
            ' ToString turns a null ClassID into an empty string, which is never DBNull, so this
            ' test passes and ClassID becomes "".
            If IsDBNull(row("ClassID").ToString) = False Then
                ClassID = row("ClassID").ToString
            Else
                ClassID = ""
            End If
            ' Both branches go through the ClassName setter, which ignores the value and looks the
            ' name up from the ClassID set just above.
            If _ClassName <> String.Empty Then
                ClassName = row("ClassID").ToString
            Else
                ClassName = ""
            End If


            If IsDBNull(row("TransactionID")) = False Then
                TransactionID = row("TransactionID").ToString
            Else
                TransactionID = ""
            End If
            If _ds_TE.Tables("TimeEntryDetails") IsNot Nothing Then _ds_TE.Tables("TimeEntryDetails").Clear()
            Return True
        End Function

        ''' <summary>
        ''' Applies an entry's hours to the project's stored cost and billing totals. When needed,
        ''' it first fits billable hours into the contract amount that is left. lv_Time is negative
        ''' to reverse an entry on delete, and pBillRate and pCostRate then carry the stored rates.
        ''' InsertTimeEntry also passes isDelete to post an extra-work entry or a split piece as it
        ''' is, with no contract fit and no over-budget refusal.
        ''' </summary>
        Private Function UpdateProjectTable(ByVal lv_Time As Double, Optional ByVal isDelete As Boolean = False, Optional ByVal pBillRate As Double = 0.0, Optional ByVal pCostRate As Double = 0.0) As Boolean
            ' The act* variables hold text copies of the project totals. actLaborAmt, actExpAmt
            ' and actSrvAmt carry the cost columns, while actLaborCost, actExpCost and actSrvCost
            ' carry the billing columns, whatever their names suggest.
            Dim ActExp As String = "0.0"
            Dim Row() As DataRow
            Dim conType As String = String.Empty
            Dim ExpTotal As String = String.Empty
            Dim projSql As String = String.Empty
            Dim ProjConAmt As String = "0.0"
            Dim ActAmt As String = "0.0"
            Dim rawCost As Double = 0
            Dim cost As Double = 0
            Dim actLaborAmt As String = "0.0"
            Dim actExpAmt As String = "0.0"
            Dim actSrvAmt As String = "0.0"
            Dim actTotalAmt As String = "0.0"
            Dim actLaborCost As String = "0.0"
            Dim actExpCost As String = "0.0"
            Dim actSrvCost As String = "0.0"
            Dim costDelta As Double = 0
            Dim billDelta As Double = 0
            Dim amtSpent As Double = 0
            Dim amtSpentExp As Double = 0
            Dim curEntryAmt As Double = 0

            Dim ds As New DataSet
            Dim da As OleDbDataAdapter
            Dim cb As OleDbCommandBuilder
            ' Only the columns this method reads or writes are selected, so the command builder's
            ' UPDATE touches just these project columns.
            projSql = "SELECT ProjectID,SkipTEEVal,ProjectConAmt,ProjectConType,calc_TotLaborCostWOExtra,calc_TotLaborCostExtra,calc_TotalLaborCostAmt,ProjectCost,calc_TotalLaborBillAmtWOExtra,calc_TotalExtraLaborBillAmt,calc_TotalAmtBillable,calc_TotNonReimbExpCost,calc_TotalExpCostAmt,calc_TotalExpBillAmt,calc_TotalLaborBillAmt, StopatLimit, ExpPartofContract FROM PROJECT WHERE ProjectID = '" & SqlText(_ProjectID) & "';"
            da = New OleDbDataAdapter(projSql, _Connection)
            cb = New OleDbCommandBuilder(da)
            ds.EnforceConstraints = False
            Try
                ' The project row is loaded with one retry after a one-second wait. Rows(0) below
                ' assumes the project exists.
                da.Fill(ds, "Proj")
            Catch ex As Exception
                Threading.Thread.Sleep(1000)
                da.Fill(ds, "Proj")
            End Try
            conType = ds.Tables("Proj").Rows(0)("ProjectConType")
            ' Totals are posted only for contract types outside this list. For Hourly, Marketing,
            ' Overhead, Recurring and cost-plus types nothing is written, and the method only sets
            ' the hour fields at the end and returns False.
            If UCase(conType) <> "HOURLY" And UCase(conType) <> "MARKETING" And UCase(conType) <> "OVERHEAD" And UCase(conType) <> "RECURRING" And UCase(conType) <> "RECURRING + EXPENSE" And UCase(conType) <> "COST + PERCENTAGE" And UCase(conType) <> "COST + FIXED FEE" And UCase(conType) <> "RECURRING + HOURLY" Then
                'find the project in our project datatable
                Row = ds.Tables("Proj").Select("ProjectID = '" & SqlText(_ProjectID) & "'")
                'see if we find the project
                If Row.Length > 0 Then
                    cost = 0
                    ' Each null total is read as "0" so that the CDbl conversions below succeed.
                    ProjConAmt = ds.Tables("Proj").Rows(0)("ProjectConAmt") & ""
                    If ProjConAmt = "" Then
                        ProjConAmt = "0"
                    End If
                    actLaborAmt = ds.Tables("Proj").Rows(0)("calc_TotLaborCostWOExtra") & ""
                    If actLaborAmt = "" Then
                        actLaborAmt = "0"
                    End If
                    actExpAmt = ds.Tables("Proj").Rows(0)("calc_TotLaborCostExtra") & ""
                    If actExpAmt = "" Then
                        actExpAmt = "0"
                    End If

                    actSrvAmt = ds.Tables("Proj").Rows(0)("calc_TotalLaborCostAmt") & ""
                    If actSrvAmt = "" Then
                        actSrvAmt = "0"
                    End If

                    ActAmt = ds.Tables("Proj").Rows(0)("ProjectCost") & ""
                    If ActAmt = "" Then
                        ActAmt = "0"
                    End If

                    actLaborCost = ds.Tables("Proj").Rows(0)("calc_TotalLaborBillAmtWOExtra") & ""
                    If actLaborCost = "" Then
                        actLaborCost = "0"
                    End If

                    actExpCost = ds.Tables("Proj").Rows(0)("calc_TotalExtraLaborBillAmt") & ""
                    If actExpCost = "" Then
                        actExpCost = "0"
                    End If

                    actSrvCost = ds.Tables("Proj").Rows(0)("calc_TotalLaborBillAmt") & ""
                    If actSrvCost = "" Then
                        actSrvCost = "0"
                    End If
                    actTotalAmt = ds.Tables("Proj").Rows(0)("calc_TotalAmtBillable") & ""
                    If actTotalAmt = "" Then
                        actTotalAmt = "0"
                    End If
                    ActExp = ds.Tables("Proj").Rows(0)("calc_TotNonReimbExpCost") & ""
                    If ActExp = "" Then
                        ActExp = "0"
                    End If
                    rawCost = CDbl(ProjConAmt) - (CDbl(actLaborCost) + CDbl(ActExp))
                    If isDelete = False Then
                        ' For a save, amtSpent starts as the project's sum of aHours × bill rate
                        ' and is then passed to gp_ContractAmountSpent before serving as the
                        ' amount already spent. A delete starts from 0.
                        Dim sql As String = "SELECT SUM(Ahours*TEBillRate) FROM TimeEntry WHERE ProjectID ='" & SqlText(_ProjectID.Trim()) & "'"
                        amtSpent = gf_ExecuteQueryScalar(sql, _Connection, "Double")
                        If IsDBNull(amtSpent) = False Then
                            amtSpent = CDbl(amtSpent)
                        Else
                            amtSpent = 0
                        End If

                    Else
                        amtSpent = 0
                    End If
                    curEntryAmt = ff_ContractAmountSpentByCurrentEntry((ds.Tables("Proj").Rows(0)("ExpPartofContract")))

                    Call gp_ContractAmountSpent(ds.Tables("Proj").Rows(0)("ProjectID"), _EvaluateTEBillableOnly, ds.Tables("Proj").Rows(0)("ExpPartofContract"), amtSpent, amtSpentExp)

                    ' With StopatLimit set, a save whose new total (spent, plus this entry, minus
                    ' its stored amount) exceeds the contract is refused. The flag raised here is
                    ' read by InsertTimeEntry, and no totals are posted.
                    If isDelete = False And ProjConAmt < (amtSpent + ff_ContractAmountSpentByCurrentEntry(ds.Tables("Proj").Rows(0)("ExpPartofContract")) - fp_OriginalAmount(ds.Tables("Proj").Rows(0)("ProjectID"), _EvaluateTEBillableOnly, _TEID)) And ds.Tables("Proj").Rows(0)("StopatLimit") = True Then
                        Me._ReturnMessage = " Settings for this Project  prevent time entries when over-budget"
                        Me._IsContractAmountExceeding = True
                        Return False
                    End If
                    ' Contract fit, for new billable ordinary work on projects that do not skip TE
                    ' validation. The entry's untaxed bill amount is compared with the contract
                    ' amount left.
                    If isDelete = False And _TEXtraWork = 0 And _TEBill = -1 And ds.Tables("Proj").Rows(0)("SkipTEEVal") = False Then
                        rawCost = ProjConAmt - amtSpent
                        billDelta = lv_Time * _TEBillRate
                        If billDelta > rawCost And rawCost > 0 Then
                            'convert back to time and round it to the correct amount
                            billDelta = rawCost / ((_TEBillRate) * (1 + ((_TETax1 + _TETax2 + _TETax3) / 100)))
                            ' If less than one time increment fits, the whole entry is made
                            ' non-billable instead of being split.
                            If billDelta < _minTimeIncr Then
                                _TEBill = 0
                            Else
                                billDelta = System.Math.Round(billDelta, 2)

                                cost = lv_Time - billDelta
                                'account for the incrementation Change
                                cost = BQWS_TimeEntry.GeneralTimeEntry.RedoHours(cost, _minTimeIncr)
                                ' The billable hours are what is left after the rounded overflow,
                                ' so the two parts still add up to the entered hours.
                                billDelta = lv_Time - cost
                                lv_Time = billDelta
                            End If
                        ElseIf rawCost <= 0 Then
                            _TEBill = 0
                        End If
                    Else
                        billDelta = 0
                    End If

                    ' A fitted split posts twice. Pass 0 adds the billable hours' cost and taxed
                    ' bill amount; pass 1 adds only the overflow's cost, because that part becomes
                    ' the non-billable row. The project row is updated after each pass.
                    If cost > 0 And _TEBill = -1 Then
                        For cnt As Short = 0 To 1
                            Select Case cnt
                                Case 0
                                    billDelta = lv_Time * _TEBillRate * (1 + ((_TETax1 + _TETax2 + _TETax3) / 100))
                                    costDelta = lv_Time * _TECostRate
                                    actLaborAmt = CDbl(actLaborAmt) + costDelta
                                    actLaborCost = CDbl(actLaborCost) + billDelta
                                Case 1
                                    billDelta = cost * _TEBillRate * (1 + ((_TETax1 + _TETax2 + _TETax3) / 100))
                                    costDelta = cost * _TECostRate
                                    actLaborAmt = CDbl(actLaborAmt) + costDelta
                            End Select
                            ' Derived totals: the labor cost total is the ordinary plus extra
                            ' labor cost, and ProjectCost adds the expense cost on top. Example:
                            ' 300 + 50 labor and 100 expenses give 350 and 450.
                            actSrvAmt = CDbl(actLaborAmt) + CDbl(actExpAmt)

                            ExpTotal = Row(0)("calc_TotalExpCostAmt") & ""
                            If ExpTotal = "" Then
                                ExpTotal = "0"
                            End If
                            ActAmt = CDbl(actSrvAmt) + CDbl(ExpTotal)

                            actSrvCost = CDbl(actLaborCost) + CDbl(actExpCost)

                            ExpTotal = Row(0)("calc_TotalExpBillAmt") & ""
                            If ExpTotal = "" Then
                                ExpTotal = "0"
                            End If
                            actTotalAmt = CDbl(actSrvCost) + CDbl(ExpTotal)

                            Row(0).BeginEdit()
                            Row(0)("calc_TotLaborCostWOExtra") = CDec(actLaborAmt)
                            Row(0)("ProjectCost") = CDec(ActAmt)
                            Row(0)("calc_TotLaborCostExtra") = CDec(actExpAmt)
                            Row(0)("calc_TotalLaborCostAmt") = CDec(actSrvAmt)
                            Row(0)("calc_TotalLaborBillAmtWOExtra") = CDec(actLaborCost)
                            Row(0)("calc_TotalExtraLaborBillAmt") = CDec(actExpCost)
                            Row(0)("calc_TotalLaborBillAmt") = CDec(actSrvCost)
                            Row(0)("calc_TotalAmtBillable") = CDec(actTotalAmt)
                            Row(0).EndEdit()
                            Try
                                da.Update(ds.Tables("Proj"))
                            Catch ex As Exception
                                Threading.Thread.Sleep(1000)
                                da.Update(ds.Tables("Proj"))
                            End Try
                        Next
                    Else
                        ' The bill amount includes the three tax percentages. Example: 2 h at 100
                        ' with 10% total tax gives 220; the cost amount is hours × cost rate with
                        ' no tax.
                        billDelta = lv_Time * _TEBillRate * (1 + ((_TETax1 + _TETax2 + _TETax3) / 100))
                        costDelta = lv_Time * _TECostRate
                        ' 0 - TEBill maps billable (-1) to 1, which adds both cost and bill, and
                        ' non-billable (0) to 0, which adds cost only. TEXtraWork = True holds for
                        ' -1 and sends the amounts to the extra-labor columns.
                        Select Case 0 - _TEBill
                            Case 1
                                If _TEXtraWork = True Then
                                    actExpAmt = CDbl(actExpAmt) + costDelta
                                    actExpCost = CDbl(actExpCost) + billDelta
                                Else
                                    actLaborAmt = CDbl(actLaborAmt) + costDelta
                                    actLaborCost = CDbl(actLaborCost) + billDelta
                                End If
                            Case 0
                                If _TEXtraWork = True Then
                                    actExpAmt = CDbl(actExpAmt) + costDelta
                                Else
                                    actLaborAmt = CDbl(actLaborAmt) + costDelta
                                End If
                        End Select
                        Try
                            ' On delete the deltas are recomputed from the rates passed in; the
                            ' totals have already been moved above using the loaded rates.
                            If isDelete = True Then
                                costDelta = lv_Time * pCostRate
                                If _TEBill = -1 Then
                                    billDelta = lv_Time * pBillRate * (1 + ((_TETax1 + _TETax2 + _TETax3) / 100))
                                Else
                                    billDelta = 0
                                End If
                            End If
                        Catch ex As Exception
                            Call gp_ExceptionHandler(ex, False)
                        End Try

                        actSrvAmt = CDbl(actLaborAmt) + CDbl(actExpAmt)
                        ExpTotal = Row(0)("calc_TotalExpCostAmt") & ""
                        If ExpTotal = "" Then
                            ExpTotal = "0"
                        End If
                        ActAmt = CDbl(actSrvAmt) + CDbl(ExpTotal)

                        actSrvCost = CDbl(actLaborCost) + CDbl(actExpCost)

                        ExpTotal = Row(0)("calc_TotalExpBillAmt") & ""
                        If ExpTotal = "" Then
                            ExpTotal = "0"
                        End If
                        actTotalAmt = CDbl(actSrvCost) + CDbl(ExpTotal)

                        ' The derived totals are written back together so the project row stays
                        ' internally consistent, with one retry on update.
                        Row(0).BeginEdit()
                        Row(0)("calc_TotLaborCostWOExtra") = CDec(actLaborAmt)
                        Row(0)("ProjectCost") = CDec(ActAmt)
                        Row(0)("calc_TotLaborCostExtra") = CDec(actExpAmt)
                        Row(0)("calc_TotalLaborCostAmt") = CDec(actSrvAmt)
                        Row(0)("calc_TotalLaborBillAmtWOExtra") = CDec(actLaborCost)
                        Row(0)("calc_TotalExtraLaborBillAmt") = CDec(actExpCost)
                        Row(0)("calc_TotalLaborBillAmt") = CDec(actSrvCost)
                        Row(0)("calc_TotalAmtBillable") = CDec(actTotalAmt)

                        Row(0).EndEdit()
                        Try
                            da.Update(ds.Tables("Proj"))
                        Catch ex As Exception
                            Threading.Thread.Sleep(1000)
                            da.Update(ds.Tables("Proj"))
                        End Try
                    End If
                End If
            End If
            ' Tells the caller what was fitted: TEHours becomes the billable hours, ExtraHours the
            ' overflow, and aHours is capped to the fitted hours when there is overflow.
            _TEHours = lv_Time
            _ExtraHours = cost
            If aHours > lv_Time AndAlso _ExtraHours <> 0 Then
                aHours = lv_Time
            End If
            ' True means the hours were cut to fit the contract. InsertTimeEntry then saves the
            ' overflow as a separate row.
            If cost > 0 Then
                Return True
            End If
            Return False

        End Function

        ''' <summary>
        ''' Copies the tax rates of the first fee-schedule detail row for the project into Tax1 to
        ''' Tax3 and returns True if such a row exists. A null rate becomes "", whose conversion to
        ''' Double throws. The catch swallows it, the method returns False, and any taxes set before
        ''' the failure stay set.
        ''' </summary>
        Public Function AssignTaxesFromSFS() As Boolean
            Dim rdr As IDataReader = Nothing
            Dim ls_sql As String = ""
            Try
                ls_sql = "SELECT Tax1_Rate, Tax2_Rate, Tax3_Rate FROM FeeScheduleDetail INNER JOIN PROJECT ON Project.FSID=FeeScheduleDetail.FSID WHERE ProjectID='" & SqlText(ProjectID) & "';"

                rdr = gf_ExecuteReader(ls_sql, _Connection)
                If rdr.Read Then
                    Tax1 = rdr("Tax1_Rate") & ""
                    Tax2 = rdr("Tax2_Rate") & ""
                    Tax3 = rdr("Tax3_Rate") & ""
                    Return True
                End If
            Catch ex As Exception
            Finally
                ' The reader is closed in Finally, so the early Return True also releases it.
                gp_CloseReader(rdr)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Doubles single quotes so the value can sit inside a quoted SQL literal. A Nothing value
        ''' becomes an empty string through the &amp; "" concatenation.
        ''' </summary>
        Private Shared Function SqlText(ByVal value As Object) As String
            Return CStr(value & "").Replace("'", "''")
        End Function

    End Class
End Namespace
