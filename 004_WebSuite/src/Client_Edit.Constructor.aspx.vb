' Declares the Client_Edit page on BasePage, with a per-instance DataTable and an empty
' constructor.
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Data.SqlClient
Imports System.Drawing


Partial Public Class Client_Edit
    Inherits BasePage

#Region "  Variables  "
    Dim dt As New DataTable

#End Region

    ''' <summary>
    ''' Only runs BasePage's parameterless constructor implicitly.
    ''' </summary>
    Public Sub New()
    End Sub

#Region "  Controls  "

#End Region

End Class
