''' <summary>
''' Base of the WebSuite pages. It holds what the pages call on MyBase beyond System.Web.UI.Page.
''' </summary>
Partial Public Class BasePage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Reads the reports folder from the settings file into Session("ReportsPath") and returns it.
    ''' </summary>
    Public Function gf_GetReportsDirectory() As String
        Session("ReportsPath") = ff_GetSettings("APPSETTINGS", "ReportsPath", Session("gs_SettingPath"))
        Return Session("ReportsPath")
    End Function

End Class
