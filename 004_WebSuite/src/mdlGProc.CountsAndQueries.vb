Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls

' Members that the pages call and that no copy of mdlGProc holds, written from their callers
' (ActivityCodes, Client_Edit, Client_ChangeClientAddress, ChangeID, CopyTo, br, changePwd).
Partial Public Module mdlGProc

    ' Slots of a module's security string, in the order gf_GetClientSecurity reads them: 0 use,
    ' 1 update, 2 delete, 3 add new.
    Enum ModuleFuncParameter
        ReadSelf = 0
        Change = 1
        Add = 3
    End Enum

    Enum SecurityLevel
        [ReadOnly] = 0
    End Enum

    ' Slot 1 of the to-do module opens the task list (EmployeeView, VendorEdit); slot 3 adds.
    Enum AccessLevel
        AccessFullControl = 1
        AccessAddNew = 3
    End Enum

    ''' <summary>
    ''' Counts the files linked to a record (LinkedFiles, by entry type and record ID), puts the
    ''' count in pCount and returns the tooltip that the pages show on their attach link.
    ''' </summary>
    Public Function gf_GetLinkFilesCount(ByVal pEntryType As Integer, ByVal pLinkedRecordID As String, Optional ByRef pCount As Integer = 0) As String
        pCount = fp_CountLinked("SELECT COUNT(*) FROM LinkedFiles WHERE EntryType = ? AND LinkedRecordID = ?", pEntryType, pLinkedRecordID)
        ' MessageList compares with the text for no file.
        If pCount = 0 Then Return "No file attached to this record."
        Return pCount & " file(s) attached to this record."
    End Function

    ''' <summary>
    ''' Counts the to-do tasks linked to a record (ToDoTable, by entry type and record ID), puts
    ''' the count in pCount and returns the tooltip of the view-tasks link.
    ''' </summary>
    Public Function gf_GetTodoListsCount(ByVal pEntryType As Integer, ByVal pLinkedRecordID As String, Optional ByRef pCount As Integer = 0) As String
        pCount = fp_CountLinked("SELECT COUNT(*) FROM ToDoTable WHERE EntryType = ? AND LinkedRecordID = ?", pEntryType, pLinkedRecordID)
        Return "Tasks (" & pCount & ")"
    End Function

    Private Function fp_CountLinked(ByVal pSQL As String, ByVal pEntryType As Integer, ByVal pLinkedRecordID As String) As Integer
        Dim lo_Result As Object = fp_RunWithParameters(True, Nothing, pSQL, pEntryType, pLinkedRecordID & "")
        If lo_Result Is Nothing OrElse IsDBNull(lo_Result) Then Return 0
        Return CInt(lo_Result)
    End Function

    ''' <summary>
    ''' Runs a query whose values stand as ? markers, on the connection of the data provider in
    ''' use (the session's SqlClient connection for SQL, pConn or the session's OLE DB connection
    ''' otherwise). Returns the first value when pScalar, else Nothing.
    ''' </summary>
    Friend Function fp_RunWithParameters(ByVal pScalar As Boolean, ByVal pConn As OleDbConnection, ByVal pSQL As String, ByVal ParamArray pValues() As Object) As Object
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            Dim ls_Parts() As String = pSQL.Split("?"c)
            Dim ls_SQL As String = ls_Parts(0)
            For i As Integer = 1 To ls_Parts.Length - 1
                ls_SQL &= "@p" & (i - 1) & ls_Parts(i)
            Next
            Using lo_Cmd As New SqlClient.SqlCommand(ls_SQL, CType(HttpContext.Current.Session("cnGlobalSQLNative"), SqlClient.SqlConnection))
                For i As Integer = 0 To pValues.Length - 1
                    lo_Cmd.Parameters.AddWithValue("@p" & i, pValues(i))
                Next
                If lo_Cmd.Connection.State = ConnectionState.Closed Then lo_Cmd.Connection.Open()
                If pScalar Then Return lo_Cmd.ExecuteScalar()
                lo_Cmd.ExecuteNonQuery()
                Return Nothing
            End Using
        Else
            If pConn Is Nothing Then pConn = CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection)
            If pConn.State = ConnectionState.Closed Then pConn.Open()
            Using lo_Cmd As New OleDbCommand(pSQL, pConn)
                For i As Integer = 0 To pValues.Length - 1
                    lo_Cmd.Parameters.AddWithValue("p" & i, pValues(i))
                Next
                If pScalar Then Return lo_Cmd.ExecuteScalar()
                lo_Cmd.ExecuteNonQuery()
                Return Nothing
            End Using
        End If
    End Function

    ''' <summary>
    ''' Null-safe text: Nothing and DBNull become "", anything else its string.
    ''' </summary>
    Public Function gf_ConvertNullToEmptyString(ByVal pValue As Object) As String
        If pValue Is Nothing OrElse IsDBNull(pValue) Then Return String.Empty
        Return pValue.ToString
    End Function

    ''' <summary>
    ''' The rows that a query returns, through gf_GetDataTable2 on the session connection;
    ''' Nothing when the query gives no table.
    ''' </summary>
    Public Function gf_GetDataRows(ByVal pSQL As String) As DataRowCollection
        Dim ldt As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), pSQL)
        If ldt Is Nothing Then Return Nothing
        Return ldt.Rows
    End Function

    ''' <summary>
    ''' Gives pCopyTo the report rights of pCopyFrom: its ReportControl rows are replaced by
    ''' copies of pCopyFrom's. True when done.
    ''' </summary>
    Public Function gf_CopyReportSecurity(ByVal pCopyFrom As String, ByVal pCopyTo As String) As Boolean
        Try
            fp_RunWithParameters(False, Nothing, "DELETE FROM ReportControl WHERE EmployeeID = ?", pCopyTo.ToUpper)
            fp_RunWithParameters(False, Nothing, "INSERT INTO ReportControl (EmployeeID, ReportID, SettingName, LastUpdated) " &
                                    "SELECT ?, ReportID, SettingName, ? FROM ReportControl WHERE EmployeeID = ?",
                                    pCopyTo.ToUpper, System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), pCopyFrom.ToUpper)
            Return True
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An ID for pFieldName of pTableName made from pID: cut to pFieldSize characters and, when
    ''' another row already holds it, given the lowest number suffix that is free. With
    ''' pExcludeOwn, a row whose pFieldName is pOwnValue does not count as taken.
    ''' </summary>
    Public Function gf_ValidateID(ByVal pTableName As String, ByVal pFieldName As String, ByVal pFieldSize As Integer,
                                  ByVal pID As String, ByVal pConn As OleDbConnection,
                                  Optional ByVal pExcludeOwn As Boolean = False, Optional ByVal pOwnValue As String = "") As String
        Dim ls_Base As String = Left(Trim(pID & ""), pFieldSize)
        Dim ls_Candidate As String = ls_Base
        Dim li_Suffix As Integer = 0
        Dim ls_SQL As String = "SELECT COUNT(*) FROM [" & pTableName & "] WHERE [" & pFieldName & "] = ?"
        Do
            Dim li_Taken As Integer
            If pExcludeOwn AndAlso pOwnValue <> "" AndAlso ls_Candidate = pOwnValue Then
                li_Taken = 0
            Else
                li_Taken = CInt(fp_RunWithParameters(True, pConn, ls_SQL, ls_Candidate))
            End If
            If li_Taken = 0 Then Return ls_Candidate
            li_Suffix += 1
            ls_Candidate = Left(ls_Base, pFieldSize - CStr(li_Suffix).Length) & li_Suffix
        Loop
    End Function

End Module
