Imports System.Data.OleDb
Imports System
Imports Microsoft.VisualBasic
Imports BQTimeLock2015Netx64

Namespace AllocateHrsUnits
Partial Public Class Project_AllocateHrsUnits
    Inherits System.Web.UI.Page

#Region "Const"

#End Region

#Region " Private variable: HTML Layout"

#End Region
#Region "Fun/Sub: Private"
    'DataTable to fill Datagrid
    Private Function fp_GetEmpVenWithGroups(
                            ) As DataTable
        ' Builds one query whose single ID column lists active employees as "EmployeeID |. First
        ' Last |. VEN or EMP" and, through a UNION, employee groups as "EGID |. EGName |.
        ' IsGroup".
        Dim ls_SQL As String
        Dim lb_IsAssignedOnProjControl As Boolean
        Dim ls_IsProjectControlON As String = String.Empty


        ls_SQL = ""


        ls_IsProjectControlON = ""
        ' The control-member count is looked up only when a project is entered and project control
        ' is on for it; otherwise the count stays "0" and every active resource is listed.
        lb_IsAssignedOnProjControl = mdlTimeExpense.gf_IsProjectControlON(txtProject.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))

        If txtProject.Text.Trim <> String.Empty And lb_IsAssignedOnProjControl Then
            ls_IsProjectControlON = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 1 AND ProjectID ='" & Replace(txtProject.Text.Trim, "'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection)) 'this is to filter the employees who are attached in project control
        Else
            ' The numeric 0 is stored as the string "0", which the checks below compare against.
            ls_IsProjectControlON = 0 ' this will fetch all the resources
        End If

        ' When checked, vendors and vendor groups are included. When unchecked, vendors are
        ' limited by VendorType and vendor groups are excluded.
        If chk_Vendor.Checked = CBool("True") Then
            ' JET and SQL need different null and conditional syntax (iif/isnull versus
            ' ISNULL/CASE), so each branch builds the same list in its own dialect.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ls_SQL = "SELECT EmployeeID + ' |. ' +iif(isnull(EmpFName),'',EmpFName) + ' ' + iif(isnull(EmpLName),'',EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee WHERE ((Status = 'Active' ))"

                ' A nonzero count limits employees to those linked to the project in
                ' ProjectControl with ControlType 1. Groups are not filtered by the project.
                If ls_IsProjectControlON <> "0" Then   'resources created on the fly cannot be viewed from time ,so they are deducted
                    ls_SQL = ls_SQL & " AND EmployeeID IN("
                    ls_SQL = ls_SQL & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & Replace(txtProject.Text.Trim, "'", "''") & "'"
                    ls_SQL = ls_SQL & ") "
                End If
                ls_SQL = ls_SQL & "  UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + 'IsGroup' AS ID FROM EmployeeGroup    "
            ElseIf UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_SQL = "SELECT EmployeeID + ' |. ' + ISNULL(EmpFName,'') + ' ' + ISNULL(EmpLName,'') + ' |. ' + (CASE WHEN (Employee.IsSub=-1) THEN 'VEN' ELSE 'EMP' END) as ID FROM Employee WHERE ((Status = 'Active' ))"

                If ls_IsProjectControlON <> "0" Then   'resources created on the fly cannot be viewed from time ,so they are deducted
                    ls_SQL = ls_SQL & " AND EmployeeID IN("
                    ls_SQL = ls_SQL & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & Replace(txtProject.Text.Trim, "'", "''") & "'"
                    ls_SQL = ls_SQL & ") "
                End If
                ls_SQL = ls_SQL & "  UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + 'IsGroup' AS ID FROM EmployeeGroup    "
            End If
            ' This WHERE lands on the last SELECT of the UNION, so it filters only EmployeeGroup
            ' rows and drops inactive groups.
            ls_SQL = ls_SQL & "WHERE IsInActive  <> -1 "
        ElseIf chk_Vendor.Checked = CBool("False") Then

            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' CInt(False) is 0, so an employee passes if IsSub is 0 or null, or if VendorType
                ' is nonzero or null. A vendor with IsSub -1 and VendorType 0 is left out.
                ls_SQL = "SELECT EmployeeID + ' |. ' +iif(isnull(EmpFName),'',EmpFName) + ' ' + iif(isnull(EmpLName),'',EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee WHERE ((Status = 'Active' AND ((IsSub = 0 OR IsSub IS NULL) OR (VendorType <>" & CInt(False) & " OR VendorType IS NULL)))) "
                If ls_IsProjectControlON <> "0" Then   'resources created on the fly cannot be viewed from time ,so they are deducted
                    ls_SQL = ls_SQL & " AND EmployeeID IN("
                    ls_SQL = ls_SQL & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & Replace(txtProject.Text.Trim, "'", "''") & "'"
                    ls_SQL = ls_SQL & ") "
                End If
                ls_SQL = ls_SQL & " UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + 'IsGroup' AS ID FROM EmployeeGroup WHERE IsVendorGroup <> -1   "
            ElseIf UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_SQL = "SELECT EmployeeID + ' |. ' + ISNULL(EmpFName,'') + ' ' + ISNULL(EmpLName,'')  + ' |. ' + (CASE WHEN (Employee.IsSub=-1) THEN 'VEN' ELSE 'EMP' END) as ID FROM Employee WHERE ((Status = 'Active' AND ((IsSub = 0 OR IsSub IS NULL) OR (VendorType <>" & CInt(False) & " OR VendorType IS NULL)))) "
                If ls_IsProjectControlON <> "0" Then   'resources created on the fly cannot be viewed from time ,so they are deducted
                    ls_SQL = ls_SQL & " AND EmployeeID IN("
                    ls_SQL = ls_SQL & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & Replace(txtProject.Text.Trim, "'", "''") & "'"
                    ls_SQL = ls_SQL & ") "
                End If
                ls_SQL = ls_SQL & " UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + 'IsGroup' AS ID FROM EmployeeGroup WHERE IsVendorGroup <> -1   "

            End If
            ' AND extends the group query's "WHERE IsVendorGroup <> -1", so only active non-vendor
            ' groups remain.
            ls_SQL = ls_SQL & "AND IsInActive  <> -1 "
        End If

        Return gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, 0, 10, CInt(Session("MaximumRecords")), True)
    End Function


    ''' <summary>
    ''' Shows the main panel and sets the employee grid 208px from the top.
    ''' </summary>
    Private Sub fp_SetControlLoc()


        panelmain2.Style("visibility") = "visible"
        panelmain2.Style("display") = "block"
        gridEmpControlData.Style("top") = "208px"
    End Sub

    ''' <summary>
    ''' pType selects the work: "ALLOCATION" emails and messages the allocated employee or group,
    ''' and "NOTIFICATIONS" sends to the members registered for a line. Any other value does
    ''' nothing.
    ''' </summary>
    Private Sub fp_SendNotificationsAndEmails(ByVal pType As String, Optional ByVal pLineID As String = "", Optional ByVal StartDate As String = "", Optional ByVal EndDate As String = "", Optional ByVal IsExpense As Short = 0, Optional ByVal ID As String = "", Optional ByVal Units As Double = 0, Optional ByVal ProjectID As String = "")
        Dim ls_SQL As String
        ' The sender address is read for every call but used only by the NOTIFICATIONS branch.
        Dim ls_From As String = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "SMTP_EMAIL_FROM", "", False, "")
        Select Case pType

            Case "ALLOCATION"
                ' The setting key is the upper-cased employee or group ID plus
                ' "_NOTIFY_ALLOCATE_VIA_EMAIL". Its default "0" converts to False, so nothing is
                ' sent unless it is enabled.
                If CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), txtEmployee.Text.Trim.ToUpper + "_NOTIFY_ALLOCATE_VIA_EMAIL", "0", True, "")) Then
                    Dim ls_EmployeeMail As String = ""
                    ' The one-element field and value arrays go to the report unfilled.
                    Dim lsa_SelFields(0) As String
                    Dim lsa_SelValues(0) As String
                    Dim ls_ReportsPath As String
                    Dim ldt_ActDet As DataTable
                    Dim ls_EmpID As String
                    ls_ReportsPath = CStr(Session("ReportsPath") & "\Employee\Employee Allocation Units Summary.rpt")
                    Dim Quantity As String = ""
                    ' An entered activity makes the message say "Hours"; otherwise it says
                    ' "Units".
                    Quantity = IIf(txtActivity.Text <> "", "Hours", "Units")

                    ' "IsGroup" in the hidden field means txtEmployee holds an EGID. Each member
                    ' of that group is then notified separately.
                    If hdnEmployee.Value = "IsGroup" Then
                        ldt_ActDet = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID = '" & Replace(txtEmployee.Text.Trim, "'", "''") & "';", True)
                        If ldt_ActDet.Rows.Count > 0 Then
                            For iCount As Integer = 0 To ldt_ActDet.Rows.Count - 1
                                ls_EmpID = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & Replace(Convert.ToString(ldt_ActDet.Rows(iCount)("EmployeeID")), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))

                                ' The mail argument is tab-separated: the address, an empty field,
                                ' then the text. For example, user ABC allocating hours gives
                                ' "addr<TAB><TAB>ABC has allocated Hours to you".
                                ls_EmployeeMail = ls_EmpID + vbTab + "" + vbTab & Session("gs_UserID") & " has allocated " & Quantity & " to you"


                                ' The emailed report is skipped for a member with no address, but
                                ' the in-app message below is still sent.
                                If ls_EmpID <> "" Then
                                    ' The selection formula limits the report to this member's
                                    ' EmployeeProjectData rows.
                                    mdlReports.gp_PrintReport("EMAIL", ls_ReportsPath, "{EmployeeProjectData.EmployeeID}='" & ldt_ActDet.Rows(iCount)("EmployeeID") & "'", 0, lsa_SelFields, lsa_SelValues, ls_EmployeeMail, False, "", False, Nothing, True, False, "", "", "")
                                End If

                                ' The message setting is keyed by the logged-in user, not the
                                ' recipient. A value of "1" suppresses messages for every
                                ' recipient.
                                If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper.Trim + "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "0", False, "") <> "1" Then
                                    mdlGProc.gf_SendMessage(Session("gs_UserID") & " has allocated " & Quantity & " to you", ldt_ActDet.Rows(iCount)("EmployeeID"), Session("gs_UserID"))
                                End If
                            Next
                        End If
                    Else
                        ls_EmpID = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & Replace(txtEmployee.Text.Trim, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))

                        ls_EmployeeMail = ls_EmpID + vbTab + "" + vbTab & Session("gs_UserID") & " has allocated " & Quantity & " to you"


                        If ls_EmpID <> "" Then
                            mdlReports.gp_PrintReport("EMAIL", ls_ReportsPath, "{EmployeeProjectData.EmployeeID}='" & txtEmployee.Text.Trim & "'", 0, lsa_SelFields, lsa_SelValues, ls_EmployeeMail, False, "", False, Nothing, True, False, "", "", "")
                        End If

                        If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper.Trim + "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "0", False, "") <> "1" Then
                            mdlGProc.gf_SendMessage(Session("gs_UserID") & " has allocated " & Quantity & " to you", txtEmployee.Text.Trim, Session("gs_UserID"))
                        End If
                    End If

                End If

            ' Fetches the members linked to this line with the allocation entry type and sends
            ' them notifications.
            Case "NOTIFICATIONS"
                ls_SQL = "SELECT EmployeeID,IsGroup,NotificationMethod,NotifyUpon FROM NotificationMembers "
                ls_SQL = ls_SQL & "WHERE (EntryType = " & NotificationType.Allocation & ") "
                ls_SQL = ls_SQL & "AND (LinkedRecordID = '" & Replace(pLineID, "'", "''") & "') "
                ls_SQL = ls_SQL & " AND (NotifyUpon=1"
                ' The task-completed flag adds NotifyUpon=2 once and is then cleared, so a later
                ' call sends only NotifyUpon=1 unless the flag is set again. With the flag set,
                ' the clause reads "(NotifyUpon=1 OR NotifyUpon=2);".
                If fb_TaskCompleted Then
                    ls_SQL = ls_SQL & " OR NotifyUpon=2"
                    fb_TaskCompleted = False
                End If
                ls_SQL = ls_SQL & ");"

                Dim oDt As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, True)
                ' fp_Send runs only when at least one member matches.
                If oDt.Rows.Count > 0 Then
                    fp_Send(ls_From, oDt, StartDate, EndDate, IsExpense, ID, Units, ProjectID)
                End If

        End Select


    End Sub

#End Region


End Class
End Namespace
