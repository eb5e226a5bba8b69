Option Strict On
Option Explicit On

Partial Public Class GlobalSettings
    Inherits BasePage
    
End Class
