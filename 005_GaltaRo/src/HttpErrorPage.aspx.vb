''' <summary>
''' Declares the HttpErrorPage class, which has no members or logic.
''' </summary>
Public Class HttpErrorPage

End Class
