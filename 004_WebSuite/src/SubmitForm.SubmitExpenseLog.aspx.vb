' Loads the expense log rows listed in Session("SubmitELIDs") and applies to each one the action
' picked by the page's radio buttons: unsubmit, approve, reject, submit to a manager, or submit to
' a chosen employee. Each action rewrites ApprovalStatus, ApprovedBy and sometimes ELPosted on the
' in-memory row. All modified rows are then written back in one adapter update. A single
' notification is sent at the end, using the recipient array that the workflow and list-building
' calls shared along the way.
Imports System
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Partial Class SubmitForm
Inherits System.Web.UI.Page

#Region " Submit Expense Log "

  	''' <summary>
  	''' Returns True when the loop, the update and the notification all finish, and False when an
  	''' exception is caught. If the chosen-employee list is empty, it leaves early and returns False
  	''' without saving anything.
  	''' </summary>
  	Friend Function cmdSubmit_ClickEL(ByVal conn As OleDbConnection) As Boolean
		' This Fx will return a false if the Expense Log Submit operation resulted in an error
		Dim LineItem() As String
		Dim Ds As DataSet
		Dim oRow() As DataRow
		Dim valELID As String
		Dim ApprovalStatus As String = ""
		Dim Specified_Approver_ID As String
		Dim cmdBuilder As OleDbCommandBuilder
		Dim oAdapter As OleDbDataAdapter
		Dim strSQLString As String
		Dim strHeader As String
		Dim str_Message As String
		Dim AryTmp() As String

		str_Message = ""
    Specified_Approver_ID = Nothing
    LineItem = Session("SubmitELIDs")
    ds = New DataSet
    strSQLString = ""

    strSQLString = "SELECT ExpenseLog.ELID, ExpenseLog.EmployeeID, ExpenseLog.ProjectID, ExpenseLog.ExpID, ExpenseLog.ELDescription, ExpenseLog.ELCost,"
    strSQLString += " ExpenseLog.ELMarkup, ExpenseLog.ELBillable, ExpenseLog.ELChgAmt, ExpenseLog.ELMemo, ExpenseLog.ELBilled, ExpenseLog.ELDate, ExpenseLog.TransactionID,"
    strSQLString += " ExpenseLog.ELUnits, ExpenseLog.TransNumOld, ExpenseLog.ELMemoFlag, ExpenseLog.ELPosted, ExpenseLog.ELFlag1, ExpenseLog.ELFlag2, ExpenseLog.ELFlag3,"
    strSQLString += " ExpenseLog.ELTax1, ExpenseLog.ELTax2, ExpenseLog.ELTax3, ExpenseLog.ELTaxFlag, ExpenseLog.Reimbursable, ExpenseLog.ELPaid, ExpenseLog.IsProduct, ExpenseLog.isSub,"
    strSQLString += " ExpenseLog.LastUpdated, ExpenseLog.ApprovedBy, ExpenseLog.ApprovalStatus"
    strSQLString += " FROM ExpenseLog "

    ' The WHERE clause comes from session state, so which rows are loaded depends on whether the
    ' user is a reviewer. Rows outside that filter cannot be found below and are silently ignored.
    If Session("TEReviewer") = True Then
      strSQLString += Session("ELRevSqlWhere")
    Else
      strSQLString += Session("EL_Where")
    End If

    oAdapter = New OleDbDataAdapter(strSQLString, conn)
    ' The command builder generates the UPDATE used by oAdapter.Update later. This needs the key
    ' column ELID to be in the SELECT list.
    cmdBuilder = New OleDbCommandBuilder(oAdapter)
    ' The fill happens outside the Try, so a query error here goes to the caller rather than
    ' returning False.
    oAdapter.Fill(ds, "DataEL")
    strHeader = "Selected entries were successfully Submitted for Approval"

    Try

      For Each valELID In LineItem
        If Not valELID Is Nothing Then
          ' Looks the ID up as a quoted string in the already loaded table. An ID that matches
          ' nothing gives an empty array and the entry is skipped.
          oRow = ds.Tables("DataEL").Select("ELID='" & valELID.ToString & "'")
        Else
          oRow = Nothing
        End If
        If Not oRow Is Nothing AndAlso oRow.Length > 0 Then
          ' AryTmp is passed here and to every list-building call below. Its final contents decide
          ' whether a notification goes out and who receives it.
          mdlGProc.gp_ProcessWorkFlow(Me.Page, oRow(0), "ExpenseLog", Nothing, AryTmp)
        End If

        If Not oRow Is Nothing AndAlso oRow.Length > 0 Then
          ' Only rows with ELPosted = 0 are changed. Any other value only switches the header text
          ' to the skipped message.
          If oRow(0).Item("ELPosted") = 0 Then
            If Me.rbUnSubmit.Checked Then

              ' Unsubmit only resets rows whose status is null or 1. A row in any other status
              ' keeps it.
              If IsDBNull(oRow(0).Item("ApprovalStatus")) OrElse oRow(0).Item("ApprovalStatus") = 1 Then
                oRow(0).BeginEdit()
                oRow(0).Item("ApprovalStatus") = 0
                Specified_Approver_ID = oRow(0).Item("EmployeeID")
                oRow(0).EndEdit()
              End If

            ElseIf Me.rbApprove.Checked Then

              ' Both IDs are uppercased, so "ab" and "AB" count as the same user. This branch
              ' approves the user's own entries when the session setting allows it.
              If Session("gi_ELAllowApproveOwnTime") = True And oRow(0).Item("EmployeeID").ToString.ToUpper = Session("gs_UserID").ToUpper Then
                'Then User can approve their own TEs (Overrides nested Reviewer and Approver settings) 
                oRow(0).BeginEdit()
                oRow(0).Item("ApprovalStatus") = 2 ' Approved
                ' Payroll keeps ELPosted at 0, as the existing comment says. Any other submit type
                ' sets -1, which is True in VB.
                If Me.cmbSubmitType.SelectedValue = "Payroll" Then
                  oRow(0).Item("ELPosted") = 0 ' Prevent auto-posting to job costing and prevent itbms Marking
                Else
                  oRow(0).Item("ELPosted") = -1
                End If

                ApprovalStatus = Session("gs_UserID")
                oRow(0).Item("ApprovedBy") = ApprovalStatus
                ls_EmpEntryBelongTo = oRow(0).Item("EmployeeID") & ""
                Specified_Approver_ID = ls_EmpEntryBelongTo
                oRow(0).EndEdit()

                If mdlGProc.gf_BuildListOfUsersForEmailAndNotification(AryTmp, ls_EmpEntryBelongTo.Trim) = True Then
                  str_Message = "Approve Expense"
                Else
                  str_Message = ""
                End If

              ElseIf Session("giELAllowPost") = False Or (Session("gi_ELAllowApproveOwnTime") = False And oRow(0).Item("EmployeeID").ToString.ToUpper = Session("gs_UserID").ToUpper) Then
                'Then Approval of own TEs is not allowed (Overrides nested Reviewer and Approver settings) 
              Else
                ' Reached when posting is allowed and the row does not belong to the current user.
                ' It applies the same approval steps as the own-entry branch.
                oRow(0).BeginEdit()
                oRow(0).Item("ApprovalStatus") = 2 ' Approved
                If Me.cmbSubmitType.SelectedValue = "Payroll" Then
                  oRow(0).Item("ELPosted") = 0 ' Prevent auto-posting to job costing and prevent itbms Marking
                Else
                  oRow(0).Item("ELPosted") = -1
                End If

                ApprovalStatus = Session("gs_UserID")
                oRow(0).Item("ApprovedBy") = ApprovalStatus
                ls_EmpEntryBelongTo = oRow(0).Item("EmployeeID") & ""
                Specified_Approver_ID = ls_EmpEntryBelongTo
                oRow(0).EndEdit()

                If mdlGProc.gf_BuildListOfUsersForEmailAndNotification(AryTmp, ls_EmpEntryBelongTo.Trim) = True Then
                  str_Message = "Approve Expense"
                Else
                  str_Message = ""
                End If

              End If
            ElseIf Me.rbReject.Checked Then
              ' Rejection only moves a row from status 1 or 3 to 4. Null and other statuses are
              ' left alone.
              If Not IsDBNull(oRow(0).Item("ApprovalStatus")) Then
                If oRow(0).Item("ApprovalStatus") = 1 Or oRow(0).Item("ApprovalStatus") = 3 Then
                  oRow(0).BeginEdit()
                  oRow(0).Item("ApprovalStatus") = 4 ' Rejected 
                  ApprovalStatus = oRow(0).Item("ApprovedBy") & ""
                  ls_EmpEntryBelongTo = oRow(0).Item("EmployeeID") & ""
                  Specified_Approver_ID = ls_EmpEntryBelongTo
                  oRow(0).EndEdit()

                  If mdlGProc.gf_BuildListOfUsersForEmailAndNotification(AryTmp, ls_EmpEntryBelongTo.Trim) = True Then
                    str_Message = "Reject Expense"
                  Else
                    str_Message = ""
                  End If

                End If
              End If
            Else
              ' The edit opened here stays open until the LastUpdated stamp below, so all the
              ' submit changes end in one EndEdit.
              oRow(0).BeginEdit()
              Dim Specified_ID As String = ""
              If Me.rbClientmanager.Checked Or Me.rbProjManager.Checked Or Me.rbEmpManager.Checked Then
                ' The approver ID is resolved from the row's project for any of the three manager
                ' options.
                Specified_ID = mdlGProc.gp_GetSubmitToID(Me.Page, oRow(0).Item("ProjectID").ToString, "")
                ' Status transitions: null or 0 becomes 1, and 4 becomes 1. A status of 1 becomes
                ' 3 only if the approver changes. For example, ApprovedBy "A1" with new ID "B2"
                ' gives 3. Status 2 or 3 keeps its status and ApprovedBy.
                If IsDBNull(oRow(0).Item("ApprovalStatus")) Then
                  oRow(0).Item("ApprovalStatus") = 1
                  oRow(0).Item("ApprovedBy") = Specified_ID
                  Specified_Approver_ID = Specified_ID
                ElseIf oRow(0).Item("ApprovalStatus") = 0 Then
                  oRow(0).Item("ApprovalStatus") = 1
                  oRow(0).Item("ApprovedBy") = Specified_ID
                  Specified_Approver_ID = Specified_ID
                ElseIf oRow(0).Item("ApprovalStatus") = 1 Then
                  If Specified_ID <> oRow(0).Item("ApprovedBy") & "" Then oRow(0).Item("ApprovalStatus") = 3
                  oRow(0).Item("ApprovedBy") = Specified_ID
                  Specified_Approver_ID = Specified_ID
                ElseIf oRow(0).Item("ApprovalStatus") = 4 Then
                  oRow(0).Item("ApprovalStatus") = 1
                  oRow(0).Item("ApprovedBy") = Specified_ID
                  Specified_Approver_ID = Specified_ID
                End If

                If mdlGProc.gf_BuildListOfUsersForEmailAndNotification(AryTmp, Specified_ID) = True Then
                  str_Message = "Submit Expense"
                Else
                  str_Message = ""
                End If

              End If

              If Me.rbSubmitTo.Checked Then
                If cmbEmp.Items.Count = 0 Then
                  Exit Function
                End If

                ' The value is uppercased before the "SUPERVISOR" check, so that check ignores
                ' case.
                Dim str_SpecifiedID As String = Me.cmbEmp.SelectedValue.ToString().ToUpper.Trim()

                If str_SpecifiedID <> "SUPERVISOR" Then
                  ' Keeps the text before the "|. " separator. For example, "E07|. Some Name"
                  ' gives "E07". A value without the separator makes IndexOf return -1, Substring
                  ' throws, and the function returns False.
                  str_SpecifiedID = str_SpecifiedID.Substring(0, str_SpecifiedID.IndexOf("|. ")).Trim
                End If

                Specified_Approver_ID = str_SpecifiedID
                ' Applies the same status transitions as the manager branch, using the chosen
                ' employee's ID.
                If IsDBNull(oRow(0).Item("ApprovalStatus")) Then
                  oRow(0).Item("ApprovalStatus") = 1
                  oRow(0).Item("ApprovedBy") = str_SpecifiedID
                  Specified_Approver_ID = str_SpecifiedID
                ElseIf oRow(0).Item("ApprovalStatus") = 0 Then
                  oRow(0).Item("ApprovalStatus") = 1
                  oRow(0).Item("ApprovedBy") = str_SpecifiedID
                  Specified_Approver_ID = str_SpecifiedID
                ElseIf oRow(0).Item("ApprovalStatus") = 1 Then
                  If str_SpecifiedID <> oRow(0).Item("ApprovedBy") & "" Then oRow(0).Item("ApprovalStatus") = 3
                  oRow(0).Item("ApprovedBy") = str_SpecifiedID
                  Specified_Approver_ID = str_SpecifiedID
                ElseIf oRow(0).Item("ApprovalStatus") = 4 Then
                  oRow(0).Item("ApprovalStatus") = 1
                  oRow(0).Item("ApprovedBy") = str_SpecifiedID
                  Specified_Approver_ID = str_SpecifiedID
                End If


                ' The chosen ID is kept in ViewState, and that stored value is what the recipient
                ' list is built from.
                Me.ViewState("Specified_ID") = str_SpecifiedID.Trim()
                If mdlGProc.gf_BuildListOfUsersForEmailAndNotification(AryTmp, Me.ViewState("Specified_ID")) = True Then
                  str_Message = "Submit Expense"
                Else
                  str_Message = ""
                End If

              End If

            End If

            ' Every row that reaches this point, whatever the action, gets a UTC timestamp. That
            ' change alone marks the row Modified, so it is included in the update.
            oRow(0).Item("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            oRow(0).EndEdit()

          Else
            strHeader = "Some of the Entries were skipped because they were already Approved"
          End If
        End If
      Next

      ' Only rows in the Modified state are sent, and the builder's UPDATE writes each one. An
      ' exception earlier in the loop skips this step, so nothing from the batch is saved.
      If ds.HasChanges(Data.DataRowState.Modified) Then
        Dim MyTestArray() As DataRow
        MyTestArray = ds.Tables("DataEL").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent)
        oAdapter.Update(ds.Tables("DataEL").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent)) 'This sends the updated datatable back to the database for updating
      End If

      oRow = Nothing
      ' str_Message is overwritten on each row, so the last row that set a message decides the
      ' text. The memo box is attached only for approve and reject.
      If str_Message <> "" And (Not IsNothing(AryTmp) AndAlso AryTmp.Length > 0) Then
        If Me.rbApprove.Checked Or Me.rbReject.Checked Then
          mdlGProc.gf_SendNotification(Me.Page, AryTmp, Session("gs_UserID"), str_Message, conn, "Submit", txtMemo)
        Else
          mdlGProc.gf_SendNotification(Me.Page, AryTmp, Session("gs_UserID"), str_Message, conn, "Submit", Nothing)
        End If

      End If

      cmdSubmit_ClickEL = True

    Catch e As Exception
      ' The exception is passed to the shared handler and the caller gets False. Row changes made
      ' before the failure stay only in memory.
      Call gp_ExceptionHandler(e, False, "cmdSave_Click")
      cmdSubmit_ClickEL = False
    End Try

	End Function

#End Region

End Class
