''' <summary>
''' Runs a pop-up page where the user chooses which fields (date, project, employee or employee
''' group, duplicate handling, date increment or decrement) a paste-special operation should apply.
''' On first load it validates the session, builds the employee/vendor and employee-group lookup
''' tables into session state, and wires client scripts to the controls. Those session keys are the
''' same names the client-side GetItems calls pass, so the autocomplete boxes draw from them.
''' Changing the project rebuilds the employee/vendor table. OK packs every choice into one
''' delimited session string and then closes the window.
''' </summary>
Public Class Pastespecial
    Inherits System.Web.UI.Page
    Private pViewBy As String = "999"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A mismatch between the stored session ID and the current one means the session is not
        ' valid. Response.End stops the page, so no lookup tables get built.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' This is reset to 0 on every request. The onfocus script on the project box posts back
        ' only when this field holds 1.
        HiddenField1.Value = 0
        If Not Page.IsPostBack Then
            ' pViewBy keeps its default of "999" unless the query string supplies a viewby value.
            If Not Request.QueryString("viewby") Is Nothing Then  'When view link in Task List Date column clicked from Schedule Page
                pViewBy = Request.QueryString("viewby")
            End If
            ' The lookup tables must exist in session before the client autocomplete scripts
            ' attached below can query them.
            fp_PasteSpecialGetEmployeeVendorTable() 'Newly added to Solve the Chinese Char issue
            fp_SetControlAttributes()
            fp_FillDD()
            ' The date hint comes from the culture's short pattern, lowercased and shortened to a
            ' two-digit year. For example, "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy".
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            fp_AttachJavaScriptAttributes()
            chkPasteDate.Focus()
        ElseIf Request.Form(postEventSourceID).Equals("txt_PasteProjID") Then
            txt_PasteEmpID.Text = String.Empty
            fp_PasteSpecialGetEmployeeVendorTable()
        End If
    End Sub

    ''' <summary>
    ''' Makes the employee ID and employee group checkboxes mutually exclusive on the client, and
    ''' does the same for increment and decrement. Checking one unchecks the other and empties the
    ''' other's text box.
    ''' </summary>
    Private Sub fp_AttachJavaScriptAttributes()
        chkPasteEmpID.Attributes.Add("OnClick", "javascript:if (document.getElementById('chkPasteEmpID').checked){document.getElementById('chkPasteEG').checked=false;document.getElementById('txt_PasteEG').value='';} ")
        chkPasteEG.Attributes.Add("OnClick", "javascript:if (document.getElementById('chkPasteEG').checked){document.getElementById('chkPasteEmpID').checked=false;document.getElementById('txt_PasteEmpID').value='';}")
        ' Both day-count boxes accept only the keystrokes that NumericOnly allows.
        txtIncrDay.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtDecr.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        chkIncrTE.Attributes.Add("OnClick", "javascript:if (document.getElementById('chkIncrTE').checked){document.getElementById('chkDecr').checked=false;document.getElementById('txtDecr').value='';} ")
        chkDecr.Attributes.Add("OnClick", "javascript:if (document.getElementById('chkDecr').checked){document.getElementById('chkIncrTE').checked=false;document.getElementById('txtIncrDay').value='';}")
    End Sub

    ''' <summary>
    ''' Builds the employee/vendor list for the project currently typed. The list is filtered by the
    ''' user's session security flags and stored under the session key that the employee box's
    ''' GetItems call reads.
    ''' </summary>
    Private Sub fp_PasteSpecialGetEmployeeVendorTable()
        Dim dtClass As AJAXEngine.GetDataTables
        ' A "JET" provider selects the Access database type; any other value is treated as SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            dtClass = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            dtClass = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If
        dtClass.CurrentEmployeeID = String.Empty
        dtClass.CurrentProjectID = txt_PasteProjID.Text
        dtClass.CurrentUserLoggedIn = Session("gs_UserID")
        dtClass.EmpFilter = Session("gs_EmpFilter")
        dtClass.FiltersONOFF = True

        ' Falls back to 1000 rows when no session limit is set.
        If Session("MaximumRecords") IsNot Nothing Then
            dtClass.MaximumRecords = Session("MaximumRecords")
        Else
            dtClass.MaximumRecords = 1000
        End If

        dtClass.ProjectControl = CBool(Session("UseProjectCtrl"))
        dtClass.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
        dtClass.GetAllEmployeeData = Session("giTERUDNUrTEs")
        dtClass.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")
        dtClass.ProjectManagerSecurity = Session("gi_TEAllow_RUD_ProjMgrOnly")

        Session("pastespecial_employeevendortableAJAX") = dtClass.GetDataTable(BQENUMS.BQWS_TableName.EmpVen, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", 999)
    End Sub

    ''' <summary>
    ''' In each lookup box, typing a value that contains '[' clears the box before autocomplete
    ''' runs. The full-list image passes the session security flags and the current project and
    ''' employee text in its query string.
    ''' </summary>
    Private Sub fp_SetControlAttributes()
        'Attaching scripts to web controls
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/paste_special.htm',false)")
        txt_PasteProjID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'TcSVProjectTableAJAX',true)")
        txt_PasteProjID.Attributes.Add("autocomplete", "off")
        txt_PasteProjID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txt_PasteProjID')")
        ' The flts request parameter is forwarded unchanged to the full-list call as true or
        ' false. Any value other than "true" (case-insensitive), including none, gives false.
        If Not IsNothing(Request.Params("flts")) AndAlso Request.Params("flts").ToLower = "true" Then
            img_PasteProjID.Attributes.Add("OnClick", "javascript:GetFullList('frm=tc1&txtBx=2&ReqObj=0&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=' + document.getElementById('txt_PasteEmpID').value + '&CRul=True" & "&cPID=' + document.getElementById('txt_PasteProjID').value + '&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txt_PasteProjID&flts=true&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "&ProjMngr=" & Session("gi_TEAllow_RUD_ProjMgrOnly") & "','divFullList','txt_PasteProjID');")
        Else
            img_PasteProjID.Attributes.Add("OnClick", "javascript:GetFullList('frm=tc1&txtBx=2&ReqObj=0&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=' + document.getElementById('txt_PasteEmpID').value + '&CRul=True" & "&cPID=' + document.getElementById('txt_PasteProjID').value + '&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txt_PasteProjID&flts=false&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "&ProjMngr=" & Session("gi_TEAllow_RUD_ProjMgrOnly") & "','divFullList','txt_PasteProjID');")
        End If
        ' Focusing the project box triggers a server postback targeted at txt_PasteProjID.
        ' Page_Load recognizes that postback and refreshes the employee list.
        txt_PasteProjID.Attributes.Add("onfocus", "javascript:if(document.getElementById('HiddenField1').value==1) __doPostBack('txt_PasteProjID','');")

        txt_PasteEmpID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'pastespecial_employeevendortableAJAX',true)")
        txt_PasteEmpID.Attributes.Add("autocomplete", "off")
        txt_PasteEmpID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch',' txt_PasteEmpID')")
        If Not IsNothing(Request.Params("flts")) AndAlso Request.Params("flts").ToLower = "true" Then
            img_PasteEmpID.Attributes.Add("OnClick", "javascript:GetFullList('frm=tc1&txtBx=2&ReqObj=1&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=' + document.getElementById('txt_PasteEmpID').value + '&CRul=True" & "&cPID=' + document.getElementById('txt_PasteProjID').value + '&PC=" & Session("UseProjectCtrl") & "&ProjMngr=" & Session("gi_TEAllow_RUD_ProjMgrOnly") & "&reqtextbxName=txt_PasteEmpID&flts=true','divFullList','txt_PasteEmpID');")
        Else
            img_PasteEmpID.Attributes.Add("OnClick", "javascript:GetFullList('frm=tc1&txtBx=2&ReqObj=1&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=' + document.getElementById('txt_PasteEmpID').value + '&CRul=True" & "&cPID=' + document.getElementById('txt_PasteProjID').value + '&PC=" & Session("UseProjectCtrl") & "&ProjMngr=" & Session("gi_TEAllow_RUD_ProjMgrOnly") & "&reqtextbxName=txt_PasteEmpID&flts=false','divFullList','txt_PasteEmpID');")
        End If


        txt_PasteEG.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'pastespecial_employeegroupajax',true)")
        txt_PasteEG.Attributes.Add("autocomplete", "off")
        txt_PasteEG.Attributes.Add("onblur", "javascript:hideListbox('lstMatch',' txt_PasteEmpID')")
        If Not IsNothing(Request.Params("flts")) AndAlso Request.Params("flts").ToLower = "true" Then
            img_PasteEG.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=6&ReqObj=0&reqtextbxName=txt_PasteEG&flts=True','divFullList','txt_PasteEG');")
        Else
            img_PasteEG.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=6&ReqObj=0&reqtextbxName=txt_PasteEG&flts=false','divFullList','txt_PasteEG');")
        End If
        ' Checkbox captions use the customizable employee and project labels from the session.
        chkPasteEmpID.Text = Session("gs_Employee_CusLabels_0") & " ID"
        chkPasteProjID.Text = Session("gs_Project_CusLabels_0") & " ID"
        chkPasteEG.Text = Session("gs_Employee_CusLabels_0") & " Group ID"
    End Sub

    ''' <summary>
    ''' Builds the active, non-vendor employee group list for the group autocomplete, under the
    ''' session key used by txt_PasteEG. The display column joins ID and name; for example, group
    ''' "G1" named "Design" shows as "G1 |. Design".
    ''' </summary>
    Sub fp_FillDD()
        Dim dtData As DataTable
        Dim sSql As String = ""

        ' SQL Server concatenates with + and needs coalesce so that a null name does not null the
        ' whole string. The Access branch uses & instead.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            sSql = "SELECT  EGID AS ProjectID, EGID + ' |. ' + coalesce(EGName,'')  as ID "
        Else
            sSql = "SELECT EGID AS ProjectID, EGID & "" |. "" & EGName  as ID "
        End If
        sSql = sSql & " FROM EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup=0;"
        dtData = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), sSql, 1, 10, Session("MaximumRecords"), True)
        Session("pastespecial_employeegroupajax") = dtData

    End Sub


    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_Close()
    End Sub

    ''' <summary>
    ''' Closing happens on the client, through a script block emitted into the response.
    ''' </summary>
    Private Sub fp_Close()
        Page.ClientScript.RegisterClientScriptBlock(GetType(Pastespecial), "Alert Message", "<script language=Javascript> window.close(); </script>")
    End Sub

    ''' <summary>
    ''' Serializes the dialog's choices into a single session string of 16 fields separated by
    ''' Chr(254). The order is: seven checkbox flags (written as True or False), the paste date,
    ''' project ID, employee ID, group ID, increment days and decrement days, then the project name,
    ''' employee bill rate and employee cost rate. Any reader must split on Chr(254) in this exact
    ''' order.
    ''' </summary>
    Private Sub fp_PasteSpecialDetails()
        Dim g_chk_PasteDate As Boolean = False
        Dim g_chk_PasteProj As Boolean = False
        Dim g_chk_PasteEmployee As Boolean = False
        Dim g_chk_PasteEmployeeGroupID As Boolean = False
        Dim g_chk_IgnoreDup As Boolean = False
        Dim g_chk_IncrDate As Boolean = False
        Dim g_chk_DecrDate As Boolean = False


        If chkPasteDate.Checked = True Then  ' II. Incr.Day Paste Date
            g_chk_PasteDate = True
        End If
        If chkPasteProjID.Checked = True Then
            g_chk_PasteProj = True
        End If
        If chkPasteEmpID.Checked = True Then
            g_chk_PasteEmployee = True
        End If
        If chkPasteEG.Checked = True Then
            g_chk_PasteEmployeeGroupID = True
        End If
        If chkIgnoreDupes.Checked = True Then
            g_chk_IgnoreDup = True
        End If
        If chkIncrTE.Checked = True Then
            g_chk_IncrDate = True
        End If
        If chkDecr.Checked = True Then
            g_chk_DecrDate = True
        End If
        ' Single quotes in the typed IDs are doubled so that they stay inside the SQL literal.
        Dim sProdNamevalue As String = gf_ExecuteQueryScalar("select projectname from project where projectid='" & txt_PasteProjID.Text.Replace("'", "''") & "'", Session("CnGlobal"))
        Dim sEmpBillRate As String = gf_ExecuteQueryScalar("select EmpBillRate from Employee where EmployeeID='" & txt_PasteEmpID.Text.Replace("'", "''") & "'", Session("CnGlobal"))
        Dim sEmpCostRate As String = gf_ExecuteQueryScalar("select EmpCostRate from Employee where EmployeeID='" & txt_PasteEmpID.Text.Replace("'", "''") & "'", Session("CnGlobal"))

        ' Text fields are copied as typed. An empty box still yields an empty field, so the field
        ' count stays at 16.
        Session("pastespecial_okdetails") = g_chk_PasteDate & "" & Chr(254) & "" & g_chk_PasteProj & "" & Chr(254) & "" & g_chk_PasteEmployee & "" & Chr(254) & "" & g_chk_PasteEmployeeGroupID & "" & Chr(254) & "" & g_chk_IgnoreDup & "" & Chr(254) & "" & g_chk_IncrDate & "" & Chr(254) & "" & g_chk_DecrDate & "" & Chr(254) & "" & txt_calPasteDate.Text & "" & Chr(254) & "" & txt_PasteProjID.Text & "" & Chr(254) & "" & txt_PasteEmpID.Text & "" & Chr(254) & "" & txt_PasteEG.Text & "" & Chr(254) & "" & txtIncrDay.Text & "" & Chr(254) & "" & txtDecr.Text & "" & Chr(254) & "" & sProdNamevalue & "" & Chr(254) & "" & sEmpBillRate & "" & Chr(254) & "" & sEmpCostRate

    End Sub

    ''' <summary>
    ''' The choices are written to session before the script runs. The window then closes and asks
    ''' the opener to refresh; if that call throws, it just closes.
    ''' </summary>
    Protected Sub LnkOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkOk.Click
        fp_PasteSpecialDetails()
        Page.ClientScript.RegisterClientScriptBlock(GetType(Pastespecial), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
    End Sub

    'for existing timesheets, if change or filled project id if any other data filled already, the data should be lost, find the changed fields and clear them
    Private Sub txt_PasteProjID_TextChanged(sender As Object, e As EventArgs) Handles txt_PasteProjID.TextChanged
        ' Any change to the project ID rebuilds the employee/vendor list, so employee autocomplete
        ' matches the new project.
        fp_PasteSpecialGetEmployeeVendorTable() 'Newly added to Solve the Chinese Char issue
    End Sub

End Class
