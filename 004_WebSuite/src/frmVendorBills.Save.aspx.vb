' Saves a vendor bill and its current line item, then refreshes the page. A click on lnkSave runs
' fp_SaveVendorBill, which calls fp_SaveChanges. That method checks the inputs, writes the bill
' header, and checks the closing date and paid status. It then deletes the old copy of an edited
' line, inserts the line again and posts the bill to payables. Only when fp_SaveChanges returns
' False through its ByRef flag does the caller clear the line entry and reload both grids. Session
' values supply the labels, permissions, data provider, connection and row GUID used along the
' way.
#Region "Imports"
Imports System
Imports System.Data.OleDb
#End Region

Partial Public Class frmVendorBills
    Inherits BasePage

#Region "Declarations"

#End Region

#Region "Save"

    ''' <summary>
    ''' Save runs in a fixed order: checks, bill header, line-item checks, removal of the old line,
    ''' insert, then posting to payables. pExitSave comes back True when vendor or bill number
    ''' is missing, a header was just added, or a check stops the save early. The caller then skips
    ''' clearing and refreshing.
    ''' </summary>
    Private Sub fp_SaveChanges(Optional ByRef pExitSave As Boolean = False)

#Region "Declarations"

        Dim lb_AddedVB As Boolean
        Dim lb_IsPaid As Boolean
        Dim ls_Error As String
        Dim ls_QueryExec As String = String.Empty
        Dim ls_VendorCusLabel As String
        Dim ls_ProjectCusLabel As String
        Dim ls_ActivityCusLabel As String

#End Region

#Region "Assign Values"
        ls_Error = String.Empty
        lb_IsPaid = False
        lb_AddedVB = False
        ls_VendorCusLabel = ""
        ls_ProjectCusLabel = ""
        ls_ActivityCusLabel = ""
#End Region

#Region "check Empty String"

        ' Or means an empty vendor or an empty bill number stops the save. When the session label
        ' is empty the alert says "Vendor Id"; a label such as "Supplier" gives "Supplier Id".
        If txtVendorID.Text = "" Or txtBillNo.Text = "" Then

            ls_VendorCusLabel = IIf(Session("VNDRCustonLabel") = "", "Vendor Id", Session("VNDRCustonLabel") & " Id")

            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','Please Enter " & ls_VendorCusLabel & " and Bill No '); </script>")

            pExitSave = True
            Exit Sub
        End If

#End Region

#Region "save fields to VendorBilltable"

        ' lb_AddedVB comes back through the ByRef argument. blnIsClosed is read right after this
        ' call, and a True value also ends the save.
        fp_AddinVendorBillTable(lb_AddedVB)
        If blnIsClosed = True Then
            pExitSave = True
            Exit Sub
        End If
        ' When a header has just been inserted, the save stops before any line-item work. The
        ' caller therefore leaves the entered line in place and does not refresh the grids.
        If lb_AddedVB = True Then
            pExitSave = True
            Exit Sub
        End If
#End Region

#Region "Insert New Items"

        ' A line item needs both a project and an activity. The labels fall back to "Project Id"
        ' and "Activity Id" the same way as the vendor label.
        If txtProj.Text = "" Or txtActivity.Text = "" Then

            ls_ProjectCusLabel = IIf(Session("gs_Project_CusLabels_0") = "", "Project Id", Session("gs_Project_CusLabels_0") & " Id")
            ls_ActivityCusLabel = IIf(Session("Activity_CustomLabel") = "", "Activity Id", Session("Activity_CustomLabel") & " Id")

            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message",
                                                           "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','Please Enter " & ls_ProjectCusLabel & " and " & ls_ActivityCusLabel & " for New Line Item'); </script>")
            pExitSave = True
            Exit Sub
        End If
#End Region

#Region "Check for Closing Date"
        ' SelectedIndex -1 means no grid row is being edited. For a selected row, the text of cell
        ' 18 is parsed with CDate. Because the test is <=, a line dated on the closing date itself
        ' is also rejected.
        If gridVendorBillsItems.SelectedIndex <> -1 Then
            If CDate(gridVendorBillsItems.SelectedItem.Cells(18).Text.Trim) <= Session("gs_ClosingDate") Then
                Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message",
                                                               "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','Cannot Update! ,Line item date cannot be older than the closing date.'); </script>")
                pExitSave = True
                Exit Sub
            End If
        End If
#End Region

#Region "Check to see if record has been Paid or Linked to an AR invoice"
        Dim index As Integer
        If gridVendorBillsItems.SelectedIndex <> -1 Then

            ' The status column is found by its bound field name, not by a fixed position.
            index = GetDataGridBoundColumnIndexByName(gridVendorBillsItems, "BillStatus")

            ' A status of "P" or "L" sets lb_IsPaid. That flag blocks the delete below and is
            ' passed on to the insert routine.
            If Not IsNothing(gridVendorBillsItems.SelectedItem.Cells(index).Text.Replace("&nbsp;", "")) _
                AndAlso (gridVendorBillsItems.SelectedItem.Cells(index).Text.Trim = "P" Or gridVendorBillsItems.SelectedItem.Cells(index).Text = "L") Then
                lb_IsPaid = True
            End If
        End If
#End Region

#Region "Delete the record from Expense Table"
        'if the line item is updated, delete the existing and add as a new line item
        Dim ls_GridGuid As String = mdlGProc.gf_IsGuidMalformed(Session("ls_GridGuid"))

        ' When checked, the old row is deleted from ExpenseLog only if fs_isService is "False",
        ' and fp_AddNew2TE is called. When unchecked, the old row is deleted from TimeEntry only
        ' if fs_isService is "True", and fp_AddNew2EL is called.
        If chkdServiceOrExp.Checked = True Then

            If Session("fs_isService") = "False" Then

                Try

                    ' A missing session GUID becomes an empty string so that ToString below does
                    ' not fail on Nothing.
                    If Session("ls_GridGuid") Is Nothing Then Session("ls_GridGuid") = ""
                    ' JET expects the GUID inside braces, while other providers take it plainly
                    ' quoted. In both cases single quotes are doubled.
                    If Session("gs_DataProvider") = "JET" Then
                        ls_QueryExec = "DELETE FROM ExpenseLog WHERE ELID='{" & Session("ls_GridGuid").ToString.Replace("'", "''") & "}'"
                    Else
                        ls_QueryExec = "DELETE FROM ExpenseLog WHERE ELID='" & Session("ls_GridGuid").ToString.Replace("'", "''") & "'"
                    End If

                    'Don't execute delete and insert procedure if the Line Item has been 
                    'Paid or linked to AR invoice
                    If Not lb_IsPaid Then
                        ' ls_GridGuid comes from gf_IsGuidMalformed. The delete runs only when
                        ' that result is not empty, so a brand-new line skips it.
                        If ls_GridGuid <> "" Then
                            ' Update permission is checked only when an existing row would be
                            ' replaced.
                            If Session("giVB_AllowUpdate") = False Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message",
                                                          "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','You don\'t have permission to Update Record, Please contact your System Administrator.'); </script>")
                                pExitSave = True
                                Exit Sub
                            End If
                            ' gf_ExecuteQuery returns error text. Any non-empty text clears the
                            ' session value ls_GridVBGuid.
                            ls_Error = gf_ExecuteQuery(Session("CnGlobal"), ls_QueryExec)
                            If ls_Error <> "" Then
                                Session("ls_GridVBGuid") = ""
                            End If
                        End If
                    End If

                Catch Ex As Exception
                    ' The exception is handed to gp_ExceptionHandler with False, and the save goes
                    ' on to the insert step.
                    gp_ExceptionHandler(Ex, False, "")
                End Try

            End If

            fp_AddNew2TE(lb_IsPaid)
        Else

            If Session("fs_isService") = "True" Then
                Try

                    If Session("ls_GridGuid") Is Nothing Then Session("ls_GridGuid") = ""
                    If Session("gs_DataProvider") = "JET" Then

                        ls_QueryExec = "DELETE FROM TimeEntry WHERE TEID='{" & Session("ls_GridGuid").ToString.Replace("'", "''") & "}'"
                    Else
                        ls_QueryExec = "DELETE FROM TimeEntry WHERE TEID='" & Session("ls_GridGuid").ToString.Replace("'", "''") & "'"
                    End If

                    'Don't execute delete and insert procedure if the Line Item has been 
                    'Paid or linked to AR invoice
                    If Not lb_IsPaid Then
                        If ls_GridGuid <> "" Then
                            ' Unlike the ExpenseLog branch, this permission check is skipped while
                            ' the session is in NewMode.
                            If CBool(Session("giVB_AllowUpdate") = False AndAlso Not Session("NewMode") = True) = True Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message",
                                                            "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','You don\'t have permission to Update Record, Please contact your System Administrator.'); </script>")
                                pExitSave = True
                                Exit Sub
                            End If
                            ls_Error = gf_ExecuteQuery(Session("CnGlobal"), ls_QueryExec)
                            If ls_Error <> "" Then
                                Session("ls_GridVBGuid") = ""
                            End If
                        End If
                    End If
                Catch Ex As Exception
                    gp_ExceptionHandler(Ex, False, "")
                End Try
            End If

            fp_AddNew2EL(lb_IsPaid)

        End If
#End Region

        ' Once a line is saved, the vendor field is disabled and the lookup image's click returns
        ' false. This keeps the bill's vendor fixed.
        txtVendorID.Enabled = False
        imgListVendorID.Attributes.Add("onclick", "javascript:return false;")
        ' Posts the bill identified by the ViewState GUID to the payables tables as a VENDOR
        ' payee.
        gp_InsertVBIntoAPTables(ViewState("VendorBillGuidID"), PayeeType.VENDOR)

        ' A failure to write the event log is swallowed, so it cannot undo a save that has already
        ' happened.
        Try
            mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor Bills", "New", txtVendorID.Text)
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveVendorBill()
        ' NewMode is reset after every save attempt, including ones that stopped early.
        Session("NewMode") = False
    End Sub

    Private Sub fp_SaveVendorBill()

        Dim lb_AddedVB As Boolean = False

#Region "Invoke Save procedure"
        ' True means the header was just inserted or the save stopped early. The line item stays and
        ' the grids are not refreshed.
        fp_SaveChanges(lb_AddedVB)
        If lb_AddedVB = True Then
            Exit Sub
        End If

#End Region

        ' Reached only after a full save: the line entry is cleared and the footer links are
        ' enabled again from the session permissions.
        fp_ClearLineItem()

#Region "set footer"
        lnkNew.Enabled = Session("giVB_AllowAddNew")
        lnkSubmit.Enabled = Session("giVB_AllowSubmit")
#End Region


#Region "Bring back the VBID to previous page"

        Dim ls_VBID As String = Nothing
        ' The bill ID string from ViewState reloads the items grid at page 0. The previous-bills
        ' grid keeps its current page and the row count chosen in ddRows.
        ls_VBID = ViewState("VendorBillGuidID_AsString")
        fp_fillGridVendorBillItems(ls_VBID, 0)
        fp_fillGridPreviousVendorBill(gridPreviousVBs.CurrentPageIndex, "", ddRows.SelectedItem.Value)

        lnkUpdateVB.Visible = True
        lnkUpdateVB.Enabled = True
#End Region

    End Sub

    ''' <summary>
    ''' Counts VendorBill rows whose BillNumber equals the argument. A count of 0 returns False; a
    ''' count of 1 or more shows an alert and returns True.
    ''' </summary>
    Private Function ff_IsDuplicateVBID(ByVal NewEmpID As String) As Boolean

        Dim iResult As Double

        ' The placeholders receive the table name, the column name and the value with its single
        ' quotes doubled.
        Dim lsSql As String = "SELECT COUNT(*) FROM {0} WHERE {1}='{2}';"

        lsSql = String.Format(lsSql, "VendorBill", "BillNumber", Replace(NewEmpID, "'", "''"))

        iResult = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"), "Double")

        If iResult > 0 Then

            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message",
                                                          "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','You have entered a duplicate Bill ID. Bill ID must be a unique value.'); </script>")

            ff_IsDuplicateVBID = True
            Exit Function
        End If

        ff_IsDuplicateVBID = False

    End Function

    'This function checks for the Bill Date format
    Private Function VBill_Date() As String

        ' Writes into ls_VBdate and returns the same text. CDate throws on text it cannot parse,
        ' and turns a valid date back into a string in the current culture's format.
        ls_VBdate = txtDate.Text.Trim

        ' JET gets the date wrapped in # marks with ", " after it; other providers get it in
        ' single quotes followed by a comma. Either form is ready to be placed before the next
        ' value in a SQL value list.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            ls_VBdate = " #" & CDate(ls_VBdate) & "#, "
        Else
            ls_VBdate = "'" & CDate(ls_VBdate) & "',"
        End If

        VBill_Date = ls_VBdate
    End Function

#End Region

End Class
