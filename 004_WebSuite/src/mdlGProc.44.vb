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
End Module
