' Integer enumerations that name tables, status filters, grid fill modes, control types, database
' kinds, calling pages and comp time frequencies.
Imports CrystalDecisions.ReportAppServer.ReportDefModel
Namespace BQENUMS
''' <summary>
''' Members take implicit values from 0 in order, so Employees is 0 and EmpGroup is 12; inserting a
''' member shifts every later value.
''' </summary>
Public Enum BQWS_TableName As Integer
    Employees
    Projects
    Activities
    Expenses
    Vendors
    EmpVen
    Items
    ControlActivity
    ControlExpenses
    ControlProject
    IncomeExpenseAccount
    EmpVenGroup
    EmpGroup
End Enum

Public Enum BQWS_Status As Integer
    Active = 0
    InActive = 1
    All = 2
End Enum


Public Enum BQWS_FillGridAS As Integer
    Employee = 0
    Activity = 1
    Expense = 2
    Project = 3
End Enum

''' <summary>
''' Numbering starts at 1, so Employee is 1 here but 0 in BQWS_FillGridAS.
''' </summary>
Public Enum BQWS_ProjectControlType As Integer
    Employee = 1
    Activity = 2
    Expense = 3
    Project = 4
End Enum

Public Enum BQWS_EmployeeControlType As Integer
    Project = 1
    Activity = 2
    Expense = 3
End Enum


Public Enum BQWS_DataBaseType As Integer
    MSAccess = 0
    SQL = 1
    MSDE = 2
End Enum

''' <summary>
''' Implicit values make None 6.
''' </summary>
Public Enum BQWS_CallingPage As Integer
    TimeCardPage
    ExpenseLogPage
    SimpleTimeCardPage
    ProjectControl
    EmployeeConrol
    SimpleExpenseLog
    None
End Enum

Public Enum BQWS_CompTimeFrequency As Integer
    Daily = 0
    Weekly = 1
    BiWeekly = 2
    SemiMonthly = 3
    Monthly = 4
    Yearly = 5
End Enum

End Namespace
