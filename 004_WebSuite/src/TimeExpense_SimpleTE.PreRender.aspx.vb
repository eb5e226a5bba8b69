' Page_PreRender sets up the time and expense entry page just before it renders. It refreshes the
' project-control flag in session and locks or opens the employee box according to session
' permissions. It then looks up whether the entered ID is an employee or a vendor, and uses that
' to set cmbViewBy. The label and the GetFullList onclick handlers are built from that choice, so
' the lookup must come first. Finally it places the totals panel below the grid and shows or hides
' the totals panel and the print links.
Imports System.Data.OleDb

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        'do not show project control function if it is not on
        If (Session("STC_TempProjectID_PC") IsNot Nothing) Then
            ' The result is kept in session so the PC parameter of every GetFullList handler below
            ' follows the current temporary project; when no such project ID is present, the
            ' earlier session value stays.
            Session("UseProjectCtrl") = gf_IsProjectControlON(Session("STC_TempProjectID_PC").ToString.Trim, CType(Session("cnGlobal"), OleDbConnection))
        End If

        ' This applies only to a signed-in user who is not the supervisor (compared without case)
        ' and whose giTERUDNUrTEs flag is False; the EmpMNGR flag decides between a free choice of
        ' employee and being fixed to one's own ID.
        If Session("gs_UserID") <> "" AndAlso UCase(Session("gs_UserID").ToString) <> "SUPERVISOR" AndAlso Session("giTERUDNUrTEs") = False Then
            If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                txtEmpProj.Enabled = True
                lstcmbEmp1.Visible = True
            Else
                txtEmpProj.Text = Session("gs_UserID")
                txtEmpProj.ReadOnly = True
            End If
        End If

        ' Determine Employee/Vendor Selected in previous Page ; So that we can pass it to the all functionality 
        Dim txtEmp As String = String.Empty
        Dim txtProj As String = String.Empty
        txtEmp = txtEmpProj.Text
        ' txtProj stays empty, so cPID is always empty in the employee and project handlers; the
        ' activity handler takes the project from currentProjectValue in the browser instead.
        txtProj = ""

        If Session("gs_UserID") <> "" AndAlso UCase(Session("gs_UserID").ToString) <> "SUPERVISOR" Then
            ' Single quotes are doubled so the typed ID fits inside the SQL string literal.
            Dim gs_SQL As String = "SELECT isSub FROM Employee WHERE EmployeeID='" & txtEmpProj.Text.Replace("'", "''") & "';"
            Dim isSub As String = gf_ExecuteQueryScalar(gs_SQL, CType(Session("cnGlobal"), OleDbConnection))
            ' An empty result leaves cmbViewBy unchanged; "0" selects index 0 and any other
            ' non-empty value selects index 1.
            If isSub <> "" Then
                If isSub = "0" Then
                    cmbViewBy.SelectedIndex = 0
                Else
                    cmbViewBy.SelectedIndex = 1
                End If
            End If
        End If


        ' The two branches differ in label text and ReqObj (0 for index 0, 2 for index 1); any
        ' other index attaches neither handler and leaves the label as it was.
        If cmbViewBy.SelectedIndex = 0 Then
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=1&ReqObj=0&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & HttpUtility.UrlEncode(txtEmp) & "&CRul=True" & "&cPID=" & HttpUtility.UrlEncode(txtProj) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=" & "txtEmpProj" & "&flts=" & chkFilters.Checked & "', 'divFullList','txtEmpProj')")
            ' reqtextbxName and the target come from currentProjectCell when the click happens,
            ' not at render; the handler sets HiddenF1 to 1 and returns false to cancel the
            ' control's own click action.
            lstProject.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=2&ReqObj=0&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & HttpUtility.UrlEncode(txtEmp) & "&CRul=True" & "&cPID=" & HttpUtility.UrlEncode(txtProj) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=' + encodeURIComponent(currentProjectCell) + '" & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "&ProjMngr=" & Session("gi_TEAllow_RUD_ProjMgrOnly") & "','divFullList', currentProjectCell);document.getElementById('HiddenF1').value=1;return false;")
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=1&ReqObj=2&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & HttpUtility.UrlEncode(txtEmp) & "&CRul=True" & "&cPID=" & HttpUtility.UrlEncode(txtProj) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=" & "txtEmpProj" & "&flts=" & chkFilters.Checked & "' ,'divFullList','txtEmpProj')")
            lstProject.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=2&ReqObj=2&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & HttpUtility.UrlEncode(txtEmp) & "&CRul=True" & "&cPID=" & HttpUtility.UrlEncode(txtProj) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=' + encodeURIComponent(currentProjectCell) + '" & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "&ProjMngr=" & Session("gi_TEAllow_RUD_ProjMgrOnly") & "','divFullList',currentProjectCell);document.getElementById('HiddenF1').value=1;return false;")
        End If

        ' ReqObj here is the raw SelectedIndex (0 or 1), not the 0/2 codes used in the branches
        ' above; session flags are written in with their default string form.
        lstActivity.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=3&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & HttpUtility.UrlEncode(txtEmp) & "&CRul=True" & "&cPID=' + encodeURIComponent(currentProjectValue) + '&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=' + currentActivityCell + '" & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "&PConEcSecurity=" & Session("giTE_ApplyPConEC") & "&ProjMngr=" & Session("gi_TEAllow_RUD_ProjMgrOnly") & "','divFullList',currentActivityCell);return false;")

        Dim topCoordinate As String
        topCoordinate = ""
        Dim browser As String
        browser = Request.Browser.Browser.ToString.ToUpper
        ' The browser name is upper-cased before matching; for example, Chrome with 4 grid rows
        ' gives 220 + 4 × 27 = 328, so top becomes "328px".
        Select Case browser
            Case "IE", "FIREFOX"
                topCoordinate = 215 + (gridTESimple.Rows.Count * 25)
            Case "APPLEMAC-SAFARI"
                topCoordinate = 215 + (gridTESimple.Rows.Count * 27)
            Case "CHROME"
                topCoordinate = 220 + (gridTESimple.Rows.Count * 27)
            Case Else
                topCoordinate = 215 + (gridTESimple.Rows.Count * 25)
        End Select

        pnlTotal.Style.Item("top") = topCoordinate & "px"
        ' The system setting overrides the user's checkbox; when it is missing or False, the
        ' checkbox alone decides, and unchecking sets only display to none.
        If Not Session("DoNotShowTotalsSys") Is Nothing Then
            If Session("DoNotShowTotalsSys") = True Then ' this setting is coming from system setup. disable the totals option completely and hide the totals panel. 
                chkShowTotals.Enabled = False
                chkShowTotals.Checked = False
                pnlTotal.Style.Item("visibility") = "hidden"
                pnlTotal.Style.Item("display") = "none"
            Else
                If chkShowTotals.Checked = True Then
                    pnlTotal.Style.Item("visibility") = "visible"
                    pnlTotal.Style.Item("display") = "block"
                Else
                    pnlTotal.Style.Item("display") = "none"
                End If
            End If
        Else
            If chkShowTotals.Checked = True Then
                pnlTotal.Style.Item("visibility") = "visible"
                pnlTotal.Style.Item("display") = "block"
            Else
                pnlTotal.Style.Item("display") = "none"
            End If
        End If
        ' All ten print links copy lnkPrint's enabled state, so enabling or disabling lnkPrint
        ' before PreRender carries over to every one of them.
        lnkPrintSV1.Enabled = lnkPrint.Enabled
        lnkPrintSV2.Enabled = lnkPrint.Enabled
        lnkPrintSV3.Enabled = lnkPrint.Enabled
        lnkPrintSV4.Enabled = lnkPrint.Enabled
        lnkPrintSV5.Enabled = lnkPrint.Enabled
        lnkPrintSV6.Enabled = lnkPrint.Enabled
        lnkPrintSV7.Enabled = lnkPrint.Enabled
        lnkPrintSV8.Enabled = lnkPrint.Enabled
        lnkPrintSV9.Enabled = lnkPrint.Enabled
        lnkPrintSV10.Enabled = lnkPrint.Enabled
    End Sub

End Class
