' Just before the page renders, this handler settles the employee box, the view mode, the
' client-side lookup scripts and the totals panel. It refreshes the project-control flag in
' session, and it may lock the employee box to the signed-in user. It then chooses the view index
' from the Employee table's isSub column. Next it attaches onclick scripts to three lookup buttons
' that call GetFullList with a query string built from session flags, the current employee and the
' filter checkbox. Last, it places and shows or hides the totals panel by grid row count and
' browser, and copies lnkPrint's enabled state to five print links.
Imports System.Web
Imports System.Web.UI
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Web.HttpRequest


Partial Public Class TimeExpense_SimpleEL
    Inherits BasePage

#Region "Event Handlers"

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' UseProjectCtrl is recomputed only when a temporary project ID is in session; otherwise
        ' it keeps its earlier value, which feeds the PC parameter of every lookup script below.
        If Session("SEL_TempProjectID_PC") IsNot Nothing Then
            Session("UseProjectCtrl") = mdlTimeExpense.gf_IsProjectControlON(Session("SEL_TempProjectID_PC").ToString().Trim(), CType(Session("cnGlobal"), OleDbConnection))
        End If

        ' The user ID is uppercased before the comparison, so SUPERVISOR in any casing, and a
        ' blank user ID, skip these restrictions.
        If (Session("gs_UserID") <> "") And (Session("gs_UserID").ToString().ToUpper <> "SUPERVISOR") Then
            If Session("giELReadAllEmpData") = False Then
                ' Employee managers may choose other employees; anyone else gets their own ID in
                ' the box, made read-only, so lookups are scoped to them.
                If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                    txtEmpProj.Enabled = True
                Else
                    txtEmpProj.Text = Session("gs_UserID")
                    txtEmpProj.ReadOnly = True
                End If
            End If
        End If

        Dim cEmpID As String = String.Empty
        Dim cProject As String = String.Empty

        ' This is read after the lock above, so a restricted user's own ID becomes the cEID
        ' parameter; cProject stays empty, so cPID is blank for employee and project lookups.
        cEmpID = txtEmpProj.Text
        cProject = ""

        If (Session("gs_UserID") <> "") And (Session("gs_UserID").ToString().ToUpper <> "SUPERVISOR") Then
            ' Single quotes are doubled so an ID containing an apostrophe stays inside the SQL
            ' literal.
            Dim strEmpStatus As String = "SELECT isSub FROM Employee WHERE EmployeeID='" + txtEmpProj.Text.Replace("'", "''") + "';"
            Dim EmpStatus As String = mdlGDataAccess.gf_ExecuteQueryScalar(strEmpStatus, CType(Session("cnGlobal"), OleDbConnection))

            ' An empty result leaves the current view untouched; "0" selects index 0 and any other
            ' value selects index 1.
            If EmpStatus <> "" Then
                If EmpStatus = "0" Then
                    cmbViewBy.SelectedIndex = 0
                Else
                    cmbViewBy.SelectedIndex = 1
                End If
            End If
        End If

        ' The two branches differ only in the label text and the ReqObj value (0 or 2) passed to
        ' GetFullList.
        If cmbViewBy.SelectedIndex = 0 Then
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=1&ReqObj=0&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") _
                                                & "&cEID=" & HttpUtility.UrlEncode(cEmpID) & "&CRul=" & True _
                                                & "&cPID=" & HttpUtility.UrlEncode(cProject) _
                                                & "&PC=" & Session("UseProjectCtrl") _
                                                & "&reqtextbxName=" & "txtEmpProj" _
                                                & "&flts=" & chkFilters.Checked & "','divFullList','txtEmpProj')")
            ' The JavaScript string breaks out to concatenate currentProjectCell at click time, so
            ' the pick lands in whichever grid cell is active; the script also sets HiddenF1 to 1
            ' and returns false to cancel the postback.
            lstProject.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=2&ReqObj=0&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") _
                                                & "&cEID=" & HttpUtility.UrlEncode(cEmpID) & "&CRul=" & True _
                                                & "&cPID=" & HttpUtility.UrlEncode(cProject) _
                                                & "&PC=" & Session("UseProjectCtrl") _
                                                & "&reqtextbxName=" & "' + currentProjectCell + '" _
                                                & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") _
                                                & "&ProjMngr=" & Session("gi_ELAllow_RUD_ProjMgrOnly") & "','divFullList', currentProjectCell);document.getElementById('HiddenF1').value=1;return false;")
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=1&ReqObj=2&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") _
                                                & "&cEID=" & HttpUtility.UrlEncode(cEmpID) & "&CRul=" & True _
                                                & "&cPID=" & HttpUtility.UrlEncode(cProject) _
                                                & "&PC=" & Session("UseProjectCtrl") _
                                                & "&reqtextbxName=" & "txtEmpProj" _
                                                & "&flts=" & chkFilters.Checked & "' ,'divFullList','txtEmpProj')")
            lstProject.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=2&ReqObj=2&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") _
                                                & "&cEID=" & HttpUtility.UrlEncode(cEmpID) & "&CRul=" & True _
                                                & "&cPID=" & HttpUtility.UrlEncode(cProject) _
                                                & "&PC=" & Session("UseProjectCtrl") _
                                                & "&reqtextbxName=" & "' + currentProjectCell + '" _
                                                & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") _
                                                & "&ProjMngr=" & Session("gi_ELAllow_RUD_ProjMgrOnly") & "','divFullList',currentProjectCell);document.getElementById('HiddenF1').value=1;return false;")
        End If

        ' ReqObj here is the view index itself (0 or 1), not the fixed 0 or 2 above. cPID comes
        ' from currentProjectValue on the client, URL-encoded, so the expense list follows the
        ' active row's project.
        lstExpense.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=4&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") _
                                            & "&cEID=" & HttpUtility.UrlEncode(cEmpID) & "&CRul=" & True _
                                            & "&cPID=' + encodeURIComponent(currentProjectValue) + '" _
                                            & "&PC=" & Session("UseProjectCtrl") _
                                            & "&reqtextbxName=" & "' + currentExpenseCell + '" _
                                            & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") _
                                            & "&PConEcSecurity=" & Session("giEL_ApplyPConEC") _
                                            & "','divFullList',currentExpenseCell);return false;")

        Dim height As String = ""
        ' The browser name is uppercased so the cases below match regardless of casing.
        Dim sBrowserType As String = Request.Browser.Browser.ToString.ToUpper

        Select Case sBrowserType
            Case "IE", "FIREFOX"
                ' The integer result is stored as a string; for example, 10 rows in IE gives 215 +
                ' 10 * 25 = 465, so the panel top becomes 465px.
                height = 215 + gridELSimple.Rows.Count * 25
            Case "APPLEMAC-SAFARI"
                height = 215 + gridELSimple.Rows.Count * 27
            Case "CHROME"
                ' Chrome uses a larger base and row height; for example, 10 rows gives 220 + 270 =
                ' 490.
                height = 220 + gridELSimple.Rows.Count * 27
            Case Else
                height = 215 + gridELSimple.Rows.Count * 25
        End Select

        pnlTotal.Style("top") = height & "px"

        ' When DoNotShowTotalsSys is True, it overrides the checkbox: the box is disabled and
        ' unchecked, and the panel is hidden through both visibility and display. When the setting
        ' is False or unset, the checkbox decides.
        If Session("DoNotShowTotalsSys") IsNot Nothing Then
            If Session("DoNotShowTotalsSys") = True Then
                chkShowTotals.Enabled = False
                chkShowTotals.Checked = False
                pnlTotal.Style("visibility") = "hidden"
                pnlTotal.Style("display") = "none"

            Else
                If chkShowTotals.Checked = True Then
                    pnlTotal.Style("visibility") = "visible"
                    pnlTotal.Style("display") = "block"

                Else
                    ' Only display is cleared here, and any visibility value set earlier is left
                    ' as it was.
                    pnlTotal.Style("display") = "none"
                End If
            End If
        Else
            If chkShowTotals.Checked = True Then
                pnlTotal.Style("visibility") = "visible"
                pnlTotal.Style("display") = "block"

            Else
                pnlTotal.Style("display") = "none"
            End If
        End If

        ' The five extra print links follow whatever enabled state lnkPrint was given before this
        ' handler ran.
        lnkPrintEL1.Enabled = lnkPrint.Enabled
        lnkPrintEL2.Enabled = lnkPrint.Enabled
        lnkPrintEL3.Enabled = lnkPrint.Enabled
        lnkPrintEL4.Enabled = lnkPrint.Enabled
        lnkPrintEL5.Enabled = lnkPrint.Enabled

    End Sub
#End Region

End Class
