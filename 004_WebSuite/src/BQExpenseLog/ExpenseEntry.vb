Imports System.Data
Imports System.Data.OleDb
Imports System.Web

Namespace BQExpenseLog
    ''' <summary>
    ''' Holds one expense log entry (a row of ExpenseLog), the expense-side twin of
    ''' BQWS_TimeEntry.TimeEntry. Set the tables and properties, then call InsertExpenseLog or
    ''' UpdateExpenseEntry, or load an entry with GetExpenseEntryDetails; read the outcome from
    ''' ReturnMessage and ErrorMessage. Flags use -1 for true and 0 for false. The event log and
    ''' workflow steps read HttpContext.Current.Session, so saving only works inside a web request.
    ''' </summary>
    Public Class ExpenseEntry
        Inherits BQConnection

        ''' <summary>
        ''' The one connection behind every query in the class. ff_Execute and ff_RowValues open it
        ''' when it is closed, and nothing here closes it, so the caller owns its lifetime. Fill in
        ''' GetExpenseEntryDetails opens and closes it on its own when it is closed.
        ''' </summary>
        Private _Connection As OleDbConnection = Nothing
        ''' <summary>
        ''' Insert replaces this with a fresh GUID and a load sets it to the stored ID.
        ''' UpdateExpenseEntry and DeleteExpenseEntry key their WHERE clause on it.
        ''' </summary>
        Private _ELID As String = String.Empty
        Private _EmployeeID As String = String.Empty
        Private _ProjectID As String = String.Empty
        Private _ExpenseID As String = String.Empty
        ''' <summary>
        ''' A load fills this with ToShortDateString text, which has no # marks. ff_Date accepts
        ''' both that form and the page literals.
        ''' </summary>
        Private _ELDate As String = String.Empty
        Private _DatePaid As String = String.Empty
        Private _ProjectTable As DataTable = Nothing
        Private _EmployeeTable As DataTable = Nothing
        Private _ExpenseTable As DataTable = Nothing
        ''' <summary>99 means not set, and the column keeps its default; the getters report 99 as True.</summary>
        Private _ShowMemoOnInvoice As Integer = 99
        Private _ShowMemoOnJournal As Integer = 99
        ''' <summary>
        ''' A percentage. It has no public setter, so only ExpenseTable and GetExpenseEntryDetails
        ''' change it.
        ''' </summary>
        Private _ELMarkup As Double = 0.0
        ''' <summary>
        ''' ff_RowValues recomputes this on every save, so a loaded value lasts only until the next
        ''' insert or update.
        ''' </summary>
        Private _ELChgAmt As Double = 0.0
        ''' <summary>
        ''' Holds the exception text, encoded with JavaScriptStringEncode so a page can put it
        ''' inside a script string.
        ''' </summary>
        Private _ErrorMessage As String = String.Empty
        ''' <summary>
        ''' Only InsertExpenseLog clears both messages first. The other methods just overwrite one
        ''' of them.
        ''' </summary>
        Private _ReturnMessage As String = String.Empty

        ''' <summary>True for an entry not yet saved; the pages set it before the save.</summary>
        Public _ELNewEntry As Boolean = False
        ''' <summary>True when the page records units (unit mode), False for one amount.</summary>
        Public _SELUnitMode As Boolean = False

        ''' <summary>
        ''' A Nothing connection hands the base an empty string. The queries in this class still use
        ''' _Connection directly, so they need a real connection.
        ''' </summary>
        Public Sub New(ByVal Connection As OleDbConnection, ByVal DatabaseType As DataBaseType)
            MyBase.New(DatabaseType, If(Connection Is Nothing, String.Empty, Connection.ConnectionString))
            _Connection = Connection
        End Sub

        Public Property ELID() As String
            Get
                Return _ELID
            End Get
            Set(ByVal value As String)
                _ELID = value
            End Set
        End Property

        ''' <summary>Setting a table with rows also sets ProjectID from its first row; an empty table is ignored.</summary>
        Public Property ProjectTable() As DataTable
            Get
                Return _ProjectTable
            End Get
            Set(ByVal value As DataTable)
                ' A Nothing or empty table leaves both the old table and ProjectID as they were.
                ' So wherever _ProjectTable is not Nothing, Rows(0) exists, and InsertExpenseLog
                ' relies on that.
                If value IsNot Nothing AndAlso value.Rows.Count > 0 Then
                    _ProjectTable = value
                    ' Appending "" turns a DBNull cell into an empty string instead of throwing.
                    _ProjectID = _ProjectTable.Rows(0)("ProjectID") & ""
                End If
            End Set
        End Property

        Public Property EmployeeTable() As DataTable
            Get
                Return _EmployeeTable
            End Get
            Set(ByVal value As DataTable)
                ' Same rule as ProjectTable: only a table with rows replaces the current one and
                ' EmployeeID.
                If value IsNot Nothing AndAlso value.Rows.Count > 0 Then
                    _EmployeeTable = value
                    _EmployeeID = _EmployeeTable.Rows(0)("EmployeeID") & ""
                End If
            End Set
        End Property

        ''' <summary>Also takes the expense ID and markup from the first row.</summary>
        Public Property ExpenseTable() As DataTable
            Get
                Return _ExpenseTable
            End Get
            Set(ByVal value As DataTable)
                ' Only a table with rows replaces the item, so a later Rows(0) read of Exp_Memo or
                ' PurchaseTaxRate always has a row.
                If value IsNot Nothing AndAlso value.Rows.Count > 0 Then
                    _ExpenseTable = value
                    _ExpenseID = _ExpenseTable.Rows(0)("ExpID") & ""
                    ' Val gives 0 for an empty or non-numeric cell, so a missing markup means 0%.
                    _ELMarkup = Val(_ExpenseTable.Rows(0)("ExpMarkup") & "")
                End If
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

        Public Property ExpenseID() As String
            Get
                Return _ExpenseID
            End Get
            Set(ByVal value As String)
                _ExpenseID = value
            End Set
        End Property

        ''' <summary>The pages give dates as Access literals ("#1/2/2026#"); the marks are dropped on save.</summary>
        Public Property ELDate() As String
            Get
                Return _ELDate
            End Get
            Set(ByVal value As String)
                _ELDate = value
            End Set
        End Property

        Public Property DatePaid() As String
            Get
                Return _DatePaid
            End Get
            Set(ByVal value As String)
                _DatePaid = value
            End Set
        End Property

        Public Property Description() As String = String.Empty
        Public Property Memo() As String = String.Empty
        ''' <summary>
        ''' The default of 1 makes an amount entry charge ELCost once.
        ''' </summary>
        Public Property Units() As Double = 1.0
        Public Property ELCost() As Double = 0.0
        ''' <summary>
        ''' Defaults to -1, so a new entry is billable unless the options text or the page says
        ''' otherwise.
        ''' </summary>
        Public Property Billable() As Integer = -1
        Public Property Reimbursable() As Integer = 0
        Public Property ELPaid() As Integer = 0
        Public Property ELXtra() As Integer = 0
        ''' <summary>"N" not billed; the pages treat "P" and "L" as billed.</summary>
        Public Property ELBilled() As String = String.Empty
        ''' <summary>
        ''' On save, a True value forces ApprovalStatus to 2 and writes ELPosted as -1.
        ''' </summary>
        Public Property ELPosted() As Boolean = False
        ''' <summary>0 open, 1 and 3 submitted states, 2 approved.</summary>
        Public Property ApprovalStatus() As Integer = 0
        Public Property ApprovedBy() As String = String.Empty
        Public Property TransactionID() As String = String.Empty
        Public Property Tax1() As Double = 0.0
        Public Property Tax2() As Double = 0.0
        Public Property Tax3() As Double = 0.0
        ''' <summary>The cost includes purchase tax at PurchaseTaxRate.</summary>
        Public Property PurchaseTaxFlag() As Boolean = False
        Public Property PurchaseTaxRate() As Double = 0.0
        Public Property Flag1() As Integer = 0
        Public Property Flag2() As Integer = 0
        Public Property Flag3() As Integer = 0
        Public Property ClassID() As String = String.Empty
        Public Property Classification() As String = String.Empty
        Public Property ELIncomeAccountID() As String = String.Empty
        Public Property ELExpenseAccountID() As String = String.Empty
        Public Property Other1() As String = String.Empty
        Public Property Other2() As String = String.Empty
        Public Property Other3() As String = String.Empty
        Public Property Other4() As String = String.Empty
        Public Property Other5() As String = String.Empty
        Public Property Other6() As String = String.Empty
        Public Property EvaluateTEBillableOnly() As Boolean = False
        ''' <summary>The IDs saved by the last InsertExpenseLog.</summary>
        Public Property InsertedGUIDArray() As String = String.Empty

        Public Property ShowMemoOnInvoice() As Boolean
            Get
                Return _ShowMemoOnInvoice <> 0
            End Get
            Set(ByVal value As Boolean)
                ' Setting either value replaces the 99 marker, so the column is then written out
                ' instead of left NULL.
                _ShowMemoOnInvoice = If(value, -1, 0)
            End Set
        End Property

        Public Property ShowMemoOnJournal() As Boolean
            Get
                Return _ShowMemoOnJournal <> 0
            End Get
            Set(ByVal value As Boolean)
                _ShowMemoOnJournal = If(value, -1, 0)
            End Set
        End Property

        ''' <summary>The charge amount of the last save or load.</summary>
        Public ReadOnly Property ELChargrAmt() As Double
            Get
                Return _ELChgAmt
            End Get
        End Property

        Public ReadOnly Property ErrorMessage() As String
            Get
                Return _ErrorMessage
            End Get
        End Property

        Public ReadOnly Property ReturnMessage() As String
            Get
                Return _ReturnMessage
            End Get
        End Property

        ''' <summary>
        ''' Saves a new entry. pELMoreOptions is the row's "more options" text as the simple expense
        ''' grid carries it: Reimbursable|ELPaid|ELXtra|ApprovalStatus|ELBillable|ELBilled|tax flag|
        ''' tax rate; "" keeps the properties as set.
        ''' </summary>
        Public Function InsertExpenseLog(Optional ByVal pELMoreOptions As String = "") As Boolean
            ff_ResetMessages()
            ' The check runs only when a project table is set, and a NULL PreventTEEL counts as
            ' not set. It comes before the options text is parsed, so a blocked save changes no
            ' property.
            If _ProjectTable IsNot Nothing AndAlso Not IsDBNull(_ProjectTable.Rows(0)("PreventTEEL")) AndAlso _ProjectTable.Rows(0)("PreventTEEL") <> 0 Then
                _ReturnMessage = "Prevent TimeEntry/ExpenseEntry rule has been set for this project. Expense entry will not be saved."
                Return False
            End If

            ' For example, "-1|0|0|2|-1|P|-1|7.5" sets Reimbursable -1, ELPaid 0, ELXtra 0,
            ' ApprovalStatus 2, Billable -1, ELBilled "P", PurchaseTaxFlag True and
            ' PurchaseTaxRate 7.5. A missing or blank field in the first five slots or the tax
            ' flag overwrites the property with 0. ELBilled and the rate keep their current values
            ' when their field is blank.
            If pELMoreOptions <> "" Then
                Dim ls_Options() As String = pELMoreOptions.Split("|"c)
                Reimbursable = ff_Option(ls_Options, 0)
                ELPaid = ff_Option(ls_Options, 1)
                ELXtra = ff_Option(ls_Options, 2)
                ApprovalStatus = ff_Option(ls_Options, 3)
                Billable = ff_Option(ls_Options, 4)
                If ls_Options.Length > 5 AndAlso ls_Options(5) <> "" Then ELBilled = ls_Options(5)
                PurchaseTaxFlag = ff_Option(ls_Options, 6) <> 0
                If ls_Options.Length > 7 AndAlso IsNumeric(ls_Options(7)) Then PurchaseTaxRate = CDbl(ls_Options(7))
            End If
            ' An empty memo takes the expense item's memo.
            If Memo = "" AndAlso _ExpenseTable IsNot Nothing Then Memo = _ExpenseTable.Rows(0)("Exp_Memo") & ""
            ' A cost that includes purchase tax takes the item's rate when none is given.
            If Not PurchaseTaxFlag Then
                ' A zero rate keeps the purchase-tax divisor in ff_RowValues at exactly 1.
                PurchaseTaxRate = 0
            ElseIf PurchaseTaxRate = 0 AndAlso _ExpenseTable IsNot Nothing Then
                PurchaseTaxRate = Val(_ExpenseTable.Rows(0)("PurchaseTaxRate") & "")
            End If
            ' A blank billed state is stored as "N", not billed.
            If ELBilled = "" Then ELBilled = "N"

            Try
                ' The new ID is assigned before the INSERT runs. If the insert fails, _ELID still
                ' holds an ID that has no row.
                _ELID = Guid.NewGuid.ToString
                ' OleDb binds the ? markers by position, so the list from ff_RowValues(True) must
                ' follow this column order exactly. HasLinkedFiles is the only column given as a
                ' literal 0.
                ff_Execute("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELUnits, ELCost, ELMarkup, ELChgAmt, " & _
                           "ELDescription, ELMemo, ELMemoFlag, ELBillable, ELBilled, ELPosted, ELPaid, DatePaid, ELxtra, Reimbursable, " & _
                           "ApprovalStatus, ApprovedBy, ELTax1, ELTax2, ELTax3, PurchaseTaxRate, ELFlag1, ELFlag2, ELFlag3, " & _
                           "ShowMemoOnInvoice, ShowMemoOnJournal, ClassID, Classification, IncomeAccountID, ExpenseAccountID, " & _
                           "Other1, Other2, Other3, Other4, Other5, Other6, isSub, HasLinkedFiles, CreatedOn, LastUpdated) " & _
                           "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, 0, ?, ?)", _
                           ff_RowValues(True))
                ' Holds the single new ID; ff_ResetMessages cleared it at the start of this call.
                InsertedGUIDArray = _ELID
                _ReturnMessage = "Data saved successfully."
                ' Because ff_RowValues forces status 2 for a posted entry, a posted entry also
                ' reaches this workflow call.
                If ApprovalStatus = 2 Then
                    gf_WriteToWorkFlow(_ELID, 7, 2, CStr(HttpContext.Current.Session("gs_UserID")), _EmployeeID, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                End If
                ' This runs inside the Try after the row is written. If it throws, the row stays
                ' saved but the function returns False and sets ErrorMessage.
                WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString(), "Expense Entry", "New", _ProjectID)
                Return True
            Catch ex As Exception
                ' Encoded so the page can embed the message in a JavaScript string.
                _ErrorMessage = HttpUtility.JavaScriptStringEncode(ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>Rewrites the entry loaded by ELID with the current values.</summary>
        Public Function UpdateExpenseEntry() As Boolean
            Try
                ' Unlike the insert, this applies no project rule, options text or item memo
                ' default.
                If ELBilled = "" Then ELBilled = "N"
                ' With pNew False the list has no leading ELID and no CreatedOn, and ends with
                ' LastUpdated. ELID is appended last to match the WHERE marker.
                Dim lo_Values As List(Of Object) = ff_RowValues(False)
                lo_Values.Add(_ELID)
                ' An ELID with no row matches nothing. The UPDATE then affects zero rows and the
                ' method still reports success.
                ff_Execute("UPDATE ExpenseLog SET EmployeeID = ?, ProjectID = ?, ExpID = ?, ELDate = ?, ELUnits = ?, ELCost = ?, ELMarkup = ?, " & _
                           "ELChgAmt = ?, ELDescription = ?, ELMemo = ?, ELMemoFlag = ?, ELBillable = ?, ELBilled = ?, ELPosted = ?, ELPaid = ?, " & _
                           "DatePaid = ?, ELxtra = ?, Reimbursable = ?, ApprovalStatus = ?, ApprovedBy = ?, ELTax1 = ?, ELTax2 = ?, ELTax3 = ?, " & _
                           "PurchaseTaxRate = ?, ELFlag1 = ?, ELFlag2 = ?, ELFlag3 = ?, ShowMemoOnInvoice = ?, ShowMemoOnJournal = ?, ClassID = ?, " & _
                           "Classification = ?, IncomeAccountID = ?, ExpenseAccountID = ?, Other1 = ?, Other2 = ?, Other3 = ?, Other4 = ?, " & _
                           "Other5 = ?, Other6 = ?, isSub = ?, LastUpdated = ? WHERE ELID = ?", lo_Values)
                _ReturnMessage = "Data saved successfully."
                WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString(), "Expense Entry", "Update", _ProjectID)
                Return True
            Catch ex As Exception
                _ErrorMessage = HttpUtility.JavaScriptStringEncode(ex.Message)
                Return False
            End Try
        End Function

        Public Sub DeleteExpenseEntry(ByVal pELID As Object)
            ' Loading first replaces _ELID and _ProjectID with the stored values, so the event log
            ' names the deleted row's project. A missing ID exits with the "does not exist"
            ' message. Nothing here is in a Try, so database errors reach the caller. CStr of
            ' Nothing gives "", which falls back to the current ELID.
            If Not GetExpenseEntryDetails(CStr(pELID)) Then Exit Sub
            ff_Execute("DELETE FROM ExpenseLog WHERE ELID = ?", New List(Of Object) From {_ELID})
            WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString(), "Expense Entry", "Delete", _ProjectID)
            _ReturnMessage = "Data deleted successfully."
        End Sub

        ''' <summary>
        ''' Loads one entry by the given ID, or else by the current ELID. Returns False when no row
        ''' matches.
        ''' </summary>
        Public Function GetExpenseEntryDetails(Optional ByVal pELID As String = "") As Boolean
            Dim lo_Command As New OleDbCommand("SELECT * FROM ExpenseLog WHERE ELID = ?", _Connection)
            Dim lo_Table As New DataTable
            ' An empty argument looks up the current ELID.
            lo_Command.Parameters.AddWithValue("?", If(pELID = "", _ELID, pELID))
            Using lo_Adapter As New OleDbDataAdapter(lo_Command)
                lo_Adapter.Fill(lo_Table)
            End Using
            If lo_Table.Rows.Count = 0 Then
                _ReturnMessage = "This Expense Entry does not exist."
                Return False
            End If
            Dim row As DataRow = lo_Table.Rows(0)
            ' Normalised to GUID text so the same ID can be passed back to UPDATE and DELETE.
            _ELID = ff_GuidText(row("ELID"))
            _EmployeeID = row("EmployeeID") & ""
            _ProjectID = row("ProjectID") & ""
            _ExpenseID = row("ExpID") & ""
            _ELDate = If(IsDBNull(row("ELDate")), "", CDate(row("ELDate")).ToShortDateString)
            _DatePaid = If(IsDBNull(row("DatePaid")), "", CDate(row("DatePaid")).ToShortDateString)
            Units = Val(row("ELUnits") & "")
            ELCost = Val(row("ELCost") & "")
            _ELMarkup = Val(row("ELMarkup") & "")
            ' The stored charge is reported as loaded. The next save computes it again from cost,
            ' units, markup and taxes.
            _ELChgAmt = Val(row("ELChgAmt") & "")
            Description = row("ELDescription") & ""
            Memo = row("ELMemo") & ""
            Billable = ff_Flag(row("ELBillable"))
            ELBilled = row("ELBilled") & ""
            ELPosted = ff_Flag(row("ELPosted")) <> 0
            ELPaid = ff_Flag(row("ELPaid"))
            ELXtra = ff_Flag(row("ELxtra"))
            Reimbursable = ff_Flag(row("Reimbursable"))
            ApprovalStatus = ff_Flag(row("ApprovalStatus"))
            ApprovedBy = row("ApprovedBy") & ""
            TransactionID = row("TransactionID") & ""
            Tax1 = Val(row("ELTax1") & "")
            Tax2 = Val(row("ELTax2") & "")
            Tax3 = Val(row("ELTax3") & "")
            PurchaseTaxRate = Val(row("PurchaseTaxRate") & "")
            ' Only the rate is stored, so a nonzero rate is read back as cost including purchase
            ' tax.
            PurchaseTaxFlag = PurchaseTaxRate <> 0
            Flag1 = ff_Flag(row("ELFlag1"))
            Flag2 = ff_Flag(row("ELFlag2"))
            Flag3 = ff_Flag(row("ELFlag3"))
            ' A NULL column leaves the field as it was, which is 99 on a new object. That keeps
            ' the column NULL again on the next save.
            If Not IsDBNull(row("ShowMemoOnInvoice")) Then _ShowMemoOnInvoice = ff_Flag(row("ShowMemoOnInvoice"))
            If Not IsDBNull(row("ShowMemoOnJournal")) Then _ShowMemoOnJournal = ff_Flag(row("ShowMemoOnJournal"))
            ClassID = ff_GuidText(row("ClassID"))
            Classification = row("Classification") & ""
            ELIncomeAccountID = row("IncomeAccountID") & ""
            ELExpenseAccountID = row("ExpenseAccountID") & ""
            Other1 = row("Other1") & ""
            Other2 = row("Other2") & ""
            Other3 = row("Other3") & ""
            Other4 = row("Other4") & ""
            Other5 = row("Other5") & ""
            Other6 = row("Other6") & ""
            Return True
        End Function

        ''' <summary>
        ''' The column values in the order of the INSERT and UPDATE above; the charge amount is
        ''' worked out here as the billing review does: cost x units, less the purchase tax it
        ''' includes, plus markup, plus the three taxes. A posted entry is approved (status 2), as
        ''' the time entry twin stores it.
        ''' </summary>
        Private Function ff_RowValues(ByVal pNew As Boolean) As List(Of Object)
            ' This changes the property itself, not just the value saved, and it runs before the
            ' values are gathered.
            If ELPosted Then ApprovalStatus = 2
            ' The employee's IsSub is looked up on every save. If no employee row matches,
            ' ExecuteScalar gives Nothing, which becomes "" and is stored as 0.
            Dim lo_Command As New OleDbCommand("SELECT IsSub FROM Employee WHERE EmployeeID = ?", _Connection)
            lo_Command.Parameters.AddWithValue("?", _EmployeeID)
            If _Connection.State = ConnectionState.Closed Then _Connection.Open()
            Dim ls_isSub As String = lo_Command.ExecuteScalar() & ""
            ' One UTC timestamp serves both CreatedOn and LastUpdated on an insert, so the two
            ' match.
            Dim ld_Now As Date = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            ' For example: cost 10, 3 units, purchase tax 10%, markup 20% and taxes totalling 5%.
            ' That gives 30 / 1.1 = 27.2727, then × 1.2 = 32.7273, then × 1.05 = 34.3636. With two
            ' decimal places this rounds to 34.36, and exact midpoints round away from zero.
            _ELChgAmt = Math.Round(ELCost * Units / (1 + PurchaseTaxRate / 100) * (1 + _ELMarkup / 100) * (1 + (Tax1 + Tax2 + Tax3) / 100), gs_DecimalPlacesForAmounts, MidpointRounding.AwayFromZero)

            ' A non-empty memo sets ELMemoFlag to -1. ff_Text stores empty text as NULL, and a 99
            ' memo flag goes in as DBNull.
            Dim lo_Values As New List(Of Object) From {_EmployeeID, _ProjectID, _ExpenseID, ff_Date(_ELDate), Units, ELCost, _ELMarkup, _ELChgAmt,
                ff_Text(Description), ff_Text(Memo), If(Memo <> "", -1, 0), Billable, ELBilled, If(ELPosted, -1, 0), ELPaid, ff_Date(_DatePaid),
                ELXtra, Reimbursable, ApprovalStatus, ff_Text(ApprovedBy), Tax1, Tax2, Tax3, PurchaseTaxRate, Flag1, Flag2, Flag3,
                If(_ShowMemoOnInvoice = 99, CObj(DBNull.Value), _ShowMemoOnInvoice), If(_ShowMemoOnJournal = 99, CObj(DBNull.Value), _ShowMemoOnJournal),
                ff_Guid(ClassID), ff_Text(Classification), ff_Text(ELIncomeAccountID), ff_Text(ELExpenseAccountID),
                ff_Text(Other1), ff_Text(Other2), ff_Text(Other3), ff_Text(Other4), ff_Text(Other5), ff_Text(Other6),
                If(ff_Flag(ls_isSub) <> 0, -1, 0)}
            ' Only an insert puts ELID first and adds CreatedOn. Both paths then end with
            ' LastUpdated.
            If pNew Then
                lo_Values.Insert(0, _ELID)
                lo_Values.Add(ld_Now)
            End If
            lo_Values.Add(ld_Now)
            Return lo_Values
        End Function

        ''' <summary>
        ''' Each value becomes a positional ? parameter whose OleDb type AddWithValue infers from
        ''' the value's .NET type, DBNull included.
        ''' </summary>
        Private Sub ff_Execute(ByVal pSQL As String, ByVal pValues As List(Of Object))
            If _Connection.State = ConnectionState.Closed Then _Connection.Open()
            Dim lo_Command As New OleDbCommand(pSQL, _Connection)
            For Each lo_Value As Object In pValues
                lo_Command.Parameters.AddWithValue("?", lo_Value)
            Next
            lo_Command.ExecuteNonQuery()
        End Sub

        Private Sub ff_ResetMessages()
            InsertedGUIDArray = ""
            _ErrorMessage = ""
            _ReturnMessage = ""
        End Sub

        Private Shared Function ff_Option(ByVal pOptions() As String, ByVal pIndex As Integer) As Integer
            ' "undefined" is treated like a blank field and gives 0. Non-numeric text also gives 0
            ' through Val.
            If pOptions.Length <= pIndex OrElse pOptions(pIndex) = "" OrElse pOptions(pIndex) = "undefined" Then Return 0
            Return CInt(Val(pOptions(pIndex)))
        End Function

        Private Shared Function ff_Flag(ByVal pValue As Object) As Integer
            ' Boolean cells become -1 or 0 to match the integer flags. Other values go through
            ' Val, so "-1" gives -1 and "2" gives 2.
            If IsDBNull(pValue) OrElse CStr(pValue) = "" Then Return 0
            If TypeOf pValue Is Boolean Then Return If(CBool(pValue), -1, 0)
            Return CInt(Val(CStr(pValue)))
        End Function

        Private Shared Function ff_Date(ByVal pValue As String) As Object
            ' "#1/2/2026#" is trimmed to "1/2/2026" before CDate parses it with the current
            ' culture. Text that cannot be parsed throws, which the save methods catch into
            ' ErrorMessage.
            Dim ls_Date As String = (pValue & "").Trim("#"c, " "c)
            If ls_Date = "" Then Return DBNull.Value
            Return CDate(ls_Date)
        End Function

        Private Shared Function ff_Text(ByVal pValue As String) As Object
            If pValue = "" Then Return DBNull.Value
            Return pValue
        End Function

        Private Shared Function ff_Guid(ByVal pValue As String) As Object
            If pValue = "" Then Return DBNull.Value
            ' Malformed ClassID text makes the Guid constructor throw a FormatException, which the
            ' save methods catch into ErrorMessage.
            Return New Guid(pValue)
        End Function

        Private Shared Function ff_GuidText(ByVal pValue As Object) As String
            Dim lo_ID As Guid
            If IsDBNull(pValue) Then Return ""
            If TypeOf pValue Is Guid Then Return pValue.ToString
            ' Parseable text is rewritten in the standard lowercase hyphenated form. Any other
            ' text is returned as it is.
            If Guid.TryParse(CStr(pValue), lo_ID) Then Return lo_ID.ToString
            Return CStr(pValue)
        End Function

    End Class
End Namespace
