Imports System.Web.UI.WebControls
Imports System.Data.OleDb

''' <summary>
''' The write-up / write-down window that BR's WUD link opens: the billable time entries of the
''' project and date range BR leaves in Session("BR_TEDProjectID"), BR_WUDDateFrom and BR_WUDDateTo,
''' held by this billing review (BR_SessionGUID), the rows BR counts before it opens the window.
''' Each entry's WUD (the factor its amount is billed at, 1 for none) is edited and saved, as
''' TEDetails edits hours and rates.
''' </summary>
Public Class EditWUD
    Inherits BasePage

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            mdlGProc.gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Not Page.IsPostBack Then
            fp_PopulateGrid()
        End If
        If Session("AllowUpdate_BR") = False Then lnkSave.Enabled = False
    End Sub

    Private Sub fp_PopulateGrid()
        Dim dtEntries As New DataTable
        Dim SQL As String = "SELECT TEID, TEDate, EmployeeID, ActivityID, TEHours, TEBillRate, WUD, (TEBillRate*TEHours*WUD) AS TEAmount FROM TimeEntry "
        SQL &= "WHERE TEBillStatus='L' AND BRID=? AND ProjectID=? AND TEPosted=-1 AND TEBill=-1 AND TEDate BETWEEN ? AND ? ORDER BY TEDate;"
        Using daEntries As New OleDbDataAdapter(SQL, CType(Session("cnGlobal"), OleDbConnection))
            daEntries.SelectCommand.Parameters.AddWithValue("?", Guid.Parse(Session("BR_SessionGUID").ToString))
            daEntries.SelectCommand.Parameters.AddWithValue("?", Server.HtmlDecode(Session("BR_TEDProjectID").ToString))
            daEntries.SelectCommand.Parameters.AddWithValue("?", CDate(Session("BR_WUDDateFrom")))
            daEntries.SelectCommand.Parameters.AddWithValue("?", CDate(Session("BR_WUDDateTo")))
            daEntries.Fill(dtEntries)
        End Using
        gridWUD.DataSource = dtEntries
        gridWUD.DataBind()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        For Each giRow As DataGridItem In gridWUD.Items
            If Not IsNumeric(CType(giRow.FindControl("txtWUD"), TextBox).Text) Then
                Alert.Show("Please enter a valid Write-Up / Write-Down for every entry.", "", False, "", Page.Title)
                Exit Sub
            End If
        Next
        For Each giRow As DataGridItem In gridWUD.Items
            Using cmdWUD As New OleDbCommand("UPDATE TimeEntry SET WUD=? WHERE TEID=?", CType(Session("cnGlobal"), OleDbConnection))
                cmdWUD.Parameters.AddWithValue("?", CDbl(CType(giRow.FindControl("txtWUD"), TextBox).Text))
                cmdWUD.Parameters.AddWithValue("?", gridWUD.DataKeys(giRow.ItemIndex))
                cmdWUD.ExecuteNonQuery()
            End Using
        Next
        fp_PopulateGrid()
    End Sub

    Private Sub LinkReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkReturn.Click
        Session("BR_TEDProjectID") = Nothing
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(EditWUD), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
    End Sub

End Class
