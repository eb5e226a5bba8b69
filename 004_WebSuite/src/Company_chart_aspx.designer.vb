Option Strict On
Option Explicit On


Partial Public Class Company_chart_aspx

    '''<summary>
    '''web control declaration
    '''</summary>
    '''<remarks>
    '''Must agree with .aspx file
    '''</remarks>
    Protected WithEvents cht_Company As Global.System.Web.UI.DataVisualization.Charting.Chart
End Class
