Imports System.Data.OleDb

' The result page of Find (Wbfrm_Find): runs the search that Find leaves in Session("sSQl") and
' Session("ls_criteria") and lists the rows found. The first column of each row links to its
' record through Session("FindURLPart1") & ID & Session("FindURLPart2"); for a client contact
' (FindURLPart1 "ClientContactFromFind") the link opens the contact with its client.
Partial Public Class Wbfrm_result
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A stored session ID that differs from the current one counts as an expired session, and
        ' Response.End stops the page so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        If Session("MainSecurity_Find") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If
        ' Appending "" turns a missing session value into an empty string, so both a null and an
        ' empty query send the user back to Find.
        If Session("sSQl") & "" = "" Then Response.Redirect("Wbfrm_Find.aspx")

        ' The query runs only on the first load, not on postbacks from the two links.
        If Not IsPostBack Then
            fp_FillResult()
        End If
    End Sub

    Private Sub fp_FillResult()
        ' The search text is the base SQL followed by the criteria string, with MaximumRecords
        ' passed along.
        Dim ldt_Result As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("sSQl") & Session("ls_criteria"), 0, 10, CInt(Session("MaximumRecords")), True)
        ' With no table or zero rows, the grid is hidden and only the message shows.
        If ldt_Result Is Nothing OrElse ldt_Result.Rows.Count = 0 Then
            lblStatus.Text = "No matching records found."
            gridResult.Visible = False
            Exit Sub
        End If
        lblStatus.Text = ldt_Result.Rows.Count & " record(s) found."
        gridResult.DataSource = ldt_Result
        gridResult.DataBind()
    End Sub

    Private Sub gridResult_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridResult.ItemDataBound
        ' Header, footer and other item types are skipped, so only data rows get a link.
        If e.Item.ItemType <> ListItemType.Item And e.Item.ItemType <> ListItemType.AlternatingItem Then Exit Sub
        Dim lrw_Row As DataRowView = CType(e.Item.DataItem, DataRowView)
        Dim ls_ID As String = lrw_Row(0).ToString
        Dim ls_URL As String
        If Session("FindURLPart1") & "" = "ClientContactFromFind" Then
            ' Each value is URL-escaped and then JavaScript-string-encoded because it sits inside
            ' a javascript: string. For client contacts, the result must have a ClientID column.
            ls_URL = "javascript: parent.pageLoadfromTabs('Client/ClientContact.aspx?cliID=" & HttpUtility.JavaScriptStringEncode(Uri.EscapeDataString(lrw_Row("ClientID") & "")) & "&CliConID="
        Else
            ls_URL = Session("FindURLPart1") & ""
        End If
        ls_URL = ls_URL & HttpUtility.JavaScriptStringEncode(Uri.EscapeDataString(ls_ID)) & Session("FindURLPart2")
        ' The cell text is replaced by an anchor, with the URL attribute-encoded and the ID
        ' HTML-encoded.
        e.Item.Cells(0).Text = "<a href=""" & HttpUtility.HtmlAttributeEncode(ls_URL) & """>" & HttpUtility.HtmlEncode(ls_ID) & "</a>"
    End Sub

    Private Sub lnkNewSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewSearch.Click
        Response.Redirect("Wbfrm_Find.aspx")
    End Sub

    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Wbfrm_result), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")
    End Sub

End Class
