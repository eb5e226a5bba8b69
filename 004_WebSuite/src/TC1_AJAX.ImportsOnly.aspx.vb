Imports System.Data.SqlClient
Imports BQTimeLock2015Netx64.TimelockStatic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BQTimeLock2015Netx64.Utilities
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb
Imports System.Web.Services
Imports System.Data.SqlTypes

Partial Class TC1_AJAX
    Inherits System.Web.UI.Page

End Class
