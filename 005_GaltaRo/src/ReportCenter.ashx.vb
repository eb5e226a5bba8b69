Imports System.Web
Imports System.Web.Services
Imports System.Web.SessionState
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

''' <summary>
''' HTTP handler with session access that runs the same routine for every request.
''' </summary>
Public Class ReportCenter
    Implements System.Web.IHttpHandler, IRequiresSessionState

    ''' <summary>
    ''' Ignores the context and calls gp_ConnectToReportCenter.
    ''' </summary>
    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        gp_ConnectToReportCenter()

    End Sub

    ''' <summary>
    ''' False makes ASP.NET use a new handler instance for each request.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
