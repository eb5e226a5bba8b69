' Prepares the estimate page's controls just before rendering. It wires client script for the
' lookup lists, autocomplete text boxes and popup windows, and sets which toolbar links are
' enabled and visible from the estimate status, session permission flags and the edit panel's
' display style. It then renders custom fields for the current mode and copies several session
' values into ViewState. Two click handlers toggle collapsible panels through a shared helper, and
' a private function emails the estimate details report for the selected estimate.
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Drawing

Partial Class Estimate
    Inherits BasePage


    Protected Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender

        ' When both query values match, nothing below runs for this request: no script is
        ' attached, no link states change and no session values reach ViewState.
        If Not Request.QueryString("ProjectToEstimate") Is Nothing AndAlso Request.QueryString("ProjectToEstimate") = "true" AndAlso _
        Not Request.QueryString("pType") Is Nothing AndAlso Request.QueryString("pType") = "Main" Then
            Exit Sub
        End If


        lnkbtnshowbudget.Attributes.Add("href", "javascript:OpenPageFrmEstimate('../Budget/Budget.aspx?BgtCalledFrm=Estimate','Budget')")
        ' Setting Hidden2 to 1 after a full-list pick arms the text box's onfocus handler, which
        ' then posts back so the chosen value is processed on the server.
        lstact.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=3&ReqObj=&CRul=True&flts=False&SkipEmployeeControl=" & Session("giEstimate_SkipEmployeeControl") & "','divFullList','txtact');document.getElementById('Hidden2').value=1;return false;")
        lstexp.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=4&ReqObj=&CRul=True&flts=False&SkipEmployeeControl=" & Session("giEstimate_SkipEmployeeControl") & "','divFullList','txtExp');document.getElementById('Hidden2').value=1;return false;")

        lstEmp.Attributes.Add("onclick", "javascript:GetFullList('txtBx=2&ReqObj=1&showConsultants=" & True & "&flts=" & False & "','divFullList','txtcreatedby');return false;")
        ' The postback fires only after Hidden2 was set to 1 by a full-list click, so ordinary
        ' focusing does not post back.
        txtact.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtact','');")
        txtExp.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtExp','');")
        txtact.Attributes.Add("onblur", "javascript:hideListboxEstimate('lstMatch','txtact')")
        txtact.Attributes.Add("onkeyup", "javascript:GetItemsEstimate(this,'lstMatch',event)")
        txtact.Attributes.Add("autocomplete", "off")
        txtExp.Attributes.Add("onblur", "javascript:hideListboxEstimate('lstMatch','txtExp')")
        txtExp.Attributes.Add("onkeyup", "javascript:GetItemsEstimate(this,'lstMatch',event)")
        txtExp.Attributes.Add("autocomplete", "off")
        txtcreatedby.Attributes.Add("onkeyup", "javascript:GetItemsEstimate(this,'lstMatch',event)")
        txtcreatedby.Attributes.Add("autocomplete", "off")

        txtcreatedby.Attributes.Add("onblur", "javascript:hideListboxEstimate('lstMatch','txtcreatedby')")

        ' Invoicing and assigning are only possible for Active estimates. Assigning also needs the
        ' ViewState flag; a missing flag is Nothing, which Convert.ToBoolean turns into False.
        If ddStatus.SelectedValue.Trim = "Active" Then
            lnkInvoice.Enabled = True
            lnkAssign.Enabled = Convert.ToBoolean(ViewState("AllowAssigntoProjects_Estimate"))
            lnkInvoice.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Billing/ManualInvoice.aspx?EstimateID=" & ddEstimateId.SelectedValue.Trim & "&BgtCalledFrm=Estimate','CreateInvoice','status=0,top=100,left=50,toolbar=0,scrollbars=1,resizable=1,width=900');Nwnd.focus();")
            If lnkAssign.Enabled Then
                lnkAssign.Attributes.Add("onclick", "goToAssign(); return false")
            End If
        Else
            lnkInvoice.Enabled = False
            lnkAssign.Enabled = False
        End If

        If ddEstimateId.Items.Count > 0 Then
            ' The confirmation is attached only when the file count is 0; a missing ViewState
            ' entry also compares equal to 0 here. The script cancels the click outright while
            ' cmdDeletEstimate is disabled.
            If Me.ViewState("LnkFileCount") = 0 Then
                lnkDeleteEstimate.Attributes.Add("onclick", "javascript:if(document.getElementById('cmdDeletEstimate').disabled==true){return false;} else{ return confirm('Are you sure you want to delete this " & Session("Estimate_CustomLabel") & "?');}")
            End If
        Else
            ' With no estimates in the list, the delete link loses its confirmation script.
            lnkDeleteEstimate.Attributes.Remove("onclick")
        End If
        If Session("AllowAddNew_Estimate") = True Then
            ' The browser URL-decodes a javascript: href before running it, so each % is escaped
            ' again to survive that step. For example, "A&B" becomes "A%26B", then "A%2526B",
            ' which the href decodes back to "A%26B" in the window.open URL.
            Dim ls_CreatedByParam As String = HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(txtcreatedby.Text.Trim)).Replace("%", "%25")
            lnkNew.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Estimate/NewEstimate.aspx?CreatedBy=" & ls_CreatedByParam & "','AddNewEstimate','status=0,top=300,left=250,toolbar=0,height=230,scrollbars=0,resizable=0, width=460');Nwnd.focus();")
        Else
            lnkNew.Attributes.Remove("href")
        End If

        ' Save and Update are never offered together. An approved estimate can be updated only
        ' with the AllowUpdateApproved permission; otherwise AllowUpdate decides.
        If lnkSave.Enabled Then
            lnkUpdate.Enabled = False
        ElseIf chkApprove.Checked And Session("AllowUpdateApproved_Estimate") = False Then
            lnkUpdate.Enabled = False
        Else
            lnkUpdate.Enabled = Session("AllowUpdate_Estimate")
        End If
        ' Hiding disabled links keeps only actionable buttons on screen.
        lnkSave.Visible = lnkSave.Enabled
        lnkUpdate.Visible = lnkUpdate.Enabled

        If ddEstimateId.Items.Count < 1 Then
            lnkAddNewExpenseEditTB.Enabled = False
            lnkAddNewActivityEditTB.Enabled = False
        End If

        ' Style("display") must be set on the panel, since ToString is called on it directly. The
        ' add links are hidden while the edit panel is open.
        If pnlEditPanel.Style("display").ToString.ToLower = "block" Then
            lnkAddNewExpenseEditTB.Visible = False
            lnkAddNewActivityEditTB.Visible = False
        Else
            lnkAddNewExpenseEditTB.Visible = lnkAddNewExpenseEditTB.Enabled
            lnkAddNewActivityEditTB.Visible = lnkAddNewActivityEditTB.Enabled
        End If

        ' Cancel is shown exactly when Update is hidden.
        If lnkUpdate.Visible Then
            lnkCancel.Visible = False
        Else
            lnkCancel.Visible = True
        End If

        ' The misc amount is editable only while the edit panel is open and Update is offered. In
        ' every other case it is read-only and gray.
        If pnlEditPanel.Style("display").ToString.ToLower = "block" Then
            If lnkUpdate.Visible = True Then
                txtMiscAmt.ReadOnly = False
                txtMiscAmt.ForeColor = Color.Black
            Else
                txtMiscAmt.ReadOnly = True
                txtMiscAmt.ForeColor = Color.Gray
            End If
        Else
            txtMiscAmt.ForeColor = Color.Gray
            txtMiscAmt.ReadOnly = True
        End If

        lnkDelete.Visible = False

        ' Expense modes render the expense set of custom fields; all other modes pass an empty
        ' type.
        objCustomUIEstimate.CreateCustomList(False)
        If Session("EstimateMode") = "New Expense" Or Session("EstimateMode") = "Edit Expense" Then
            objCustomUIEstimate.RenderCustomFields("Expense")
        Else
            objCustomUIEstimate.RenderCustomFields("")
        End If

        ' These copies run on every render that was not skipped above, so ViewState carries the
        ' latest session mode, SQL and sort settings with the page.
        ViewState("EstimateMode") = Session("EstimateMode")
        ViewState("chkApproveEstimateChkd") = Session("chkApproveEstimateChkd")
        ViewState("ls_EstServSql") = Session("ls_EstServSql")
        ViewState("fs_EstServOrderBy") = Session("fs_EstServOrderBy")
        ViewState("fs_EstExpOrderBy") = Session("fs_EstExpOrderBy")
        ViewState("ls_EstExpSql") = Session("ls_EstExpSql")
        ViewState("EstGridExp_LastSortOrder") = Session("EstGridExp_LastSortOrder")
        ViewState("EstGridServ_LastSortField") = Session("EstGridServ_LastSortField")
    End Sub

    Protected Sub lnkExpandMemo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkExpandMemo.Click
        ' The helper switches the memo panel and the link caption between the collapsed and
        ' expanded labels.
        gp_HandleCollapsible_Panel(lnkExpandMemo, PanelMemo, "(+) Memo", "(--) Memo")
    End Sub

    Protected Sub lnkShowCustomFields_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkShowCustomFields.Click
        gp_HandleCollapsible_Panel(lnkShowCustomFields, PanelCustomFields22, "(+) Custom Fields", "(--) Custom Fields")
    End Sub


    ''' <summary>
    ''' Builds the report path from the session ReportsPath and keeps it in ViewState. It then calls
    ''' gp_PrintReport in EMAIL mode with an empty filter, one-element address arrays and the
    ''' selected estimate id. No value is assigned to the function, so it returns False.
    ''' </summary>
    Private Function fp_SendEmail() As Boolean
        Dim ls_WhereString As String = String.Empty
        Dim ls_sex As String = ""
        Dim ls_Right As String = ""

        Dim lsa_Emails(0) As String
        Dim lsa_CCEmails(0) As String

        ViewState.Item("ReportFilePathEst") = GetCorrectPath(Session.Item("ReportsPath") & "\", "\Estimate Details.rpt")
        mdlReports.gp_PrintReport("EMAIL", ViewState.Item("ReportFilePathEst"), ls_WhereString, 0, lsa_Emails, lsa_CCEmails, "		Estimate Details", False, "", False, Nothing, False, False, "", ddEstimateId.SelectedValue.ToString, "")

    End Function

End Class
