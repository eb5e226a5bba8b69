Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls

' Members that the pages call and that no copy of mdlGProc holds, written from their callers
' (EmployeeClone, Employee_Employee, Employee_EmployeeView, Home, InvReview, ...).
Partial Public Module mdlGProc

    ' Module IDs of SecurityTable rows: the header row (ModuleID 0) holds the encrypted
    ' employee ID and password before its first "|".
    Enum enumSecurityModules
        Header = 0
    End Enum

    ' Slots of a module's security string, as the pages read them (FileAttach, LinkedDocuments,
    ' project center documents): 0 read, 1 update, 2 delete, 3 read other users' entries.
    Enum SecurityOperation
        View = 0
        Modify = 1
        Delete = 2
    End Enum

    Enum SecurityUserPermission
        [ReadOnly] = 0
        UpdateData = 1
        EntryPermissions = 3
    End Enum

End Module
