Option Strict On
Option Explicit On


Partial Public Class wbFrmLogin
End Class
