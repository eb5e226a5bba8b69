Imports System.Data.OleDb
Imports System.Web

Partial Public Module mdlGProc

    ''' <summary>
    ''' Counts the files linked to one record (LinkedFiles rows of the entry type and record ID) into
    ''' pFilesCount and returns the tooltip the pages show on their attachment links: "No file
    ''' attached to this record." when there is none.
    ''' </summary>
    Public Function gf_GetLinkFilesCount(ByVal pEntryType As Integer, ByVal pLinkedRecordID As String, ByRef pFilesCount As Integer) As String
        Dim cn As OleDbConnection = CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection)
        If cn.State = ConnectionState.Closed Then cn.Open()
        Dim cmd As New OleDbCommand("SELECT COUNT(*) FROM LinkedFiles WHERE EntryType = ? AND LinkedRecordID = ?", cn)
        cmd.Parameters.AddWithValue("?", pEntryType)
        cmd.Parameters.AddWithValue("?", pLinkedRecordID & "")
        pFilesCount = CInt(cmd.ExecuteScalar())
        If pFilesCount = 0 Then
            Return "No file attached to this record."
        End If
        Return pFilesCount & " file(s) attached to this record."
    End Function

End Module
