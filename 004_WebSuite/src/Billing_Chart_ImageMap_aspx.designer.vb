Option Strict On
Option Explicit On


Partial Public Class Billing_Chart_ImageMap

    '''<summary>
    '''web control declaration
    '''</summary>
    '''<remarks>
    '''Must agree with .aspx file
    '''</remarks>
    Protected WithEvents cht_Billing As Global.System.Web.UI.DataVisualization.Charting.Chart
End Class
