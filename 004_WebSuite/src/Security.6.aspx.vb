' The Security page's Load (events.md), written from what its pieces leave to it: fp_GetSecurity,
' AddControlAttributes and ApplyToolTips are called nowhere else, FromEmployeeSecurityLink is read
' but set nowhere (the employee form opens the page with FromEmployee=True&EmployeeID=...), and
' ddShowList_SelectedIndexChanged loads the module grid for the name it puts in txtEmployee. The
' module and access tables are page fields made empty with each request, so their columns are
' given here, in the order and names their fillers use (MODID, MODNAME, Rights as in the saves;
' the access table's caption between), and the sort order the module grid reads starts ascending.
Partial Class Security
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        f_DtModule.Columns.Add("MODID", GetType(String))
        f_DtModule.Columns.Add("MODNAME", GetType(String))
        f_DtModule.Columns.Add("Rights", GetType(Boolean))
        f_DtAccessName.Columns.Add("MODID", GetType(String))
        f_DtAccessName.Columns.Add("MODNAME", GetType(String))
        f_DtAccessName.Columns.Add("CAPTION", GetType(String))
        f_DtAccessName.Columns.Add("Rights", GetType(Boolean))
        If Session("fs_SecSortOrder") Is Nothing Then Session("fs_SecSortOrder") = "ASC"

        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        fp_GetSecurity(Session("gs_UserID"))

        If Not Page.IsPostBack Then
            AddControlAttributes()
            ApplyToolTips()
            Dim lsEmployeeID As String = Request.QueryString("EmployeeID") & ""
            Session("FromEmployeeSecurityLink") = (Request.QueryString("FromEmployee") & "" <> "" AndAlso lsEmployeeID <> "")
            ddShowList_SelectedIndexChanged(Nothing, Nothing)
            If Session("FromEmployeeSecurityLink") = True Then
                txtEmployee.Text = lsEmployeeID
                txtEmployee_TextChanged(Nothing, Nothing)
            End If
        End If
    End Sub

End Class
