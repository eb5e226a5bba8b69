' Partial page class inheriting BasePage, with strict, explicit typing and an empty constructor.
Option Strict On
Option Explicit On

Partial Public Class GlobalSettings
    Inherits BasePage

    Public Sub New()
    End Sub

End Class
