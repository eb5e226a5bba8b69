Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls

' Members that the pages call and that no copy of mdlGProc holds, written from
' their callers (gf_GetLinkFilesCount, gf_GetTodoListsCount, gf_GetDataRows and gf_ValidateID stand
' in mdlGProc.CountsAndQueries.vb).
Partial Public Module mdlGProc

    ' Bits of a module's security string that the Find page reads, numbered as the Security page
    ' lists them (caption "NN." is bit NN - 1).
    Enum Client_Permissions
        ClientContact = 8
    End Enum

    Enum Activity_Permissions
        ModifyRates = 10
    End Enum

    Enum Expense_Permissions
        ModifyRates = 10
    End Enum

    Enum ExpenseLog_Permissions
        ViewCharge = 24
        ViewCost = 25
    End Enum

    ' The time entry module's bit that the batch change reads: "07. Allow to Approve" on the
    ' Security page.
    Enum eTimeEntrySubModuleAccess
        ApproveTimeEntries = 6
    End Enum

    ''' <summary>
    ''' Whether the company has QuickBooks Online on, for the main page's QuickBooks menu in HOST
    ''' mode: the host's QBSyncEnabled flag, which the login keeps in the session (the only QuickBooks
    ''' Online state the program holds).
    ''' </summary>
    Public Function gf_showQBOnlineBlueDotMenu() As Boolean
        Return (HttpContext.Current.Session("QBSyncEnabled") & "").ToString.ToUpper = "TRUE"
    End Function

End Module
