Option Strict On
Option Explicit On


Partial Public Class BusinessManagement_chart

    '''<summary>
    '''web control declaration
    '''</summary>
    '''<remarks>
    '''Must agree with .aspx file
    '''</remarks>
    Protected WithEvents cht_BusinessManagement As Global.System.Web.UI.DataVisualization.Charting.Chart
End Class
