Imports System.Data.OleDb
Imports System.Web.Hosting
Imports BQTimeLock2015Netx64
Imports MeldaZa
Imports WS2015.ExchangeServiceHelpers
Imports System.Web.Script.Serialization

''' <summary>
''' Answers AJAX search requests with JSON rows for one module chosen by the caller. ProcessRequest
''' checks that the session is still valid, reads the search text and the Caller value, and maps the
''' caller to a search module. fpFormData then has that module's search object build the SQL, runs
''' it on the session's connection and writes the result table out as JSON. The fields carry the
''' search text, SQL and result table between the two methods of one request. Implementing
''' IRequiresSessionState gives the handler the Session it relies on for both the check and the
''' connection.
''' </summary>
Public Class BRINOMEXSearchAjax : Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState
    ' In order for this to work, make sure you have Web.Script.Services (under System.Web.Extensions.dll) in your References

    Dim oListHandler As New ListHandler
    Dim _dt As New DataTable
    Dim gSearchString As String
    Dim sSQL As String

    ''' <summary>
    ''' Returning False makes ASP.NET create a new instance for each request, so the instance fields
    ''' never carry over from one request to the next.
    ''' </summary>
    Public ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        ' A session whose stored ID differs from the live SessionID is treated as expired.
        ' Response.End stops the request, so no search runs after the message is written.
        If System.Web.HttpContext.Current.Session("ID") <> System.Web.HttpContext.Current.Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("")
            context.Response.Write(gs_SessionExpireMessage)
            context.Response.End()
        End If
        gSearchString = context.Request.QueryString("searchstring")
        Dim sCaller As String = context.Request("Caller")
        ' A missing or empty Caller ends the request with an empty response.
        If String.IsNullOrEmpty(sCaller) Then
            Return
        End If

        ' ToUpper makes the match case-insensitive, so "project" selects the PROJECT case. An
        ' unknown caller matches no case and writes nothing. COLLECTION and PAYMENT both use the
        ' Payment module.
        Select Case sCaller.ToUpper
            Case "ACTIVITY"
                fpFormData(context, sCaller, New clsSearch.WSSearch(clsSearch.enModule.Activity), gSearchString)
            Case "EXPENSE"
                fpFormData(context, sCaller, New clsSearch.WSSearch(clsSearch.enModule.Expense), gSearchString)
            Case "EMPLOYEE"
                fpFormData(context, sCaller, New clsSearch.WSSearch(clsSearch.enModule.Employee), gSearchString)
            Case "VENDOR"
                fpFormData(context, sCaller, New clsSearch.WSSearch(clsSearch.enModule.Vendor), gSearchString)
            Case "CLIENT"
                fpFormData(context, sCaller, New clsSearch.WSSearch(clsSearch.enModule.Client), gSearchString)
            Case "PROJECT"
                fpFormData(context, sCaller, New clsSearch.WSSearch(clsSearch.enModule.Project), gSearchString)
            Case "PROJECTCENTER"
                fpFormData(context, sCaller, New clsSearch.WSSearch(clsSearch.enModule.ProjectCenter), gSearchString)
            Case "TIMEENTRY"
                fpFormData(context, sCaller, New clsSearch.WSSearch(clsSearch.enModule.TimeEntry), gSearchString)
            Case "EXPENSELOG"
                fpFormData(context, sCaller, New clsSearch.WSSearch(clsSearch.enModule.ExpenseLog), gSearchString)
            Case "INVOICEREVIEW"
                fpFormData(context, sCaller, New clsSearch.WSSearch(clsSearch.enModule.InvoiceReview), gSearchString)
            Case "PAYMENT"
                fpFormData(context, sCaller, New clsSearch.WSSearch(clsSearch.enModule.Payment), gSearchString)
            Case "COLLECTION"
                fpFormData(context, sCaller, New clsSearch.WSSearch(clsSearch.enModule.Payment), gSearchString)
            Case "REVIEWER"
                fpFormData(context, sCaller, New clsSearch.WSSearch(clsSearch.enModule.Reviewer), gSearchString)
            Case "PTOREVIEW"
                fpFormData(context, sCaller, New clsSearch.WSSearch(clsSearch.enModule.PTORequests), gSearchString)
            Case "VENDORBILL"
                fpFormData(context, sCaller, New clsSearch.WSSearch(clsSearch.enModule.VendorBill), gSearchString)
        End Select

    End Sub

    Private Sub fpFormData(ByVal context As System.Web.HttpContext,
                           ByVal pCaller As String,
                           ByVal pSearchClassObject As clsSearch.WSSearch,
                           ByVal pSearchString As String)
        sSQL = pSearchClassObject.GetFullSearchSQL(pSearchString, True)
        _dt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sSQL, True)
        ' If no table comes back, the handler returns before setting the content type, so the
        ' response body stays empty.
        If _dt Is Nothing Then Return

        context.Response.ContentType = "application/json"
        Dim objSerializer As New JavaScriptSerializer
        Dim postsList As Dictionary(Of String, Object) = JSONHelper.DataTableToJson(_dt)
        ' Each dictionary entry is serialized on its own, so the response is the serialized pairs
        ' written one after another with no wrapping array.
        For Each entry In postsList
            context.Response.Write(objSerializer.Serialize(entry))
        Next
    End Sub
End Class
