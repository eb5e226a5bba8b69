' Runs InitializeComponent, whose body is empty, whenever the page raises its Init event, through
' the Handles clause.
Partial Public Class UserPreference
    Inherits System.Web.UI.Page

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
    End Sub

#Region "Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init"
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        InitializeComponent()
    End Sub
#End Region

End Class
