Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls

' Members that the pages call and that no copy of mdlGProc holds, written from their callers
' (EmployeeClone, Billing_InvoiceDetails, CreateManualInvoice, Employee_EmployeeView, Home).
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

    ' Slots of the Security module's string that EmployeeView checks before the security profile
    ' may change (1 update, 3 add new, as in ModuleFuncParameter).
    Enum SecurityMode
        Update = 1
        Insert = 3
    End Enum

    ' Read and update slots of a module's security string (Employee_EmployeeView's fee schedule
    ' check).
    Enum SecurityRowID
        rowRead = 0
        rowUpdate = 1
    End Enum

    ' EntryType of the to-do pages (Tasks.aspx, TasksNew.aspx): 0 employee, 1 vendor, 2 client,
    ' 3 project, as their callers pass them.
    Enum ToDoTasks_EntryPoint
        Team = 0
    End Enum

    Enum EnumTaskVoucherType
        Employee = 0
    End Enum

    ' Slots of the security strings that the home page reads, as the module's own pages read
    ' them. The home page indexes its arrays with these less 1; the project slot goes to
    ' gf_GetSingleSecuritySetting as it is (bit 14 lets a user see projects outside their employee
    ' control, as mdlGProc's time submit list reads it). The employee and vendor modules' 11th
    ' slot allows reminders (EmployeeView, VendorEdit); messages read, send, delete as MessageList;
    ' the invoice review's 12th skips employee control (InvReview); reminders read 1st, delete 3rd.
    Enum ProjectModuleIDs
        MiscExpensesEmployeeControl = 14
    End Enum

    Enum ReminderModuleIDs
        Reminder_Read = 1
        Reminder_Delete = 3
    End Enum

    Enum EmployeeReminderModuleIDs
        Employee_Reminder_DeleteAlert = 11
    End Enum

    Enum VendorReminderModuleIDs
        Vendor_Reminder_Delete = 11
    End Enum

    Enum MessageModuleIDs
        Message_Read = 1
        Message_Send = 2
        Message_Delete = 3
    End Enum

    Enum InvoiceModuleIDs
        IR_SkipEmployeeMgrAccess = 12
    End Enum

End Module
