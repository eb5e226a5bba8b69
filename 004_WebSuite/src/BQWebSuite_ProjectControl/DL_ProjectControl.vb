' Maintains the ProjectControl and EmployeeControl link rows, which tie a project or an employee
' to a control item of a numeric control type, and reads or rewrites per-module security flags
' stored as pipe-separated strings in SecurityTable. Callers first set the key properties and the
' inherited fields used here, such as _ProjectID, _EmployeeID, _Billable and _DatabaseType, and
' then call an insert or delete method. The insert methods check for a row with the same key
' triple. If one exists they update it or skip the write; otherwise they run the matching delete
' and then insert a new row. The link-row methods build SQL as text and run it on the
' OleDbConnection held in the session under "cnGlobal", and most failures go to
' mdlGProc.gp_ExceptionHandler.
Option Strict Off
Imports Microsoft.VisualBasic
Imports System.Web
Imports WebSuite.BQENUMS

Namespace BQWebSuite_ProjectControl
Public Class DL_ProjectControl
    Inherits Variables_ProjectControl

    'Global Declarations
    Protected _ProjectControlID As String
    Protected _EmployeeControlID As String
    ''' <summary>
    ''' _ControlType and _EControlType stay 0 until their write-only setters receive one of the
    ''' three recognised enum values; any other value leaves the previous number in place.
    ''' </summary>
    Protected _ControlType As Integer
    Protected _EControlType As Integer
    Protected _ControlID As String = String.Empty
    ''' <summary>
    ''' Captured once as UTC when the object is constructed, so every insert from this instance
    ''' stamps that same time, while the update branches in the insert methods take the current UTC
    ''' time instead.
    ''' </summary>
    Protected _LastUpdated As Date = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

    Public Const GI_TOTAL_SEC_MODULES As Int16 = 72

    ''' <summary>
    ''' The builders are created at the start of each insert or delete method and set to Nothing in
    ''' its Finally, so they carry nothing between calls.
    ''' </summary>
    Protected str_Query As Text.StringBuilder
    Protected str_QueryDel As Text.StringBuilder

    ''' <summary>
    ''' Prepares a value for a single-quoted SQL literal by doubling each quote, with Nothing
    ''' becoming an empty string; for example a'b becomes a''b.
    ''' </summary>
    Private Shared Function SqlText(ByVal pValue As String) As String
        Return If(pValue, String.Empty).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Expects a list already joined with the separator ',' (quote, comma, quote), as it is placed
    ''' inside IN('...') by the group deletes; each item is escaped on its own and the separators
    ''' are put back, so x','y'z becomes x','y''z.
    ''' </summary>
    Private Shared Function SqlTextList(ByVal pValues As String) As String
        Dim vParts As String() = If(pValues, String.Empty).Split(New String() {"','"}, StringSplitOptions.None)
        Return String.Join("','", Array.ConvertAll(vParts, AddressOf SqlText))
    End Function

    ''' <summary>
    ''' Trims and parses the value as a GUID and returns the hyphenated D form without braces,
    ''' leaving callers to add their own braces; a value that is not a GUID makes Guid.Parse throw a
    ''' FormatException.
    ''' </summary>
    Private Shared Function GuidText(ByVal pValue As String) As String
        Return Guid.Parse(If(pValue, String.Empty).Trim()).ToString("D")
    End Function

    Public Property ProjectControlID() As String
        Get
            ProjectControlID = _ProjectControlID
        End Get
        Set(ByVal Value As String)
            _ProjectControlID = Value
        End Set
    End Property

    Public Property EmployeeControlID() As String
        Get
            EmployeeControlID = _EmployeeControlID
        End Get
        Set(ByVal Value As String)
            _EmployeeControlID = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps the enum to the numbers stored in the ControlType column: Employee 1, Activity 2,
    ''' Expense 3.
    ''' </summary>
    Public WriteOnly Property ControlType() As BQENUMS.BQWS_ProjectControlType
        Set(ByVal Value As BQENUMS.BQWS_ProjectControlType)
            If Value = BQWS_ProjectControlType.Employee Then
                _ControlType = 1
            ElseIf Value = BQWS_ProjectControlType.Activity Then
                _ControlType = 2
            ElseIf Value = BQWS_ProjectControlType.Expense Then
                _ControlType = 3
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same mapping for EmployeeControl rows: Project 1, Activity 2, Expense 3.
    ''' </summary>
    Public WriteOnly Property EControlType() As BQWS_EmployeeControlType
        Set(ByVal Value As BQWS_EmployeeControlType)
            If Value = BQWS_EmployeeControlType.Project Then
                _EControlType = 1
            ElseIf Value = BQWS_EmployeeControlType.Activity Then
                _EControlType = 2
            ElseIf Value = BQWS_EmployeeControlType.Expense Then
                _EControlType = 3
            End If
        End Set
    End Property

    Public Property ControlID() As String
        Get
            ControlID = _ControlID
        End Get
        Set(ByVal Value As String)
            _ControlID = Value
        End Set
    End Property

    ''' <summary>
    ''' Adds a ProjectControl row for _ProjectID, _ControlType and _ControlID under a newly
    ''' generated key. If a row with that key triple already exists, no row is inserted; when
    ''' pExistingControlID names a row, only its Billable and LastUpdated are rewritten.
    ''' pExistingControlID is used only in that duplicate case.
    ''' </summary>
    Public Sub InsertPCItem(Optional ByVal pExistingControlID As String = "")

        str_Query = New Text.StringBuilder

        str_Query.Append("INSERT INTO ProjectControl (ProjectControlID,ProjectID,ControlType,ControlID,Billable,Classification,LastUpdated) Values (")
        ' A new GUID is made on every call and kept in ProjectControlID, so callers can read the
        ' key just written; Access takes it as a bare {guid} literal, other databases as a quoted
        ' '{guid}' string.
        _ProjectControlID = Guid.NewGuid.ToString
        If _DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
            str_Query.Append("{")
            str_Query.Append(_ProjectControlID)
            str_Query.Append("},'")
        Else
            str_Query.Append("'{")
            str_Query.Append(_ProjectControlID)
            str_Query.Append("}','")
        End If
        str_Query.Append(SqlText(_ProjectID))
        str_Query.Append("',")
        str_Query.Append(_ControlType)
        str_Query.Append(",'")
        str_Query.Append(SqlText(_ControlID))
        str_Query.Append("','")
        str_Query.Append(_Billable)
        str_Query.Append("','")
        str_Query.Append(_EClassification)
        str_Query.Append("','")
        str_Query.Append(mdlGProc.MakeUSDATE(_LastUpdated, True))
        str_Query.Append("');")


        ' lets make sure that the same key info HAS NOT already been entered.
        ' Planned to fix the double entry of valuse for other parts of this application
        ' but this works too.
        Dim vstr_SQL As New System.Text.StringBuilder
        Try
            ' Counts rows that share the project, type and control ID. Integer.Parse throws if the
            ' scalar is not numeric, which lands in the Catch below.
            vstr_SQL.Append("SELECT COUNT(*) FROM ProjectControl WHERE (")
            vstr_SQL.Append("ProjectID='")
            vstr_SQL.Append(SqlText(_ProjectID))
            vstr_SQL.Append("' AND ControlType=")
            vstr_SQL.Append(_ControlType)
            vstr_SQL.Append(" AND ControlID='")
            vstr_SQL.Append(SqlText(_ControlID))
            vstr_SQL.Append("');")

            ' When the count is above zero the method exits after the optional update, so no
            ' second row is written.
            If Integer.Parse(mdlGDataAccess.gf_ExecuteQueryScalar(vstr_SQL.ToString, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))) > 0 Then
                ' The HTML placeholder &nbsp; counts as no ID, the same as an empty string.
                If pExistingControlID <> "" AndAlso pExistingControlID <> "&nbsp;" Then
                    If _DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                        ' Access form: the date is wrapped in # delimiters and the key passes
                        ' through GuidText into braces, so a malformed existing ID throws and is
                        ' reported by the Catch.
                        mdlGDataAccess.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "UPDATE ProjectControl SET Billable=" & _Billable & ",LastUpdated=#" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#  WHERE ProjectControlID= {" & GuidText(pExistingControlID) & "}")
                    Else
                        ' Other databases get the date and the key as quoted strings; the key is
                        ' only quote-escaped and compared as text.
                        mdlGDataAccess.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "UPDATE ProjectControl SET Billable=" & _Billable & ", LastUpdated='" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' WHERE  ProjectControlID='" & SqlText(pExistingControlID) & "'")
                    End If
                End If
                Exit Sub
            Else
                ' No matching row: DeletePCItem runs with the same key triple before the insert
                ' below.
                Call DeletePCItem()
            End If
        Catch ex As Exception
            ' If the check throws, the error is reported and execution still continues to the
            ' insert below.
            mdlGProc.gp_ExceptionHandler(ex, False, "")
        Finally
            vstr_SQL = Nothing
        End Try


        Try
            ' Runs the INSERT built at the top; it is reached only when no duplicate was found or
            ' the check failed.
            mdlGDataAccess.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), str_Query.ToString)

        Catch ex As Exception
            mdlGProc.gp_ExceptionHandler(ex, False, "")

        Finally
            str_Query = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Employee counterpart of InsertPCItem, with the same duplicate check, update-or-skip and
    ''' delete-then-insert order, on EmployeeControl keyed by _EmployeeID, _EControlType and
    ''' _ControlID and without a Classification column.
    ''' </summary>
    Public Sub InsertECItem(Optional ByVal pExistingControlID As String = "")

        str_Query = New Text.StringBuilder

        str_Query.Append("INSERT INTO EmployeeControl (EmployeeControlID,EmployeeID,ControlType,ControlID,Billable,LastUpdated) Values (")
        ' The new key is left in EmployeeControlID after each call and is bracketed per database
        ' as in InsertPCItem.
        _EmployeeControlID = Guid.NewGuid.ToString
        If _DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
            str_Query.Append("{")
            str_Query.Append(_EmployeeControlID)
            str_Query.Append("},'")
        Else
            str_Query.Append("'{")
            str_Query.Append(_EmployeeControlID)
            str_Query.Append("}','")
        End If
        str_Query.Append(SqlText(_EmployeeID))
        str_Query.Append("',")
        str_Query.Append(_EControlType)
        str_Query.Append(",'")
        str_Query.Append(SqlText(_ControlID))
        str_Query.Append("','")
        str_Query.Append(_Billable)
        str_Query.Append("','")
        str_Query.Append(mdlGProc.MakeUSDATE(_LastUpdated, True))
        str_Query.Append("');")


        ' lets make sure that the same key info HAS NOT already been entered.
        ' Planned to fix the double entry of valuse for other parts of this application
        ' but this works too.
        Dim vstr_SQL As New System.Text.StringBuilder
        Try
            vstr_SQL.Append("SELECT COUNT(*) FROM EmployeeControl WHERE (")
            vstr_SQL.Append("EmployeeID='")
            vstr_SQL.Append(SqlText(_EmployeeID))
            vstr_SQL.Append("' AND ControlType=")
            vstr_SQL.Append(_EControlType)
            vstr_SQL.Append(" AND ControlID='")
            vstr_SQL.Append(SqlText(_ControlID))
            vstr_SQL.Append("');")

            ' Duplicate found: the row named by pExistingControlID gets an optional Billable and
            ' LastUpdated update, then the method exits; an empty ID or &nbsp; skips the update.
            If Integer.Parse(mdlGDataAccess.gf_ExecuteQueryScalar(vstr_SQL.ToString, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))) > 0 Then
                If pExistingControlID <> "" AndAlso pExistingControlID <> "&nbsp;" Then
                    If _DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                        mdlGDataAccess.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "UPDATE EmployeeControl SET Billable=" & _Billable & ",LastUpdated=#" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#  WHERE EmployeeControlID= {" & GuidText(pExistingControlID) & "}")
                    Else
                        mdlGDataAccess.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "UPDATE EmployeeControl SET Billable=" & _Billable & ", LastUpdated='" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' WHERE  EmployeeControlID='" & SqlText(pExistingControlID) & "'")
                    End If
                End If
                Exit Sub
            Else
                Call DeleteECItem()
            End If
        Catch ex As Exception
            mdlGProc.gp_ExceptionHandler(ex, False, "")
        Finally
            vstr_SQL = Nothing
        End Try

        Try
            mdlGDataAccess.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), str_Query.ToString)

        Catch ex As Exception
            mdlGProc.gp_ExceptionHandler(ex, False, "")

        Finally
            str_Query = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Removes one ProjectControl row by the ProjectControlID property. For Access the property
    ''' must parse as a GUID, and a bad value throws and is reported. Other databases receive the
    ''' quote-escaped text wrapped in '{...}', which matches the form InsertPCItem writes for the
    ''' bare GUID it leaves in ProjectControlID.
    ''' </summary>
    Public Sub DeletePCItemUsingProjectControlID()
        str_Query = New Text.StringBuilder

        str_Query.Append("DELETE FROM PROJECTCONTROL WHERE PROJECTCONTROLID=")

        Try
            If _DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                str_Query.Append("{")
                str_Query.Append(GuidText(_ProjectControlID))
                str_Query.Append("}")
            Else
                str_Query.Append("'{")
                str_Query.Append(SqlText(_ProjectControlID))
                str_Query.Append("}'")
            End If

            mdlGDataAccess.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), str_Query.ToString)

        Catch ex As Exception
            mdlGProc.gp_ExceptionHandler(ex, False, "")

        Finally
            str_Query = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Deletes every ProjectControl row matching _ProjectID, _ControlType and _ControlID and
    ''' records the deleted key in the change-ID history. The key is looked up first because it is
    ''' gone once the DELETE runs. History is written only when the delete reports a nonzero count
    ''' and a key was found.
    ''' </summary>
    Public Sub DeletePCItem()

        Dim vstr_ProjectControlID As String = ""
        Dim vstr_SQL As String = "SELECT ProjectControlID FROM ProjectControl WHERE ProjectID ='" & SqlText(_ProjectID) & "' " & " AND ControlType =" & _ControlType & " " & " AND ControlID ='" & SqlText(ControlID) & "';"

        'New Code for Log History Portion to add old key as an audit property
        vstr_ProjectControlID = mdlGDataAccess.gf_ExecuteQueryScalar(vstr_SQL, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        'End of New Code section

        str_QueryDel = New Text.StringBuilder

        str_QueryDel.Append("DELETE FROM ProjectControl WHERE ")
        str_QueryDel.Append("(ProjectID='")
        str_QueryDel.Append(SqlText(_ProjectID))
        str_QueryDel.Append("' AND ControlType=")
        str_QueryDel.Append(_ControlType)
        str_QueryDel.Append(" AND ControlID='")
        str_QueryDel.Append(SqlText(_ControlID))
        str_QueryDel.Append("');")
        Dim vi_Count As String

        Try
            ' The affected-row count comes back as a string; an empty result counts as nothing
            ' deleted.
            vi_Count = mdlGDataAccess.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), str_QueryDel.ToString)

            'New Code for Logging Portion
            If vi_Count <> "" AndAlso CInt(vi_Count) > 0 Then
                ' The same ID is passed as both old and new value, together with the session user
                ' gs_UserID.
                If vstr_ProjectControlID <> "" Then mdlGProc.gp_ChangeIDHistoryAddRecord(1, "ProjectControl", vstr_ProjectControlID, vstr_ProjectControlID, System.Web.HttpContext.Current.Session("gs_UserID").ToString)
            End If
            'End of New Code section

        Catch ex As Exception
            mdlGProc.gp_ExceptionHandler(ex, False, "")

        Finally
            str_QueryDel = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' EmployeeControl version of DeletePCItem. It looks up the key first, deletes by _EmployeeID,
    ''' _EControlType and _ControlID, and adds a history record only when rows were removed and a
    ''' key was found.
    ''' </summary>
    Public Sub DeleteECItem()

        Dim vstr_EmployeeControlID As String = ""
        Dim vstr_SQL As String = "SELECT EmployeeControlID FROM EmployeeControl WHERE EmployeeID ='" & SqlText(_EmployeeID) & "' " & " AND ControlType =" & _EControlType & " " & " AND ControlID ='" & SqlText(ControlID) & "';"

        'New Code for Log History Portion to add old key as an audit property
        vstr_EmployeeControlID = mdlGDataAccess.gf_ExecuteQueryScalar(vstr_SQL, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        'End of New Code section

        str_QueryDel = New Text.StringBuilder

        str_QueryDel.Append("DELETE FROM EmployeeControl WHERE ")
        str_QueryDel.Append("(EmployeeID='")
        str_QueryDel.Append(SqlText(_EmployeeID))
        str_QueryDel.Append("' AND ControlType=")
        str_QueryDel.Append(_EControlType)
        str_QueryDel.Append(" AND ControlID='")
        str_QueryDel.Append(SqlText(_ControlID))
        str_QueryDel.Append("');")
        Dim vi_Count As String

        Try
            vi_Count = mdlGDataAccess.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), str_QueryDel.ToString)

            'New Code for Logging Portion
            If vi_Count <> "" AndAlso CInt(vi_Count) > 0 Then
                If vstr_EmployeeControlID <> "" Then mdlGProc.gp_ChangeIDHistoryAddRecord(1, "EmployeeControl", vstr_EmployeeControlID, vstr_EmployeeControlID, System.Web.HttpContext.Current.Session("gs_UserID").ToString)
            End If
            'End of New Code section

        Catch ex As Exception
            mdlGProc.gp_ExceptionHandler(ex, False, "")

        Finally
            str_QueryDel = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Deletes ProjectControl rows for every project ID in the parameter, which must already be
    ''' joined with ',' as SqlTextList expects, so a','b removes rows for a and b. The parameter
    ''' shadows the str_QueryDel field, which stays untouched, and with no Try here query errors
    ''' reach the caller.
    ''' </summary>
    Public Sub DeletePCGroupItem(ByVal str_QueryDel As String)

        str_QueryDel = "DELETE FROM ProjectControl WHERE ProjectID IN('" & SqlTextList(str_QueryDel) & "');"
        mdlGDataAccess.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), str_QueryDel.ToString)

        str_QueryDel = Nothing

    End Sub
    ''' <summary>
    ''' Same for EmployeeControl rows keyed by EmployeeID, with the same list format.
    ''' </summary>
    Public Sub DeleteECGroupItem(ByVal str_QueryDel As String)

        str_QueryDel = "DELETE FROM EmployeeControl WHERE EmployeeID IN ('" & SqlTextList(str_QueryDel) & "');"
        mdlGDataAccess.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), str_QueryDel)

        str_QueryDel = Nothing

    End Sub

    ''' <summary>
    ''' Reports whether one flag of a module's security settings for an employee is "0". All
    ''' SecurityTable rows for EmpID are loaded, the row for pModuleID is split on '|', and
    ''' pSecurityItem indexes the parts. For example, Settings 1|0|1| splits to 1, 0, 1 and an empty
    ''' last item: item 1 returns True, while item 3 (empty) and item 4 (past the end) return False.
    ''' A missing module row or any exception also returns False.
    ''' </summary>
    Public Function fp_GetSpecificSecurity(ByRef pcnGlobal As OleDbConnection, ByVal pModuleID As Int16, ByVal pSecurityItem As Int16, ByVal pValue As Int16, ByVal EmpID As String) As Boolean
        Dim ArrValues() As String
        Dim iRowCount As Integer
        Dim pFound() As DataRow
        Dim bResults As Boolean = False
        Dim SecuritySettings As String = String.Empty

        Try
            Dim Count As Integer
            Dim dtModuleSettings As New System.Data.DataTable
            Dim tsql As String = "SELECT * FROM SecurityTable Where EmployeeID = '" & SqlText(EmpID) & "';"
            dtModuleSettings = mdlGDataAccess.gf_GetDataTable2(pcnGlobal, tsql, True)

            iRowCount = GI_TOTAL_SEC_MODULES

            ' The filter text is built from the Int16, for example ModuleID=5; only pFound(0) is
            ' read if several rows match.
            pFound = dtModuleSettings.Select("ModuleID=" & pModuleID)
            If pFound.Length > 0 Then
                ArrValues = Split(pFound(0)("Settings"), "|")
                Count = ArrValues.Length
                If pSecurityItem > Count - 1 Then
                    Return (False)
                Else
                    If ArrValues(pSecurityItem) = "0" Then
                        Return (True)
                    Else
                        Return (False)
                    End If
                End If
            End If
        Catch ex As Exception
            bResults = False
        End Try
        Return bResults
    End Function

    ''' <summary>
    ''' Writes pValue into one position of a module's pipe-separated Settings for EmpID and saves
    ''' the row back through a data adapter. Returns True only when a row for pModuleID exists and
    ''' the update succeeds. No row is created for a missing module, and any exception gives False.
    ''' </summary>
    Public Function fp_SetSpecificSecurity(ByRef pcnGlobal As OleDbConnection, ByVal pModuleID As Int16, ByVal pSecurityItem As Int16, ByVal pValue As Int16, ByVal EmpID As String) As Boolean
        Dim ArrValues() As String
        Dim iCount, iRowCount As Integer
        Dim pFound() As DataRow
        Dim bResults As Boolean
        Dim SecuritySettings As String = String.Empty
        Dim iCurrSize As Int16 = 0
        Dim sOldValue As Int16 = 0
        Dim sTempValue As String
        Dim iTotalSecCnt As Integer
        Dim iNewSize As Int16
        Dim sSettings As String = String.Empty
        Dim sCleanSettings As String = String.Empty
        Dim str_Connect As String
        Dim oCmdBuilder As OleDbCommandBuilder
        Dim oDataAdapter As OleDbDataAdapter
        Dim oDataRow As DataRow
        Dim oDataSet As DataSet
        Try
            str_Connect = "SELECT * FROM SecurityTable Where EmployeeID = '" & SqlText(EmpID) & "';"

            'Now create a DataSet And retrieve Items From the Database table
            oDataSet = New DataSet()
            oDataAdapter = New OleDbDataAdapter _
                       (New OleDbCommand(str_Connect, pcnGlobal))

            ' The command builder derives the adapter's UPDATE from the SELECT, which needs the
            ' table to expose a primary key; OverwriteChanges limits the generated WHERE to the
            ' key columns, so concurrent edits are overwritten rather than detected.
            oCmdBuilder = New OleDbCommandBuilder(oDataAdapter)

            oDataAdapter.Fill(oDataSet, "Security")
            oCmdBuilder.ConflictOption = ConflictOption.OverwriteChanges

            iRowCount = GI_TOTAL_SEC_MODULES

            pFound = oDataSet.Tables("Security").Select("ModuleID=" & pModuleID)
            If pFound.Length > 0 Then
                ArrValues = Split(pFound(0)("Settings"), "|")
                iCount = ArrValues.Length
                ' Positions past the end are created and filled with "1" before the target
                ' position is set.
                If pSecurityItem > iCount - 1 Then
                    ReDim Preserve ArrValues(pSecurityItem)
                    For iTotalSecCnt = iCount To pSecurityItem
                        ArrValues(iTotalSecCnt) = "1"
                    Next
                End If

                ' Under Option Strict Off the Int16 is stored as its decimal text.
                ArrValues(pSecurityItem) = pValue

                ' Rebuilds the string with a '|' after each item and drops an empty final item
                ' left by the old trailing pipe. For example, Settings 0|1| with item 3 set to 0
                ' splits to 0, 1 and an empty item, grows to four items with item 3 = 0, and is
                ' saved as 0|1|1|0|.
                For iTotalSecCnt = 0 To ArrValues.Length - 1

                    If iTotalSecCnt = ArrValues.Length - 1 And ArrValues(iTotalSecCnt) = "" Then Exit For

                    If ArrValues(iTotalSecCnt) = "" Then ArrValues(iTotalSecCnt) = "1"  'change 'readonly'(1) for undefined items
                    sCleanSettings = sCleanSettings & ArrValues(iTotalSecCnt) & "|"
                Next

                pFound(0).BeginEdit()
                pFound(0)("Settings") = sCleanSettings
                pFound(0).EndEdit()
                ' Sends the edited row back through the generated UPDATE command.
                oDataAdapter.Update(oDataSet.Tables("Security"))
                bResults = True
            End If
        Catch ex As Exception
            bResults = False

        End Try
        Return bResults
    End Function

End Class
End Namespace
