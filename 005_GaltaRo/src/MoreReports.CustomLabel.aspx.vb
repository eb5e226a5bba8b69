' Loads user-defined captions for several record types into session state, and wires up parts of a
' report page: an upload popup guarded by custom-report permissions, two field dropdowns, two item
' pickers and two range/discrete filter switches. fp_GetCustomLabel picks one record type from its
' argument. For each of that type's session keys it first writes a fixed default caption, then
' replaces it with the cFieldCaption row from CustomLabel when that caption is not blank. Every
' lookup runs on the connection held in Session("cnGlobal"), so that entry must be present before
' any label group is requested. Filter sets 5 and 6 share one pattern: their range and discrete
' radio buttons are kept opposite, and only the inputs that fit the chosen mode are enabled.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Fills one group of session captions chosen by pLabelName; a name that matches no Case leaves
    ''' session untouched. Each caption follows the same two steps, default first and database value
    ''' second. A blank caption therefore leaves the default in place, and a caption cleared in the
    ''' table reverts to its default on the next call.
    ''' </summary>
    Private Sub fp_GetCustomLabel(ByRef pLabelName As String)
        ' Receives each query result in turn; it is reassigned before every test, so one field's
        ' caption never carries over to the next key.
        Dim lsCustLabel As String = ""
        ' Holds the SELECT text sent to gf_ExecuteQueryScalar, rebuilt for each field.
        Dim lsSQLError As String = ""
        Select Case pLabelName
            ' Expense Log group: three flag captions (Flag1-Flag3) go to ELCustomLabelFlag1-3, and
            ' six extra-field captions (Other1-Other6) go to gs_ExpenseLog_CusLabels_1-6. This one
            ' case fills nine keys under two naming schemes.
            Case "ELCustomLabelFlag"
                ' The default is written before the lookup, so the key holds "Flag1" if the stored
                ' caption turns out blank.
                Session("ELCustomLabelFlag1") = "Flag1"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='Flag1'"
                ' Runs the SELECT on the connection kept in Session("cnGlobal"); the result is
                ' used as a string.
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                ' Only a caption with non-space content replaces the default, and the untrimmed
                ' value is what gets stored. Example: "  " trims to empty and leaves "Flag1",
                ' while " Billable" is saved with its leading space.
                If lsCustLabel.Trim <> "" Then
                    Session("ELCustomLabelFlag1") = lsCustLabel
                End If

                ' Flag2 and Flag3 repeat the same default-then-override step; each key is handled
                ' on its own, so one blank caption does not affect the others.
                Session("ELCustomLabelFlag2") = "Flag2"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='Flag2'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("ELCustomLabelFlag2") = lsCustLabel
                End If

                Session("ELCustomLabelFlag3") = "Flag3"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='Flag3'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("ELCustomLabelFlag3") = lsCustLabel
                End If

                ' The Other fields use "Custom n" defaults, unlike the flags, whose defaults
                ' repeat their field names.
                Session("gs_ExpenseLog_CusLabels_1") = "Custom 1"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='Other1'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_ExpenseLog_CusLabels_1") = lsCustLabel
                End If

                Session("gs_ExpenseLog_CusLabels_2") = "Custom 2"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='Other2'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_ExpenseLog_CusLabels_2") = lsCustLabel
                End If

                Session("gs_ExpenseLog_CusLabels_3") = "Custom 3"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='Other3'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_ExpenseLog_CusLabels_3") = lsCustLabel
                End If

                Session("gs_ExpenseLog_CusLabels_4") = "Custom 4"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='Other4'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_ExpenseLog_CusLabels_4") = lsCustLabel
                End If

                Session("gs_ExpenseLog_CusLabels_5") = "Custom 5"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='Other5'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_ExpenseLog_CusLabels_5") = lsCustLabel
                End If

                Session("gs_ExpenseLog_CusLabels_6") = "Custom 6"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='Other6'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_ExpenseLog_CusLabels_6") = lsCustLabel
                End If


            ' Employee group: five captions, Other1-Other5, mapped one to one onto
            ' gs_Employee_CusLabels_1-5.
            Case "gs_Employee_CusLabels"
                Session("gs_Employee_CusLabels_1") = "Custom 1"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='Other1'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_Employee_CusLabels_1") = lsCustLabel
                End If

                Session("gs_Employee_CusLabels_2") = "Custom 2"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='Other2'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_Employee_CusLabels_2") = lsCustLabel
                End If

                Session("gs_Employee_CusLabels_3") = "Custom 3"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='Other3'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_Employee_CusLabels_3") = lsCustLabel
                End If

                Session("gs_Employee_CusLabels_4") = "Custom 4"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='Other4'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_Employee_CusLabels_4") = lsCustLabel
                End If

                Session("gs_Employee_CusLabels_5") = "Custom 5"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='Other5'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_Employee_CusLabels_5") = lsCustLabel
                End If

            ' The Project group has the most keys, seven (Other1-Other7 to
            ' gs_Project_CusLabels_1-7). Example: if Other3 stores "Region",
            ' gs_Project_CusLabels_3 ends as "Region"; if it stores an empty string, it stays
            ' "Custom 3".
            Case "gs_Project_CusLabels"
                Session("gs_Project_CusLabels_1") = "Custom 1"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other1'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_Project_CusLabels_1") = lsCustLabel
                End If

                Session("gs_Project_CusLabels_2") = "Custom 2"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other2'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_Project_CusLabels_2") = lsCustLabel
                End If

                Session("gs_Project_CusLabels_3") = "Custom 3"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other3'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_Project_CusLabels_3") = lsCustLabel
                End If

                Session("gs_Project_CusLabels_4") = "Custom 4"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other4'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_Project_CusLabels_4") = lsCustLabel
                End If

                Session("gs_Project_CusLabels_5") = "Custom 5"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other5'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_Project_CusLabels_5") = lsCustLabel
                End If

                Session("gs_Project_CusLabels_6") = "Custom 6"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other6'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_Project_CusLabels_6") = lsCustLabel
                End If

                Session("gs_Project_CusLabels_7") = "Custom 7"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other7'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_Project_CusLabels_7") = lsCustLabel
                End If

            ' Client group: here the session keys share the case name, Client_CustomLabel_1-5.
            Case "Client_CustomLabel"
                Session("Client_CustomLabel_1") = "Custom 1"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='Other1'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("Client_CustomLabel_1") = lsCustLabel
                End If

                Session("Client_CustomLabel_2") = "Custom 2"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='Other2'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("Client_CustomLabel_2") = lsCustLabel
                End If

                Session("Client_CustomLabel_3") = "Custom 3"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='Other3'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("Client_CustomLabel_3") = lsCustLabel
                End If

                Session("Client_CustomLabel_4") = "Custom 4"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='Other4'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("Client_CustomLabel_4") = lsCustLabel
                End If

                Session("Client_CustomLabel_5") = "Custom 5"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='Other5'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("Client_CustomLabel_5") = lsCustLabel
                End If
            ' Invoice group: the case name is Invoice_CustomLabel, but the keys written are
            ' gs_IR_CustLabel_1-5. Readers must use those keys, not names built from the argument.
            Case "Invoice_CustomLabel"

                Session("gs_IR_CustLabel_1") = "Custom 1"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Invoice' AND cFieldName='other1'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_IR_CustLabel_1") = lsCustLabel
                End If


                Session("gs_IR_CustLabel_2") = "Custom 2"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Invoice' AND cFieldName='other2'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_IR_CustLabel_2") = lsCustLabel
                End If


                Session("gs_IR_CustLabel_3") = "Custom 3"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Invoice' AND cFieldName='other3'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_IR_CustLabel_3") = lsCustLabel
                End If


                Session("gs_IR_CustLabel_4") = "Custom 4"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Invoice' AND cFieldName='other4'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_IR_CustLabel_4") = lsCustLabel
                End If


                Session("gs_IR_CustLabel_5") = "Custom 5"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Invoice' AND cFieldName='other5'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_IR_CustLabel_5") = lsCustLabel
                End If
            ' Time Entry group: six captions go to gs_TimeEntry_CusLabels_1-6; the table name in
            ' the query contains a space.
            Case "TE_CustomLabel"

                Session("gs_TimeEntry_CusLabels_1") = "Custom 1"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='other1'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_TimeEntry_CusLabels_1") = lsCustLabel
                End If


                Session("gs_TimeEntry_CusLabels_2") = "Custom 2"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='other2'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_TimeEntry_CusLabels_2") = lsCustLabel
                End If


                Session("gs_TimeEntry_CusLabels_3") = "Custom 3"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='other3'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_TimeEntry_CusLabels_3") = lsCustLabel
                End If


                Session("gs_TimeEntry_CusLabels_4") = "Custom 4"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='other4'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_TimeEntry_CusLabels_4") = lsCustLabel
                End If


                Session("gs_TimeEntry_CusLabels_5") = "Custom 5"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='other5'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_TimeEntry_CusLabels_5") = lsCustLabel
                End If


                Session("gs_TimeEntry_CusLabels_6") = "Custom 6"
                lsSQLError = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='other6'"
                lsCustLabel = gf_ExecuteQueryScalar(lsSQLError, Session("cnGlobal"))

                If lsCustLabel.Trim <> "" Then
                    Session("gs_TimeEntry_CusLabels_6") = lsCustLabel
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Sets the client-side click behaviour of lnkAddreports, either a popup for the upload page or
    ''' an alert. The choice is made on the server each time this runs.
    ''' </summary>
    Private Sub fp_AddAttributes()
        Dim lspInputScript As String
        With Me
            ' Builds an inline script that opens UploadFile.aspx in a window named FileUpload,
            ' passing Source=ReportCenter and Type=21, then focuses that window. The trailing
            ' return false stops the link's own navigation or postback.
            lspInputScript = "JavaScript:var Nwnd= window.open('../FileAttach/UploadFile.aspx?Source=ReportCenter&Type=" & CStr(21) & "'"
            lspInputScript = lspInputScript & ",'FileUpload',"
            ' Window features: no status bar, toolbar, scrollbars or resizing, placed at left 300
            ' and top 200, and sized 480 by 240.
            lspInputScript = lspInputScript & "'status=0,top=200,left=300,toolbar=0,scrollbars=0,resizable=0,width=480, "
            lspInputScript = lspInputScript & "Height = 240 '); Nwnd.focus();return false;"

            ' Both the Add and the Create rights for CustomReports are required. Because of
            ' OrElse, Create is not checked once Add is denied. If either right is missing, the
            ' link only shows an alert titled with the page title.
            If gf_GetSingleSecuritySetting(SecurityModuleID.CustomReports, SecurityAction.Add) = False OrElse gf_GetSingleSecuritySetting(SecurityModuleID.CustomReports, SecurityAction.Create) = False Then
                ' The alert script also ends with return false, so a user without both rights
                ' never reaches the upload page from this link.
                lnkAddreports.Attributes.Add("onclick", "javascript:BRINOMEXShowModalAlert('" & Me.Page.Title & "','You do not have proper permissions to add custom reports.');return false;")
            Else
                ' With both rights granted, the popup script replaces any alert, so the link's
                ' behaviour always reflects the latest permission check.
                lnkAddreports.Attributes.Add("onclick", lspInputScript)
            End If

        End With
    End Sub

    ''' <summary>
    ''' Reloads the lists that depend on field 7 when its selection changes, provided a value is
    ''' present.
    ''' </summary>
    Protected Sub cmbField7_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbField7.SelectedIndexChanged
        ' The cast assumes the sender is a DropDownList, which holds while only cmbField7 is wired
        ' to this handler.
        If CType(sender, DropDownList).SelectedValue Is Nothing Then
            Exit Sub
        End If
        ' The shared fp_FillCombos receives the dropdown object itself rather than a field number.
        fp_FillCombos(sender)
    End Sub

    ''' <summary>
    ''' Same handling for field 8; both dropdowns route through fp_FillCombos.
    ''' </summary>
    Protected Sub cmbField8_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbField8.SelectedIndexChanged
        If CType(sender, DropDownList).SelectedValue Is Nothing Then
            Exit Sub
        End If
        fp_FillCombos(sender)
    End Sub

    ''' <summary>
    ''' Opens the item picker for set 5 through fp_ShowFilterGrid, passing the clicked button. This
    ''' button is enabled only while set 5 is in discrete mode, as the radio handlers below arrange.
    ''' </summary>
    Protected Sub btnSelectItems5_Click(sender As Object, e As ImageClickEventArgs) Handles btnSelectItems5.Click
        fp_ShowFilterGrid(sender)
    End Sub
    ''' <summary>
    ''' Set 6 counterpart, likewise enabled only while set 6 is in discrete mode.
    ''' </summary>
    Protected Sub btnSelectItems6_Click(sender As Object, e As ImageClickEventArgs) Handles btnSelectItems6.Click
        fp_ShowFilterGrid(sender)
    End Sub

    ''' <summary>
    ''' Switching set 5 to a range enables the From/To boxes and disables the discrete list box and
    ''' its picker. The list images follow the radio state.
    ''' </summary>
    Protected Sub OptRange5_CheckedChanged(sender As Object, e As EventArgs) Handles OptRange5.CheckedChanged
        ' Every control's state is derived from OptRange5.Checked, so the handler gives a
        ' consistent result whether the button was turned on or off.
        TxtFrom5.Enabled = OptRange5.Checked
        TxtTo5.Enabled = OptRange5.Checked
        ImgListFrom5.Enabled = OptRange5.Checked
        ImgListTo5.Enabled = OptRange5.Checked
        ' Assigning Checked in code does not raise OptDiscrete5_CheckedChanged during this
        ' request. The discrete box and picker are therefore set right here rather than left to
        ' that handler.
        OptDiscrete5.Checked = Not OptRange5.Checked
        txtDiscrete5.Enabled = OptDiscrete5.Checked
        btnSelectItems5.Enabled = OptDiscrete5.Checked
        ' Only the switch to range clears the stored table for set "5" and ticks chk7. Switching
        ' back to discrete does neither, so chk7 keeps whatever state it had.
        fp_RemoveDataTbl("5")
        chk7.Checked = True
    End Sub
    ''' <summary>
    ''' Mirror of the set 5 range handler for set 6, which pairs with chk8 and the "6" table key.
    ''' </summary>
    Protected Sub OptRange6_CheckedChanged(sender As Object, e As EventArgs) Handles OptRange6.CheckedChanged
        TxtFrom6.Enabled = OptRange6.Checked
        TxtTo6.Enabled = OptRange6.Checked
        ImgListFrom6.Enabled = OptRange6.Checked
        ImgListTo6.Enabled = OptRange6.Checked
        OptDiscrete6.Checked = Not OptRange6.Checked
        txtDiscrete6.Enabled = OptDiscrete6.Checked
        btnSelectItems6.Enabled = OptDiscrete6.Checked
        ' Clears set 6's stored selections, as the range switch does for set 5.
        fp_RemoveDataTbl("6")
        chk8.Checked = True
    End Sub

    ''' <summary>
    ''' Inverse of the range handler: everything follows OptDiscrete5.Checked. It enables the
    ''' discrete box and picker and disables the From/To inputs and their list images.
    ''' </summary>
    Protected Sub OptDiscrete5_CheckedChanged(sender As Object, e As EventArgs) Handles OptDiscrete5.CheckedChanged
        TxtFrom5.Enabled = Not OptDiscrete5.Checked
        TxtTo5.Enabled = Not OptDiscrete5.Checked
        ImgListFrom5.Enabled = Not OptDiscrete5.Checked
        ImgListTo5.Enabled = Not OptDiscrete5.Checked
        ' Keeps the two radio buttons opposite. This assignment does not run the range handler, so
        ' neither its table clearing nor chk7 is triggered.
        OptRange5.Checked = Not OptDiscrete5.Checked
        txtDiscrete5.Enabled = OptDiscrete5.Checked
        btnSelectItems5.Enabled = OptDiscrete5.Checked
    End Sub
    ''' <summary>
    ''' Set 6 version of the discrete switch; like set 5, it leaves the set's data table and chk8
    ''' untouched.
    ''' </summary>
    Protected Sub OptDiscrete6_CheckedChanged(sender As Object, e As EventArgs) Handles OptDiscrete6.CheckedChanged
        TxtFrom6.Enabled = Not OptDiscrete6.Checked
        TxtTo6.Enabled = Not OptDiscrete6.Checked
        ImgListFrom6.Enabled = Not OptDiscrete6.Checked
        ImgListTo6.Enabled = Not OptDiscrete6.Checked
        OptRange6.Checked = Not OptDiscrete6.Checked
        txtDiscrete6.Enabled = OptDiscrete6.Checked
        btnSelectItems6.Enabled = OptDiscrete6.Checked
    End Sub
End Class
