' Adds one shared validation flag field to the purchase order page class.
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.HttpContext
Imports BQTimeLock2015Netx64


Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits BasePage

    ''' <summary>
    ''' Shared, so every request and page instance sees one value; starts as a boxed Integer zero.
    ''' </summary>
    Private Shared chkValidation As Object = 0
End Class
