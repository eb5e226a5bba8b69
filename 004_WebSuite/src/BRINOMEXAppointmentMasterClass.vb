' Bundles a requested appointment date window with an error holder; both are created on
' construction, so neither property starts as Nothing.
Imports Microsoft.VisualBasic

Public Class BRINOMEXAppointmentMasterClass
    Public Property BRINOMEXAppointmentRange() As BRINOMEXAppointmentDateRange = New BRINOMEXAppointmentDateRange()
    Public Property BRINOMEXAppointmentError() As BRINOMEXAppointmentError = New BRINOMEXAppointmentError()
End Class

Public Class BRINOMEXAppointmentDateRange

    ''' <summary>
    ''' Both dates default to 1 January 1970, the Unix epoch, rather than Date.MinValue.
    ''' </summary>
    Public Property StartDate() As Date = New Date(1970, 1, 1)
    Public Property EndDate() As Date = New Date(1970, 1, 1)
End Class

Public Class BRINOMEXAppointmentError

    Public Sub New()
        Me.ErrorDescription = ""
    End Sub
    Public Property ErrorDescription() As String

End Class
