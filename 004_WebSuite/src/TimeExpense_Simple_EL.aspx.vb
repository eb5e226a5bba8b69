Imports Telerik.Web.UI
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports BridgesInterface
Imports BQTimeLockNetX
Imports BridgetBQNetX
Partial Public Class TimeExpense_SimpleEL
    Inherits BasePage



End Class
