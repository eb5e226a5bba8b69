' Holds the chart-of-accounts codes and the connection, provider name and user ID for the
' BQAccounting class. SetDefaultAccounts fills each account field from a stored "AP" setting,
' passing a built-in constant as the fallback value. Until that method runs, the account fields
' remain Nothing, so it must be called before any code reads them.
Option Explicit On

Imports System.Data.OleDb
Imports System.Math
Imports VB = Microsoft.VisualBasic

Namespace BQAccounting
    Partial Public Class BQAccounting
        Implements IDisposable

        ''' <summary>
        ''' Active account codes; these start as Nothing until SetDefaultAccounts assigns them.
        ''' </summary>
        Private cAPAccount As String, cARAccount As String, cUnDepositedFundAccount As String
        Private cDefaultIncomeAccount As String, cDefaultExpenseAccount As String, cDefaultIncomeWithOutItemsAccount As String
        Private cDefaultRetainerLiabilityAccount As String

        Private Const ccAPAccount = "20000"
        Private Const ccARAccount = "11000"
        Private Const ccUnDepositedFundAccount = "12000"
        Private Const ccDefaultIncomeAccount = "40000"
        Private Const ccDefaultExpenseAccount = "60001"
        Private Const ccDefaultRetainerLiabilityAccount = "2200"
        ''' <summary>
        ''' SetDefaultAccounts never assigns this code from a setting, so it stays fixed.
        ''' </summary>
        Private Const cLegacyPayments = "12010"

        ''' <summary>
        ''' Tax account codes. They are loaded alongside the other accounts and use the 25xxx
        ''' constants below as fallbacks.
        ''' </summary>
        Private cMainServiceTax As String, cMainExpenseTax As String
        Private cServiceTax As String, cExpenseTax As String
        Private Const ccMainServiceTax = "25100", ccMainExpenseTax = "25200"
        Private Const ccServiceTax = "25300", ccExpenseTax = "25400"

        Private Sub SetDefaultAccounts()

            ' Appending "" turns a Nothing result into an empty string, so each field is a String
            ' after this call.
            cAPAccount = gf_GetSettings("AP", "SYSTEM_DEFAULT_ACC_ACCOUNTSPAYABLE", "String", ccAPAccount) & ""
            cARAccount = gf_GetSettings("AP", "SYSTEM_DEFAULT_ACC_ACCOUNTSRECEIVABLE", "String", ccARAccount) & ""
            cUnDepositedFundAccount = gf_GetSettings("AP", "SYSTEM_DEFAULT_ACC_UNDEPOSITEDFUNDS", "String", ccUnDepositedFundAccount) & ""
            cDefaultIncomeAccount = gf_GetSettings("AP", "SYSTEM_DEFAULT_ACC_INCOMEACCOUNT", "String", ccDefaultIncomeAccount) & ""
            cDefaultExpenseAccount = gf_GetSettings("AP", "SYSTEM_DEFAULT_ACC_EXPENSEACCOUNT", "String", ccDefaultExpenseAccount) & ""
            cDefaultRetainerLiabilityAccount = gf_GetSettings("AP", "SYSTEM_DEFAULT_ACC_RETAINERANDLIABILITYACCOUNT", "String", ccDefaultRetainerLiabilityAccount) & ""

            cMainServiceTax = gf_GetSettings("AP", "SYSTEM_DEFAULT_ACC_TAX_MSTP", "String", ccMainServiceTax) & ""
            cMainExpenseTax = gf_GetSettings("AP", "SYSTEM_DEFAULT_ACC_TAX_METP", "String", ccMainExpenseTax) & ""
            cServiceTax = gf_GetSettings("AP", "SYSTEM_DEFAULT_ACC_TAX_STP", "String", ccServiceTax) & ""
            cExpenseTax = gf_GetSettings("AP", "SYSTEM_DEFAULT_ACC_TAX_ETP", "String", ccExpenseTax) & ""

            ' The fallback is the income constant, not cDefaultIncomeAccount. If
            ' SYSTEM_DEFAULT_ACC_INCOMEACCOUNT is set to 41000 but this setting is absent, the
            ' result is still 40000.
            cDefaultIncomeWithOutItemsAccount = gf_GetSettings("AP", "DEFAULT_INCOME_ACCOUNT_INVOICES_WO_ITEMS", "String", ccDefaultIncomeAccount) & ""

        End Sub

        Private gs_DataProvider As String

        Public Property DataProvider() As String
            Get
                Return gs_DataProvider
            End Get
            Set(ByVal Value As String)
                gs_DataProvider = Value
            End Set
        End Property

        'this will be used by the Data Access Layer...to open the database and retreive data
        Private cnGlobalBQAccounting As OleDbConnection = Nothing

        ''' <summary>
        ''' The setter stores the given connection reference as it is, and this property never opens
        ''' or closes it.
        ''' </summary>
        Public Property Connection() As OleDbConnection
            Get
                Return cnGlobalBQAccounting
            End Get
            Set(ByVal Value As OleDbConnection)
                cnGlobalBQAccounting = Value
            End Set
        End Property

        ''' <summary>
        ''' This value is used as the user ID until UserID is assigned.
        ''' </summary>
        Private gs_UserID As String = "SUPERVISOR"

        Public Property UserID() As String
            Get
                Return gs_UserID
            End Get
            Set(ByVal Value As String)
                gs_UserID = Value
            End Set
        End Property


        Private disposed As Boolean = False

    End Class


End Namespace
