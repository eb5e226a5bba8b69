''' <summary>
''' Holds the fields of a calendar time entry with dates and times kept as strings. Most string
''' fields start as "", but id, teid, startDate and endDate start as Nothing.
''' </summary>
Public Class ImproperCalendarEvent
    Public Property project_Name As String = ""
    Public Property event_type As String = ""
    Public Property id As String
    Public Property teid As String
    Public Property title As String = ""
    Public Property description As String = ""
    Public Property startDate As String
    Public Property endDate As String
    Public Property duration As Double
    Public Property isAllDayEvent As Boolean = False
    Public Property project_id As String = ""
    ''' <summary>
    ''' Read from the current web session when the object is constructed. Creating an instance
    ''' outside a request with session state throws.
    ''' </summary>
    Public Property employee_id As String = CStr(System.Web.HttpContext.Current.Session("gs_UserID"))
    Public Property activity_id As String = ""
    Public Property tedate As Date
    Public Property startTime As String = ""
    Public Property endTime As String = ""
    Public Property billable As Boolean
    Public Property approved As Boolean
    Public Property notes As String = ""
    Public Property chkMatchByName As Boolean = False
End Class
