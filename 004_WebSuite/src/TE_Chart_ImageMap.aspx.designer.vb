'''<summary>
'''TE_Chart_ImageMap class.
'''</summary>
'''<remarks>
'''Auto-generated class.
'''</remarks>
Partial Public Class TE_Chart_ImageMap

    '''<summary>
    '''cht_TE control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cht_TE As Global.System.Web.UI.DataVisualization.Charting.Chart
End Class
