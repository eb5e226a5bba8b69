Option Strict Off
Option Explicit On
Imports System.Web
Imports System.Data
Imports System.Data.OleDb
Partial Public Module mdlGProc
    ''' <summary>
    ''' Security bit numbers that the pages pass to gf_GetSingleSecuritySetting by name. Bit 0 is a
    ''' module's access flag and bit 1 its full access; the Utilities menu grants the employee
    ''' re-assign (its record delete) at bit 8, the bit the Project Control page checks before it
    ''' enables the Re-Assign button.
    ''' </summary>
    Enum ModuleAuthority
        AccessOK = 0
        RecordUpdate = 1
        RecordDelete = 8
    End Enum

    ''' <summary>
    ''' Counts the files linked to a record (LinkedFiles of that entry type and record ID), puts the
    ''' count in pFilesCount and returns the tooltip the pages show on their attachment links.
    ''' </summary>
    Public Function gf_GetLinkFilesCount(ByVal pEntryType As Integer, ByVal pLinkedRecordID As String, ByRef pFilesCount As Integer) As String
        pFilesCount = Math.Max(gf_GetCountofAttachments(pLinkedRecordID & "", "gf_GetLinkFilesCount", pEntryType), 0)
        Return "Attachments [" & pFilesCount & "]"
    End Function
End Module
