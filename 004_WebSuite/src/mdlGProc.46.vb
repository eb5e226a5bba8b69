Imports System.Data.OleDb
Imports System.Web

Partial Public Module mdlGProc

    ''' <summary>
    ''' Counts the files linked to one record (LinkedFiles rows of that entry type) into pCount and
    ''' returns the text the pages show as the attachment link's tooltip. pEntryType is a
    ''' FileAttachmentEntryType number.
    ''' </summary>
    Public Function gf_GetLinkFilesCount(ByVal pEntryType As Integer, ByVal pLinkedRecordID As String, ByRef pCount As Integer) As String
        Dim ls_Count As String
        ls_Count = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM LinkedFiles WHERE LinkedRecordID=" & gf_GetFileLinkedRecordIDFormat(CType(pEntryType, FileAttachmentEntryType), pLinkedRecordID & "") & " AND EntryType=" & pEntryType & ";", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        pCount = CInt(Val(ls_Count))
        If pCount = 0 Then
            Return "No file attached to this record."
        End If
        Return pCount & " file(s) attached to this record."
    End Function

    ''' <summary>
    ''' Returns pValue, cut to pMaxLength, when no other row of pTable holds it in pField; else the
    ''' value with the lowest number appended (still within pMaxLength) that no row holds. With
    ''' pExcludeOwn the row whose key (pTable &amp; "ID", e.g. EmployeeID) is pOwnID does not count.
    ''' Used to make a login name from an employee ID.
    ''' </summary>
    Public Function gf_ValidateID(ByVal pTable As String, ByVal pField As String, ByVal pMaxLength As Integer, ByVal pValue As String,
                                  ByVal pCN As OleDbConnection, ByVal pExcludeOwn As Boolean, ByVal pOwnID As String) As String
        Dim ls_Base As String = (pValue & "").Trim
        Dim ls_Candidate As String
        Dim li_Number As Integer = 0
        Dim lo_Command As New OleDbCommand("SELECT COUNT(*) FROM [" & pTable & "] WHERE [" & pField & "] = ?" & If(pExcludeOwn, " AND [" & pTable & "ID] <> ?", ""), pCN)

        If ls_Base.Length > pMaxLength Then ls_Base = ls_Base.Substring(0, pMaxLength)
        ls_Candidate = ls_Base
        lo_Command.Parameters.AddWithValue("?", ls_Candidate)
        If pExcludeOwn Then lo_Command.Parameters.AddWithValue("?", pOwnID & "")
        If pCN.State = ConnectionState.Closed Then pCN.Open()
        Do While CInt(lo_Command.ExecuteScalar()) > 0
            li_Number += 1
            ls_Candidate = ls_Base.Substring(0, Math.Min(ls_Base.Length, pMaxLength - CStr(li_Number).Length)) & li_Number
            lo_Command.Parameters(0).Value = ls_Candidate
        Loop
        Return ls_Candidate
    End Function

End Module
