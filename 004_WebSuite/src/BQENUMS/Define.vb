' Declares the enumerations shared across the web suite: the calling page, "view by" choices,
' table names, control kinds, record status, payment methods, database kinds and compensation-time
' frequencies. Most enums start at zero; those with an explicit first value count up from it.
Imports System.Web.UI

Imports System.Web
Imports System.Data.OleDb
Imports System.Math
Imports MeldaZa

Namespace BQENUMS
    Public Enum BQWS_CallingPage
        TimeCardPage
        ExpenseLogPage
        SimpleTimeCardPage
        ProjectControl
        EmployeeConrol
        SimpleExpenseLog
        None
    End Enum

    ''' <summary>
    ''' Values start at 1, unlike DORVEDOR_ViewBY below, which starts at 0 so that it can match a
    ''' list index.
    ''' </summary>
    Public Enum BQWS_ViewBY
        Project = 1
        Client = 2
        Invoice = 3
        ReferenceNum = 4
    End Enum
    ''' <summary>
    ''' Payments' View By list (ddViewBy) in its order, compared with its SelectedIndex.
    ''' </summary>
    Public Enum DORVEDOR_ViewBY
        Client
        Project
        Invoice
        Reference
    End Enum
    Public Enum BQWS_TableName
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
    Public Enum BQWS_EmployeeControlType
        Project = 1
        Activity = 2
        Expense = 3
    End Enum
    Public Enum BQWS_ProjectControlType
        Employee = 1
        Activity = 2
        Expense = 3
        Project = 4
    End Enum
    Public Enum BQWS_FillGridAS
        Employee
        Activity
        Expense
        Project
    End Enum
    Public Enum BQWS_Status
        Active
        InActive
        All
    End Enum
    ''' <summary>
    ''' Check is 1 and each later member adds one, so Cash is 2 and Wire_Transfer is 14.
    ''' </summary>
    Public Enum BQWS_PayMethod
        Check = 1
        Cash
        Credit
        Writeoff
        Other
        Debit
        Credit_Card
        EFT
        Money_Order
        UseRetainer
        NSF
        Paypal
        E_Check
        Wire_Transfer
    End Enum
    Public Enum BQWS_DataBaseType
        MSAccess
        SQL
        MSDE
    End Enum
    Public Enum BQWS_CompTimeFrequency
        Daily
        Weekly
        BiWeekly
        SemiMonthly
        Monthly
        Yearly
    End Enum
End Namespace

Namespace BQExpenseLog
    ''' <summary>
    ''' This is a separate type from the DataBaseType in BQWS_ToDoLists and from BQWS_DataBaseType.
    ''' Only this one adds Oracle, with value 3.
    ''' </summary>
    Public Enum DataBaseType
        MSAccess
        SQL
        MSDE
        Oracle
    End Enum
End Namespace

Namespace BQWS_ToDoLists
    Public Enum DataBaseType
        MSAccess
        SQL
        MSDE
    End Enum
End Namespace
