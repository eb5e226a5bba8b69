' Page logic for the vendor bill form. It builds bill lines from selected purchase-order receipts
' and works out whether an activity or expense is billable, with project-level and employee-level
' control tables able to override the item's own flag. It also refills line fields when an
' activity or expense ID is entered, and hands a bill or its chosen lines to the shared submit
' page by redirect. State passes between these steps through Session keys, the ViewState key
' "VendorBillGuidID" and grid cells read by fixed column position, so reordering grid columns
' changes what is read.
#Region "Imports"
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.CheckBox
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Math
Imports WebSuite.WebSuiteControls.ListComboBox
Imports Microsoft.Exchange.WebServices.Data
Imports WELLEZA.Code.BQConstants

#End Region
Partial Public Class frmVendorBills
    Inherits BasePage

#Region "Private Functions"

    ''' <summary>
    ''' Turns the receipt rows ticked in the PO-receipt popup into vendor bill lines. It checks
    ''' permissions first, then builds a comma-separated ID list, then hands the list to the fill
    ''' routine that matches the grid in use.
    ''' </summary>
    Private Sub fp_CreateVBForReceivedItems()

        ' Import is refused when the import flag is off, or when the bill's stored status is "2"
        ' and editing that status is not allowed. An alert is registered and nothing else changes.
        If Session("giVB_AllowImport") = False Or (Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','You do not have permission to Import or Update an Approved Vendor Bill, Please contact your System Administrator.'); </script>")
            Exit Sub
        End If
        'boolean flag which is used below to determine whether checkboxes are checked or not'

        Dim iIndex As Integer = 0
        ' Set whenever at least one grid row is ticked. It decides below whether the vendor
        ' refresh runs.
        Dim blnPoRecvCheck As Boolean = False
        ' Accumulates the selected receipt IDs, each wrapped in braces and followed by a comma.
        Dim strArrayPrevItemBill As String = ""
        ' Re-enables the form panels and switches from the PO popup back to the item detail panel
        ' before any lines are added.
        Panel1.Enabled = True
        pnlVBItemDetails.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        pnlPODetails.Visible = False
        pnlVBItemDetails.Visible = True

        ' "True" means the receipt grids are populated. "False" marks the action as cancelled
        ' through hdnCancel, and any other value skips both branches.
        If HiddenFieldUnReceivedPOs.Value = "True" Then
            If chkShowItemLevelDetails.Checked = False Then
                For iIndex = 0 To gridPORecv.Items.Count - 1

                    ' Column 3 holds the receipt ID. For the SQL provider each ID is quoted. For
                    ' example, ticked rows A and B give "'{A}','{B}'," under SQL and "{A},{B},"
                    ' otherwise.
                    If CType(gridPORecv.Items(iIndex).Cells(0).FindControl("chkSel"), CheckBox).Checked = True Then

                        ' The quoting differs by provider, presumably so the list can be dropped
                        ' into an IN clause of that provider's SQL dialect.
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            strArrayPrevItemBill &= "'{" & gridPORecv.Items(iIndex).Cells(3).Text & "}',"
                        Else
                            strArrayPrevItemBill &= "{" & gridPORecv.Items(iIndex).Cells(3).Text & "},"
                        End If

                        blnPoRecvCheck = True

                    End If

                Next

                'Need To remove the Last Comma and Pass it to Function WhichIterates through IDs and Create VB Details'

                If strArrayPrevItemBill.Trim <> "" Or strArrayPrevItemBill.Length <> 0 Then
                    ' Drops the trailing comma so that "'{A}','{B}'," becomes "'{A}','{B}'" before
                    ' the list is passed on.
                    strArrayPrevItemBill = strArrayPrevItemBill.Remove(strArrayPrevItemBill.Length - 1, 1)
                    fp_fillItemReceivedWithoutBill(strArrayPrevItemBill)
                End If
            Else
                ' Item-level mode uses the same ID column and quoting, but reads the detail grid
                ' and calls the detail fill routine, which also receives the selection flag.
                For iIndex = 0 To gridPORecvItemDetails.Items.Count - 1

                    If CType(gridPORecvItemDetails.Items(iIndex).Cells(0).FindControl("chkSel"), CheckBox).Checked = True Then

                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            strArrayPrevItemBill &= "'{" & gridPORecvItemDetails.Items(iIndex).Cells(3).Text & "}',"
                        Else
                            strArrayPrevItemBill &= "{" & gridPORecvItemDetails.Items(iIndex).Cells(3).Text & "},"
                        End If

                        blnPoRecvCheck = True

                    End If

                Next

                'Need To remove the Last Comma and Pass it to Function WhichIterates through IDs and Create VB Details'

                If strArrayPrevItemBill.Trim <> "" Or strArrayPrevItemBill.Length <> 0 Then
                    strArrayPrevItemBill = strArrayPrevItemBill.Remove(strArrayPrevItemBill.Length - 1, 1)
                    fp_fillDetailsItemReceivedWithoutBill(strArrayPrevItemBill, blnPoRecvCheck)
                End If
            End If
        ElseIf HiddenFieldUnReceivedPOs.Value = "False" Then
            ' Records that the unreceived-PO path was declined.
            hdnCancel.Value = 1

        End If

        ' The follow-up steps run only when some ID was collected. If no receipt row was ticked,
        ' the panels are still enabled and the edit panel is still hidden.
        If ((strArrayPrevItemBill.Trim <> "") Or (strArrayPrevItemBill.Length <> 0)) Then
            ' The vendor refresh runs here only when the selection flag was not set while the list
            ' was built.
            If blnPoRecvCheck = False Then
                txtVendorID_TextChanged(Nothing, Nothing)
            End If
            ' Runs the same handler as the Add button, so the filled line fields are committed as
            ' a grid row.
            btnAdd_Click(Nothing, Nothing)
        End If
        ' When the bill is flagged as closed, the billed-message panel is dismissed through its
        ' cancel handler.
        If blnIsClosed Then BtnCancelPnlMsgOnbilled_Click(Nothing, Nothing)
        HideControls("Hide Edit Panel")
    End Sub

    ''' <summary>
    ''' Classifies an ID by table lookup: 0 when it exists in Expense, 1 when it exists in Activity,
    ''' and -1 when it is in neither. Expense is checked first, so an ID present in both tables
    ''' yields 0. If an exception is caught, nothing is returned explicitly, so the Integer default
    ''' 0 comes back.
    ''' </summary>
    Private Function fp_ExpenseOrService(ByVal sID As String) As Integer
        Try
            Dim strSQL As String = ""
            Dim lngCount As Integer
            Dim iFlag As Integer = -1

            'return value: 0 for service item, 1 for expense'
            strSQL = "SELECT COUNT(expID) FROM Expense " &
                     "WHERE ExpID='" & Replace(sID, "'", "''") & "'"
            ' The scalar is requested as "Double" and stored in an Integer. Only whether it is
            ' above zero matters.
            lngCount = gf_ExecuteQueryScalar(strSQL, Session("CnGlobal"), "Double")
            If lngCount > 0 Then
                iFlag = 0
                Return iFlag

            End If

            ' Reached only when no Expense row matched.
            strSQL = "SELECT COUNT(ActivityID) FROM Activity " &
                     "WHERE ActivityID='" & Replace(sID, "'", "''") & "'"
            lngCount = gf_ExecuteQueryScalar(strSQL, Session("CnGlobal"), "Double")
            If lngCount > 0 Then
                iFlag = 1
                Return iFlag

            End If

            ' Still -1 here, meaning the ID was found in neither table.
            Return iFlag

        Catch excpError As Exception
            gp_ExceptionHandler(excpError, False, "")
        End Try
    End Function

    ''' <summary>
    ''' Returns "-1" (billable) or "0" (not billable) as a string. Callers assign it straight to
    ''' Boolean properties, where "-1" converts to True and "0" to False. The item's own flag is the
    ''' default; a project control list can replace it, and an employee control list can replace
    ''' that in turn.
    ''' </summary>
    Private Function fp_getBillableStatus2(ByVal pID As String, ByVal tbl As String, ByVal sProjectID As String) As String
        Try
            Dim strBillable As Boolean = False
            Dim blnUseEmployeeControl As Boolean = False

            'Note: this function should only be used to check Activity, Expense,
            'EmployeeControl or ProjectControl table
            Dim strSQL As String
            Dim strSQL2 As String
            Dim checker As String
            Dim result As String
            Dim strSQLcount As String
            Dim strSQLcounte As String
            Dim sRecordcount As String
            Dim sRecordcountc As String
            Dim strTestEmpty As String

            strSQL = ""

            ' Cuts off any suffix starting at "|.", so "A100|.x" becomes "A100". A "|." at
            ' position 0 is left alone, because the test requires an index above 0.
            If pID.IndexOf("|.") > 0 Then
                pID = pID.Substring(0, pID.IndexOf("|.")).Trim
            End If

            ' Only "ACTIVITY" and "EXPENSE" build a query. For any other table name strSQL stays
            ' empty.
            Select Case tbl.ToUpper
                Case "ACTIVITY"
                    'Add the following codes to check if Multiple Activities Charges is turned on
                    strSQLcount = "SELECT Count(ProjectID) FROM ProjectControl "
                    strSQLcount = strSQLcount & "WHERE ProjectID = '" & Replace(sProjectID, "'", "''") & "' AND "
                    strSQLcount = strSQLcount & "ControlType = 2;"
                    sRecordcount = gf_ExecuteQueryScalar(strSQLcount, Session("CnGlobal"))

                    ' When the project has any activity control rows (ControlType 2), the
                    ' project's own Billable value for this activity is used instead of the
                    ' activity's flag.
                    If sRecordcount <> "" And sRecordcount <> "0" Then
                        strBillable = True
                        strSQL = "SELECT ProjectControl.Billable FROM Activity INNER JOIN "
                        strSQL += " ProjectControl ON Activity.ActivityID = ProjectControl.ControlID "
                        strSQL += " WHERE (ProjectControl.ControlType=2 AND " &
                                  "projectControl.ProjectID='" & Replace(sProjectID, "'", "''") & "' AND Activity.ActivityID='" & Replace(pID, "'", "''") & "');"
                    Else
                        ' With no project controls, the activity's own ActivityBillable column
                        ' decides.
                        strSQL = "SELECT ActivityBillable FROM Activity " &
                                 "WHERE ActivityID='" & Replace(pID, "'", "''") & "'"
                    End If
                Case "EXPENSE"
                    'Add the following codes to check if Equipment Charges based on Expense is turned on
                    strSQLcounte = "SELECT Count(ProjectID) FROM ProjectControl "
                    strSQLcounte = strSQLcounte & "WHERE ProjectID = '" & Replace(sProjectID, "'", "''") & "' AND "
                    strSQLcounte = strSQLcounte & "ControlType = 3;"
                    sRecordcountc = gf_ExecuteQueryScalar(strSQLcounte, Session("CnGlobal"))

                    ' Same logic for expenses, using ControlType 3 and the ExpBillable column.
                    If sRecordcountc <> "" And sRecordcountc <> "0" Then
                        strBillable = True
                        strSQL = "SELECT ProjectControl.Billable FROM EXPENSE INNER JOIN "
                        strSQL += " ProjectControl ON EXPENSE.ExpID = ProjectControl.ControlID "
                        strSQL += " WHERE (ProjectControl.ControlType=3 AND " &
                                  "ProjectControl.ProjectID='" & Replace(sProjectID, "'", "''") & "' AND EXPENSE.ExpID ='" & Replace(pID, "'", "''") & "');"
                    Else
                        strSQL = "SELECT ExpBillable FROM expense " &
                             "WHERE ExpID='" & Replace(pID, "'", "''") & "'"
                    End If
            End Select

            ' The project list may exist without containing this item. For example, a project with
            ' three controlled activities, none of which is this one, returns an empty scalar, and
            ' the item's own flag is queried instead.
            If strBillable = True Then
                strTestEmpty = gf_ExecuteQueryScalar(strSQL, Session("CnGlobal"))
                ' The project-control query is run once here as a probe. The final query,
                ' whichever it is, runs again below.
                If strTestEmpty = "" Then
                    If tbl.ToUpper = "ACTIVITY" Then
                        strSQL = "SELECT ActivityBillable FROM Activity " &
                             "WHERE ActivityID='" & Replace(pID, "'", "''") & "'"
                    ElseIf tbl.ToUpper = "EXPENSE" Then
                        strSQL = "SELECT ExpBillable FROM Expense " &
                            "WHERE ExpID='" & Replace(pID, "'", "''") & "'"
                    End If
                End If
            End If

            'execute SQL statement
            result = gf_ExecuteQueryScalar(strSQL, Session("CnGlobal"))

            ' Normalises the result: empty becomes 0, and any non-"0" value, such as "1" or
            ' "True", becomes -1.
            If result = "" Then
                result = 0
            End If

            ' After this, result can only be "0" or "-1".
            If result <> "0" Then
                result = -1
            End If

            '#######################################'
            'Employee Control restrictions'
            'Note: This only should work if you are a consultant.
            checker = ""
            ' The employee override applies only when the skip flag is off, security is on and the
            ' user is not SUPERVISOR. The user ID is compared in upper case.
            If Session("giVB_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                Select Case tbl.ToUpper
                    Case "ACTIVITY"

                        'changed for project control
                        checker = gf_GetProjectCtrlItems(2, CStr(txtProj.Text.Trim), CType(Session("cnGlobal"), OleDbConnection))
                        ' The project list is read from the txtProj textbox, not from sProjectID.
                        ' Employee controls are consulted when project-over-employee precedence is
                        ' off or that project list is empty.
                        If Session("giVB_AllowPConEC") = False Or checker = "" Then
                            strSQL2 = "SELECT Count(EmployeeID) FROM EmployeeControl "
                            strSQL2 += ("WHERE EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND ")
                            strSQL2 = strSQL2 & "ControlType = 2;"

                            sRecordcount = ""

                            'execute SQL statement
                            sRecordcount = gf_ExecuteQueryScalar(strSQL2, Session("CnGlobal"))

                            ' If the user has any control rows of this type, the user's own
                            ' Billable value for this item becomes the candidate result.
                            If sRecordcount <> "" And sRecordcount <> "0" Then
                                blnUseEmployeeControl = True
                                strSQL = "SELECT EmployeeControl.Billable FROM Activity INNER JOIN "
                                strSQL += " EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                                strSQL += (" WHERE (EmployeeControl.ControlType=2 AND " & "EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND Activity.ActivityID='" & Replace(pID, "'", "''") & "');")
                            End If
                        End If
                    Case "EXPENSE"
                        'changed for project control
                        checker = gf_GetProjectCtrlItems(3, CStr(txtProj.Text.Trim), CType(Session("cnGlobal"), OleDbConnection))
                        If Session("giVB_AllowPConEC") = False Or checker = "" Then
                            strSQL2 = "SELECT Count(EmployeeID) FROM EmployeeControl "
                            strSQL2 += ("WHERE EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND ")
                            strSQL2 = strSQL2 & "ControlType = 3;"

                            sRecordcount = ""
                            'execute SQL statement
                            sRecordcount = gf_ExecuteQueryScalar(strSQL2, Session("CnGlobal"))

                            If sRecordcount <> "" And sRecordcount <> "0" Then
                                blnUseEmployeeControl = True
                                strSQL = "SELECT EmployeeControl.Billable FROM EXPENSE INNER JOIN "
                                strSQL += " EmployeeControl ON EXPENSE.ExpID = EmployeeControl.ControlID "
                                strSQL += (" WHERE (EmployeeControl.ControlType=3 AND " & "EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND EXPENSE.ExpID ='" & Replace(pID, "'", "''") & "');")
                            End If
                        End If
                End Select

                ' A non-empty employee answer returns at once, normalised to "0" or "-1". An empty
                ' one leaves the project- or item-level result in force.
                If blnUseEmployeeControl = True Then

                    strTestEmpty = gf_ExecuteQueryScalar(strSQL, Session("CnGlobal"))

                    If strTestEmpty <> "" Then
                        'execute SQL statement
                        result = gf_ExecuteQueryScalar(strSQL, Session("CnGlobal"))

                        If result <> "0" Then
                            result = -1
                        End If
                        Return result

                    End If
                End If

            End If
            '#######################################'
            Return result
        Catch excpError As Exception
            ' Any failure is reported through the handler and treated as not billable.
            gp_ExceptionHandler(excpError, False, "")
            Return "0"
        End Try
    End Function

    ''' <summary>
    ''' Refills the line fields after an activity or expense ID is entered. chkdServiceOrExp chooses
    ''' the source: checked means the Activity table, unchecked means Expense. Earlier line details
    ''' are cleared first.
    ''' </summary>
    Protected Sub txtActivity_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtActivity.TextChanged
        Dim strSQL As String
        Dim strTaxRate As String
        ' Clearing first keeps values from the previous item out of the fields this handler does
        ' not reset.
        fp_ClearPreviousItemDetails()

        If txtProj.Text.Trim <> "" And txtActivity.Text.Trim <> "" Then
            ' Purchase tax can be edited only for expenses. For services the box is read-only and
            ' its value is not reloaded.
            If chkdServiceOrExp.Checked = True Then
                txtPurchaseTax.ReadOnly = True
                chkXtra.Enabled = True
            ElseIf chkdServiceOrExp.Checked = False Then
                txtPurchaseTax.ReadOnly = False
                chkXtra.Enabled = True
                Dim strXtraValue As String

                strSQL = "SELECT ExpPartofContract FROM PROJECT WHERE PROJECTID='" &
                          Replace(txtProj.Text, "'", "''") & "'"

                strXtraValue = gf_ExecuteQueryScalar(strSQL, Session("CnGlobal"))

                ' A project ExpPartofContract value of "-1" forces the extra flag off. Otherwise
                ' chkXtra follows the expense's billable status.
                If strXtraValue = "-1" Then

                    chkXtra.Checked = False

                ElseIf fp_getBillableStatus2(txtActivity.Text, "Expense", txtProj.Text) Then
                    chkXtra.Checked = True
                Else
                    chkXtra.Checked = False
                End If

                strSQL = "SELECT PurchaseTaxRate FROM Expense " & "WHERE ExpID='" &
                         Replace(txtActivity.Text.Trim, "'", "''") & "'"


                strTaxRate = gf_ExecuteQueryScalar(strSQL, Session("CnGlobal"))
                ' An empty scalar leaves the tax box unchanged. A non-empty one is converted with
                ' CDbl, so a non-numeric value would throw here.
                If strTaxRate <> String.Empty Then 'If query does nto throw error

                    txtPurchaseTax.Text = CDbl(strTaxRate)

                End If
            End If

        End If
        ' Rate handling and moving focus to the description need both a project and an item.
        If txtProj.Text.Trim <> "" And txtActivity.Text.Trim <> "" Then
            fp_HandleSFS_EFSRates()
            TxtDescription.Focus()
        End If

        ' Billable status needs only the item ID. With an empty project, no ProjectControl rows
        ' can match and the item's own flag decides.
        If txtActivity.Text.Trim <> "" Then

            If chkdServiceOrExp.Checked = True Then
                ' Boolean Checked accepts the "-1"/"0" string returned by the status function.
                chkBillable.Checked = fp_getBillableStatus2(txtActivity.Text, _
                                                        "Activity", txtProj.Text)
            Else
                chkBillable.Checked = fp_getBillableStatus2(txtActivity.Text,
                                                        "Expense", txtProj.Text)
            End If
        End If

        Dim strMemo As String = ""
        If chkdServiceOrExp.Checked = True Then

            strMemo = gf_ExecuteQueryScalar("select AC_Memo from Activity where ActivityID='" & Replace(txtActivity.Text, "'", "''") & "'", Session("CnGlobal"))
            ' String.Concat turns a Nothing result into "", so a missing memo leaves the existing
            ' memo text as it is. A stored memo is converted from RTF to plain text.
            If String.Concat(strMemo, "") <> "" Then txtNewMemo.Text = CRTF2Text(strMemo)
        Else
            strMemo = gf_ExecuteQueryScalar("select Exp_Memo from Expense where ExpID='" & Replace(txtActivity.Text, "'", "''") & "'", Session("CnGlobal"))
            If String.Concat(strMemo, "") <> "" Then txtNewMemo.Text = CRTF2Text(strMemo)

        End If


        ' Class defaults from the item only when the class has not already come from the project.
        If ViewState("ClassFromProject") = False Then
            Dim sSQL As String
            Dim sClass As String
            sSQL = "SELECT ClassID FROM ACTIVITY Where ActivityID='" & Replace(txtActivity.Text, "'", "''") & "'"
            ' The UNION looks in both tables with the same ID, and the scalar takes the first row
            ' returned.
            sSQL = sSQL & " UNION SELECT ClassID FROM EXPENSE WHERE ExpID='" & Replace(txtActivity.Text, "'", "''") & "';"
            sClass = gf_ExecuteQueryScalar(sSQL, Session("CnGlobal"))

            If sClass <> "" Then
                If gf_IsClassFound(sClass) = True Then
                    ' An inactive class cannot be chosen in the dropdown, so its name is shown in
                    ' a separate read-only textbox.
                    If gf_IsClassInActive(sClass) = True Then
                        txtInactiveClass.Visible = True
                        txtInactiveClass.ReadOnly = False
                        txtInactiveClass.Text = gf_GetClassName(sClass)
                        txtInactiveClass.ReadOnly = True
                    Else
                        ' An active class is selected in ddClassList, and the inactive-class
                        ' textbox is hidden.
                        gf_HandleMissingComboItem(ddClassList, sClass, False, True)
                        txtInactiveClass.Visible = False
                        txtInactiveClass.ReadOnly = True
                    End If
                End If

            Else
                ' No class on the item resets the dropdown to its first entry. A class ID that is
                ' not found leaves the dropdown untouched.
                ddClassList.SelectedIndex = 0
            End If
        End If


    End Sub


    ''' <summary>
    ''' Loads approval status, approver, ID and submitter of the vendor bill held in ViewState
    ''' "VendorBillGuidID" into the ByRef arguments. Returns True only when the row exists.
    ''' </summary>
    Private Function fp_GetPOStatus(ByRef pVBApprovalStaus As String, ByRef pVBApprovedBy As String, ByRef pVBGuidID As String, _
                         ByRef pVBSubmittedBy As String) As Boolean

        Dim strSQL As String
        Dim rsStatus As IDataReader = Nothing

        strSQL = "SELECT" & " " & "ApprovalStatus,ApprovedBy,VendorBillID,SubmittedBy " & "FROM VendorBill " & _
                 "WHERE VendorBillID='" & gf_IsGuidMalformed(ViewState("VendorBillGuidID")) & "'"

        Try

            rsStatus = gf_ExecuteReader(strSQL, Session("cnGlobal"))
            ' Defaults to False, so a missing row or a failed read reports failure and leaves the
            ' outputs as the caller passed them.
            fp_GetPOStatus = False


            ' Only the first row is read. The string columns are concatenated with "" to yield
            ' text.
            If rsStatus.Read Then

                pVBApprovalStaus = rsStatus("ApprovalStatus") & ""

                pVBApprovedBy = rsStatus("ApprovedBy") & ""

                ' The ID comes from the database row, not from ViewState, and is later placed in
                ' the submit URL.
                pVBGuidID = rsStatus("VendorBillID").ToString


                pVBSubmittedBy = rsStatus("SubmittedBy") & ""

                fp_GetPOStatus = True

            End If


            ' Closed here and again in Finally, so the reader is released even when Read throws.
            gp_CloseReader(rsStatus)


        Catch excpError As Exception

            fp_GetPOStatus = False

            gp_ExceptionHandler(excpError, False, "")

        Finally

            gp_CloseReader(rsStatus)

        End Try

    End Function

    ''' <summary>
    ''' Sends the whole bill to the shared submit page. The redirect carries status fields in the
    ''' query string, while the bill and user context go in Session. If the bill row cannot be read,
    ''' nothing happens.
    ''' </summary>
    Protected Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        Dim sPOApprovalStatus As String = ""
        Dim sApprovedBy As String = ""
        Dim sGuidId As String = ""
        Dim sSubmittedBy As String = ""
        Dim strMsg As String = ""
        Dim sFirstItemProjectID As String = ""
        ' The project ID passed on is taken from grid column 3 of the first bill line only. It is
        ' empty when the bill has no lines.
        If Me.gridVendorBillsItems.Items.Count > 0 Then
            sFirstItemProjectID = Me.gridVendorBillsItems.Items(0).Cells(3).Text.Trim()
        End If
        ' Stored before the status check, so it is set even when no redirect follows.
        Session("VendorBillGuidIDOnSubmit") = Me.ViewState("VendorBillGuidID")
        ' The status lookup must succeed before any redirect. Its outputs fill the pVB_ query
        ' parameters.
        If fp_GetPOStatus(sPOApprovalStatus, sApprovedBy, sGuidId, sSubmittedBy) Then

            ' The user's SubmitTo employee is looked up only when a vendor is entered. Otherwise
            ' any earlier Session value remains.
            If txtVendorID.Text.Trim <> "" Then
                Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", Session("cnGlobal"))
            End If
            Session("CurrentVbID") = txtBillNo.Text
            Session("FROM_VB") = True
            Session("ShowtheSubmitedOneVB") = txtBillNo.Text 'Get the Current ID Before submission
            ' Approver, submitter, vendor and project are URL-encoded. The GUID and the status are
            ' appended as they are.
            Response.Redirect("../TimeExpense/SubmitForm.aspx?pVB_GuidID=" & sGuidId & "&pVB_ApprovalStatus=" & sPOApprovalStatus & _
                    "&pVB_ApprovedBy=" & Server.UrlEncode(sApprovedBy.ToString) & "&pVB_SubmittedBy=" & Server.UrlEncode(sSubmittedBy.ToString) & "&pVB_VendorID=" & Server.UrlEncode(txtVendorID.Text.Trim()) & "&pVB_ProjectID=" & Server.UrlEncode(sFirstItemProjectID) & "&pCalledFrmVB=" & "VB")
        End If

    End Sub

    ''' <summary>
    ''' Submits only the ticked bill lines. Their IDs from column 11 are split into service and
    ''' expense arrays, stored in Session, and then the submit page is opened.
    ''' </summary>
    Private Sub fp_SubmitAll()
        Dim arrTE() As String
        Dim arrEL() As String
        Dim i As Integer
        Dim j As Integer
        Dim objCheck As CheckBox
        Dim row As DataGridItem

        'Maintain scroll 
        MaintainScrollPositionOnPostBack = False

        'Check to see if there are any line items
        If gridVendorBillsItems.Items.Count = 0 Then

            ' With no lines there is nothing to submit, and the earlier Session lists are left as
            ' they were.
            Exit Sub
        End If

        'Clear all sessions
        Session("SubmitTEIDs") = Nothing
        ' The three submit keys are cleared before refilling, so lists from an earlier submission
        ' cannot carry over.
        Session("SubmitFilterOn") = Nothing
        Session("SubmitELIDs") = Nothing

        'Loop through all items to see which are checked
        'and add the record number to our arrays. 
        i = 0
        j = 0
        ' Both arrays start at full row count and are trimmed after the loop. For example, 5 lines
        ' with 2 services and 1 expense ticked end as lengths 2 and 1.
        ReDim arrTE(gridVendorBillsItems.Items.Count - 1)
        ReDim arrEL(gridVendorBillsItems.Items.Count - 1)
        ' The row's checkbox sits in Controls(1) of cell 1. chkService decides which array
        ' receives the ID.
        For Each row In gridVendorBillsItems.Items
            objCheck = CType(row.Cells(1).Controls(1), Web.UI.WebControls.CheckBox)
            If objCheck.Checked = True Then
                ' A checked chkService sends the ID to the service array. Otherwise it goes to the
                ' expense array.
                If CType(row.FindControl("chkService"), CheckBox).Checked = True Then
                    arrTE(i) = row.Cells(11).Text
                    i = i + 1
                Else
                    arrEL(j) = row.Cells(11).Text
                    j = j + 1
                End If
            End If
        Next
        ' ReDim Preserve to -1 gives a zero-length array, which the next check relies on when
        ' nothing of that kind was ticked.
        ReDim Preserve arrTE(i - 1)
        ReDim Preserve arrEL(j - 1)

        ' Both arrays empty means no line was ticked. The user is alerted and no redirect happens.
        If arrTE.Length < 1 And arrEL.Length < 1 Then

            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','None of the time or expense records have been selected.'); </script>")

            Exit Sub
        End If

        'Add items to session
        Session.Add("SubmitTEIDs", arrTE)
        ' The submit page reads these keys. SubmitFilterOn tells it to limit the listing to these
        ' IDs.
        Session.Add("SubmitELIDs", arrEL)
        Session.Add("SubmitFilterOn", True)
        MaintainScrollPositionOnPostBack = False
        ' PSubmit tells the submit page that the call came from the vendor bill form.
        Response.Redirect("..\TimeExpense\SubmitForm.aspx?PSubmit=" & "FrmVendorBill")

    End Sub

    ''' <summary>
    ''' Opens the time and expense popup for the current vendor.
    ''' </summary>
    Protected Sub lnkTD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkTD.Click

        ' Without a vendor there is nothing to list.
        If txtVendorID.Text.Trim = "" Then
            Exit Sub
        End If

        ' The grid is filled before the popup is shown, so it opens with current rows.
        fp_fillTEGrid()

        pnlfrmTE.Visible = True
        pnlfrmTE.Style.Add("top", "150px")
        pnlfrmTE.Style.Add("left", "245px")
        ' Disabling the main panels keeps the form from being edited while the popup is open.
        Panel1.Enabled = False
        pnlVBItemDetails.Enabled = False
        pnlBottom.Enabled = False

    End Sub

    ''' <summary>
    ''' Closing is handled entirely by fp_ClickCloseTE.
    ''' </summary>
    Protected Sub lnkCloseTE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCloseTE.Click
        fp_ClickCloseTE()
    End Sub

#End Region

End Class
