' Members that the pages call on their base page, copied from the Report Center's MoreReports page
' (005_GaltaRo/src/MoreReports.ReportTrees.aspx.vb), where the same lock-screen members stand.
Partial Public Class BasePage

#Region "  Lock screen After click "
    Public Sub LockScreenAfterClick(ByVal wc As System.Web.UI.WebControls.WebControl, ByVal message As String)
        Me.AddLockScreenScript()
        ' The single quotes are escaped because the message is placed inside a single-quoted
        ' JavaScript string literal.
        wc.Attributes("onclick") = String.Format("skm_LockScreen('{0}');", message.Replace("'", "\'"))
    End Sub

    '   Add The script for Lock Screen after click
    Private Sub AddLockScreenScript()
        ' The include and the lock-screen divs are registered together under one key, so each is
        ' written only once per page however many controls call this.
        If Not ClientScript.IsClientScriptIncludeRegistered("skm_LockScreen") Then
            ClientScript.RegisterClientScriptInclude("skm_LockScreen", Page.ResolveUrl("~/_JSScript/LockScreen.js?version=1.0"))
            ClientScript.RegisterClientScriptBlock(Me.GetType(), "skm_LockScreen_divs", "<div id=""skm_LockBackground"" class=""LockOff""></div><div id=""skm_LockPane"" class=""LockOff""><div id=""skm_LockPaneText"">&nbsp;</div></div>", False)
        End If
    End Sub
#End Region

End Class
