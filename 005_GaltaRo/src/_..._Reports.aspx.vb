' Declares a partial ASP.NET page class that holds public report state fields, importing the
' Crystal Reports, mail, ODBC and SQL client namespaces.
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing.Drawing2D
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO.StringReader
Imports System.Net.Mail
Imports System.Data.Odbc
Imports System.Data.DataRow
Imports System.Drawing.Printing
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports System.Web.HttpContext

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Empty constructor; base Page construction still runs, and the field initializers below set
    ''' the defaults.
    ''' </summary>
    Public Sub New()
    End Sub

#Region "Declarations"
#Region "Form Controls (Auto-generated - lol)"

    ''filters

#End Region
#Region "Variables"
    ''' <summary>
    ''' Starts as Nothing, unlike gs_ReportDir, which starts as an empty string.
    ''' </summary>
    Public gs_ReportId As String
    Public gs_ReportDir As String = ""
    ''' <summary>
    ''' Each page instance gets its own new, empty DataSet.
    ''' </summary>
    Public ds_Filters As New DataSet
    ''' <summary>
    ''' This flag and fb_saveFilterSettings both start as False.
    ''' </summary>
    Public fb_ReportNotInDB As Boolean = False
    Public fb_saveFilterSettings As Boolean = False

#End Region
#End Region

End Class
