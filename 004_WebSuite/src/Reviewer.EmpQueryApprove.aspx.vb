' Belongs to the Reviewer page. It builds the SQL text that selects employee, vendor or project
' IDs for the current View By choice and From/To range, and it approves or unapproves the rows
' ticked in the reviewer grid. ff_GetEmpQuery reads the user's security flags to decide whether
' project lists must be narrowed to projects assigned to the user. It then picks one query shape
' by matching the selected View By text against labels held in Session. Approve and unapprove both
' go through one shared routine that walks grdReviewer, passes each ticked row's details to
' gp_ApproveUnapproveReviewer, and then repopulates the grid on its current page.
Option Explicit On

Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math
Imports BQTimeLock2015Netx64
Imports System.Web.HttpServerUtility
Imports System.Web.Services
Imports Microsoft.Exchange.WebServices.Data
Imports Microsoft.Exchange.WebServices.Autodiscover

Partial Public Class Reviewer
    Inherits BasePage

#Region " TimeExpense global variables "

#Region " TimeExpense user entered Filter variables "

#End Region

#End Region

#Region " TimeExpense functions "

#Region " Populate Reviewer Grid "

#Region " Populate TimeExpense Grid and related "

    ''' <summary>
    ''' Returns a SELECT with a single ID column for the current filter: EmployeeID for employee,
    ''' vendor and their group views, and ProjectID for the project and client views. If anything
    ''' throws, it returns an empty string. When the View By text matches none of the cases, the
    ''' initial unfiltered employee query is returned. Filter text is embedded as quoted literals
    ''' with each single quote doubled.
    ''' </summary>
    Private Function ff_GetEmpQuery() As String
        Try
            Dim ls_simplsel As String
            Dim lb_allprojects As Boolean
            Dim lb_allemployees As Boolean
            Dim ls_drights As String
            Dim li_cnt As Short
            Dim ls_ViewByText As String
            ls_ViewByText = cmbViewBy.Text

            ls_simplsel = "SELECT EmployeeID FROM Employee"
            ' Sixteen security flags, each defaulting to 1, so any position not supplied by the
            ' settings string counts as granted.
            Dim bytes(15) As Byte
            For li_cnt = 0 To bytes.Length - 1
                bytes(li_cnt) = CByte("1")
            Next

            ' Settings come back as single-character flags separated by pipes, and an empty field
            ' shows up as two adjacent pipes.
            ls_drights = mdlGProc.gf_GetSecuritySettings(16, Session("gs_UserID"), Session("cnGlobal"), True, False)
            ' One Replace pass cannot fill runs of empty fields because its matches do not
            ' overlap: "|||" becomes "|1||" after the first pass and "|1|1|" after the second, so
            ' repeated passes are needed to fill consecutive blanks.
            ls_drights = ls_drights.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' A leading pipe is taken to mean there is a trailing one too, and both are removed,
            ' so "|1|0|1|" becomes "1|0|1".
            If Left(ls_drights, 1) = "|" Then ls_drights = Mid(ls_drights, 2, ls_drights.Length - 2)
            Dim li_j As Short = 0
            ' Reads every other character, which are the flags between separators: "1|0|1" yields
            ' 1, 0 and 1 at indexes 0, 1 and 2. This assumes each flag is exactly one character
            ' wide.
            For li_cnt = 0 To Len(Trim(ls_drights)) - 1 Step 2
                ' Resetting to 1 first means a flag that fails to convert keeps the granted
                ' default. If more than sixteen flags arrive, the index runs past the array and
                ' the exception is swallowed.
                Try
                    bytes(li_j) = CByte("1")
                Catch
                End Try
                ' A non-digit character makes CByte throw, and that flag is then ignored and stays
                ' at 1.
                Try
                    bytes(li_j) = CByte(ls_drights.Substring(li_cnt, 1))
                Catch
                End Try
                li_j = li_j + 1
            Next

            ' Decides whether the user may see all records. Project queries are joined to the
            ' user's assigned projects only when this is false.
            lb_allemployees = True
            ' BAS and LITE flavours never restrict. Other flavours use the fifteenth flag, at
            ' index 14.
            If gs_ProdFlavor = "BAS" Or gs_ProdFlavor = "LITE" Then
                lb_allemployees = True
            Else
                If bytes(14) = 1 Then
                    lb_allemployees = True
                Else
                    lb_allemployees = False
                End If
            End If

            ' Case labels are built at run time from Session custom labels, so the selected text
            ' must match them exactly, including the trailing "s" and the spacing.
            Select Case cmbViewBy.SelectedItem.Text
                ' Combined view: there is no isSub condition, so both employees and vendors are
                ' returned.
                Case "All " & Session("gs_Employee_CusLabels_0") & "s and " & Session("VNDRCustonLabel") & "s"
                    ' If either bound is blank, the range is dropped and every row of the view is
                    ' returned.
                    If txtFrom.Text = "" Or txtTo.Text = "" Then
                        ls_simplsel = "SELECT EmployeeID " &
                                        " FROM Employee "
                    Else
                        ' BETWEEN is inclusive at both ends, so both the From and To IDs are
                        ' included.
                        ls_simplsel = "SELECT EmployeeID " &
                                        "FROM Employee" &
                                        " where EmployeeID Between '" & txtFrom.Text.Replace("'", "''") & "' AND '" & txtTo.Text.Replace("'", "''") & "'"
                    End If
                ' isSub separates the two populations: 0 for the employee view and -1 for the
                ' vendor view.
                Case Session("gs_Employee_CusLabels_0") & "s Only"
                    If txtFrom.Text = "" Or txtTo.Text = "" Then
                        ls_simplsel = "SELECT EmployeeID" &
                                        " FROM Employee where isSub=0"
                    Else
                        ls_simplsel = "SELECT EmployeeID " &
                                            " FROM Employee" &
                                            " where EmployeeID Between '" & txtFrom.Text.Replace("'", "''") & "' AND '" & txtTo.Text.Replace("'", "''") & "' AND isSub=0"
                    End If
                Case Session("VNDRCustonLabel") & "s Only"
                    If txtFrom.Text = "" Or txtTo.Text = "" Then
                        ls_simplsel = "SELECT EmployeeID" &
                                        " FROM Employee where isSub=-1"
                    Else
                        ls_simplsel = "SELECT EmployeeID  " &
                                            " FROM Employee" &
                                            " where EmployeeID Between '" & txtFrom.Text.Replace("'", "''") & "' AND '" & txtTo.Text.Replace("'", "''") & "' AND isSub=-1"
                    End If
                ' Group views take their range from the combo boxes rather than the text boxes.
                Case Session("gs_Employee_CusLabels_0") & " Groups"
                    If cmbFrom.Text = "" Or cmbTo.Text = "" Then
                        ls_simplsel = "SELECT EmployeeID " &
                                        " FROM Employee where isSub=0"
                    Else
                        ' Combo text holds an ID, the separator " |. " and further text; Split
                        ' keeps only the part before the separator, so "G01 |. Sales" gives "G01".
                        ' DISTINCT is needed because an employee in several groups within the
                        ' range would otherwise appear once per group row.
                        ls_simplsel = "SELECT Distinct Employee.EmployeeID" &
                                            " FROM Employee LEFT JOIN employeeGroupDetail ON " &
                                            " employeeGroupDetail.EmployeeID=Employee.EmployeeID " &
                                            " WHERE EGID between '" & Split(cmbFrom.Text, " |. ")(0).Replace("'", "''") & "' AND '" & Split(cmbTo.Text, " |. ")(0).Replace("'", "''") & "' AND Employee.IsSub=0"
                    End If
                ' Vendor groups filter on IsSub<>0, unlike the vendor-only view, which requires
                ' exactly -1.
                Case Session("VNDRCustonLabel") & " Groups"
                    If cmbFrom.Text = "" Or cmbTo.Text = "" Then
                        ls_simplsel = "SELECT EmployeeID " &
                                        " FROM Employee where isSub=-1"
                    Else
                        ls_simplsel = "SELECT Distinct Employee.EmployeeID" &
                                            " FROM Employee LEFT JOIN EmployeeGroupDetail ON " &
                                            " EmployeeGroupDetail.EmployeeID=Employee.EmployeeID " &
                                            " WHERE EGID between '" & Split(cmbFrom.Text, " |. ")(0).Replace("'", "''") & "' AND '" & Split(cmbTo.Text, " |. ")(0).Replace("'", "''") & "' AND Employee.IsSub<>0"
                    End If
                Case Session("gs_Project_CusLabels_0") & "s"
                    lb_allprojects = True
                    If txtFrom.Text = "" Or txtTo.Text = "" Then
                        ls_simplsel = "SELECT ProjectID "
                        ls_simplsel = ls_simplsel & "FROM Project "
                        ' The restriction applies only when all three conditions hold: the user
                        ' lacks the all-records flag, gb_SecurityOn is True, and the user ID is
                        ' not SUPERVISOR in any letter case.
                        If Not lb_allemployees = True And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            ' The derived table lists the type-1 ControlIDs assigned to the
                            ' logged-in user, and the inner join keeps only projects whose ID
                            ' appears there.
                            ls_simplsel = ls_simplsel + ("INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & CStr(Session("gs_UserID")).Replace("'", "''") & "') EC ")
                            ls_simplsel = ls_simplsel & "ON Project.ProjectID = EC.ControlID "
                        End If
                    Else
                        ls_simplsel = "SELECT ProjectID  "
                        ls_simplsel = ls_simplsel & "FROM Project "
                        If Not lb_allemployees = True And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            ls_simplsel = ls_simplsel + ("INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & CStr(Session("gs_UserID")).Replace("'", "''") & "') EC ")
                            ls_simplsel = ls_simplsel & "ON Project.ProjectID = EC.ControlID "
                        End If
                        ' WHERE is appended after the optional join, so the range applies whether
                        ' or not the security join was added.
                        ls_simplsel = ls_simplsel & "WHERE ProjectID BETWEEN '" & txtFrom.Text.Replace("'", "''") & "' AND '" & txtTo.Text.Replace("'", "''") & "' "
                    End If
                ' Group membership comes from ProjectGroupDetail, and DISTINCT removes repeats for
                ' projects that belong to several groups in the range.
                Case Session("gs_Project_CusLabels_0") & " Groups"
                    lb_allprojects = True
                    If cmbFrom.Text = "" Or cmbTo.Text = "" Then
                        ls_simplsel = "SELECT ProjectID " & " FROM Project "
                        If Not lb_allemployees = True And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            ls_simplsel = ls_simplsel + ("INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & CStr(Session("gs_UserID")).Replace("'", "''") & "') EC ")
                            ls_simplsel = ls_simplsel & "ON Project.ProjectID = EC.ControlID "
                        End If
                    Else
                        ls_simplsel = "SELECT DISTINCT Project.ProjectID FROM Project "
                        ls_simplsel = ls_simplsel & "LEFT JOIN ProjectGroupDetail ON "
                        ls_simplsel = ls_simplsel & " ProjectGroupDetail.ProjectID=Project.ProjectID "
                        If Not lb_allemployees = True And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            ls_simplsel = ls_simplsel + ("INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & CStr(Session("gs_UserID")).Replace("'", "''") & "') EC ")
                            ls_simplsel = ls_simplsel + "ON Project.ProjectID = EC.ControlID "
                        End If
                        ' The range is matched on the group ID PGID, not on the project ID.
                        ls_simplsel = ls_simplsel & " WHERE PGID between "
                        ls_simplsel = ls_simplsel & "'" & Split(cmbFrom.Text, " |. ")(0).Replace("'", "''") & "' AND '" & Split(cmbTo.Text, " |. ")(0).Replace("'", "''") & "' "
                    End If
                ' Client views still return project IDs, namely the projects whose client falls in
                ' the range.
                Case Session("Client_CustomLabel") & "s"
                    If txtFrom.Text = "" Or txtTo.Text = "" Then
                        ls_simplsel = "SELECT ProjectID " & " FROM Project "
                        If Not lb_allemployees = True And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            ls_simplsel = ls_simplsel + ("INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & CStr(Session("gs_UserID")).Replace("'", "''") & "') EC ")
                            ls_simplsel = ls_simplsel & "ON Project.ProjectID = EC.ControlID "
                        End If
                    Else
                        ' The security join comes before the Client join here. The range is tested
                        ' on Project.ClientID, so the left join to Client adds no restriction of
                        ' its own.
                        ls_simplsel = "SELECT DISTINCT Project.ProjectID FROM Project "
                        If Not lb_allemployees = True And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            ls_simplsel = ls_simplsel + ("INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & CStr(Session("gs_UserID")).Replace("'", "''") & "') EC ")
                            ls_simplsel = ls_simplsel + "ON Project.ProjectID = EC.ControlID "
                        End If
                        ls_simplsel = ls_simplsel & "LEFT JOIN Client ON "
                        ls_simplsel = ls_simplsel & " Client.ClientID=Project.ClientID  "
                        ls_simplsel = ls_simplsel & " WHERE Project.ClientID between "
                        ls_simplsel = ls_simplsel & "'" & txtFrom.Text.Replace("'", "''") & "' AND '" & txtTo.Text.Replace("'", "''") & "' "
                    End If
                ' Unlike the other group views, the client group range is read from txtFrom and
                ' txtTo and compared with CGID.
                Case Session("Client_CustomLabel") & " Groups"
                    If txtFrom.Text = "" Or txtTo.Text = "" Then
                        ls_simplsel = "SELECT ProjectID " & " FROM Project "
                        If Not lb_allemployees = True And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            ls_simplsel = ls_simplsel + ("INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & CStr(Session("gs_UserID")).Replace("'", "''") & "') EC ")
                            ls_simplsel = ls_simplsel & "ON Project.ProjectID = EC.ControlID "
                        End If
                    Else
                        ls_simplsel = "SELECT DISTINCT Project.ProjectID FROM Project "
                        If Not lb_allemployees = True And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            ls_simplsel = ls_simplsel + ("INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & CStr(Session("gs_UserID")).Replace("'", "''") & "') EC ")
                            ls_simplsel = ls_simplsel + "ON Project.ProjectID = EC.ControlID "
                        End If
                        ' Joining ClientGroupDetail on ClientID gives one row per group membership
                        ' of each project's client, and DISTINCT collapses them.
                        ls_simplsel = ls_simplsel & "LEFT JOIN ClientGroupDetail ON "
                        ls_simplsel = ls_simplsel & " ClientGroupDetail.ClientID=Project.ClientID  "
                        ls_simplsel = ls_simplsel & " WHERE CGID between "
                        ls_simplsel = ls_simplsel & "'" & txtFrom.Text.Replace("'", "''") & "' AND '" & txtTo.Text.Replace("'", "''") & "' "
                    End If
            End Select
            Return ls_simplsel
        Catch ex As Exception
            ' Any failure, such as a missing Session value or no selected View By item, yields an
            ' empty string rather than letting an exception reach the caller.
            Return String.Empty
        End Try
    End Function
#End Region

#End Region


#Region " Approve TimeExpense "

    ''' <summary>
    ''' The approve path relies on the shared routine's default argument of True.
    ''' </summary>
    Private Sub fp_ApproveTEEL()
        fp_ApproveUnApproveTEEL()
    End Sub

#End Region
#Region " UnApprove Timexpense "
    ''' <summary>
    ''' Passing False makes the shared routine unapprove the ticked rows.
    ''' </summary>
    Private Sub fp_UnApproveTEEL()
        fp_ApproveUnApproveTEEL(False)
    End Sub
#End Region

#Region "Approve UnApprove common function"

    ''' <summary>
    ''' pOperationType set to True approves and False unapproves. Each checked row is handled
    ''' separately by gp_ApproveUnapproveReviewer, and the grid is reloaded afterwards even if an
    ''' error occurred, so it shows whatever changed before a failure.
    ''' </summary>
    Private Sub fp_ApproveUnApproveTEEL(Optional ByVal pOperationType As Boolean = True)
        Dim lc_Grid_ClickedRow As Object
        Dim lc_Chk As CheckBox
        Try

            For Each lc_Grid_ClickedRow In grdReviewer.Items
                ' The row's checkbox is taken as the second control of the first cell, so the
                ' template must keep it at that position; any other control there makes this
                ' assignment fail.
                lc_Chk = lc_Grid_ClickedRow.Cells(0).Controls(1)
                If lc_Chk.Checked Then
                    ' LBLType is found by ID among the row's controls. The other values come from
                    ' bound columns whose index is resolved by name through
                    ' GetDataGridBoundColumnIndexByName.
                    Dim ls_LBLType As String = CType(lc_Grid_ClickedRow.FindControl("LBLType"), Label).Text.Trim
                    ' Cell Text is the rendered value, so an empty field may arrive as an HTML
                    ' non-breaking space rather than as an empty string.
                    Dim ls_strInvNum As String = lc_Grid_ClickedRow.Cells(GetDataGridBoundColumnIndexByName(grdReviewer, "InvNum")).Text
                    Dim ls_strApprovalStatus As String = lc_Grid_ClickedRow.Cells(GetDataGridBoundColumnIndexByName(grdReviewer, "ApprovalStatus")).Text
                    Dim ls_strEmployeeID As String = lc_Grid_ClickedRow.Cells(GetDataGridBoundColumnIndexByName(grdReviewer, "EmployeeID")).Text
                    Dim ls_strID As String = lc_Grid_ClickedRow.Cells(GetDataGridBoundColumnIndexByName(grdReviewer, "ID")).Text
                    gp_ApproveUnapproveReviewer(ls_LBLType, ls_strInvNum, ls_strApprovalStatus, ls_strEmployeeID, ls_strID, pOperationType)
                End If
            Next
        Catch ex As Exception
            ' An exception ends the loop, so rows after the failing one are not processed.
            gp_ExceptionHandler(ex)
        End Try
        ' This sits outside the Try so the refresh always runs, and it reloads the page the user
        ' is currently viewing.
        fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, True)
    End Sub

#End Region

#End Region
End Class
