' Builds a lookup list of IDs for the category picked in SelectIDtoChange, runs it, and stores the
' resulting DataTable in Session("SelectedID"). Each branch writes the query twice: once for a
' "SQL" provider using + and coalesce, and once using & concatenation. Most branches UNION single
' records (IsGroup 0) with group records (IsGroup -1) so both can be chosen. The branch also sets
' two numbers that go into the client-side GetFullList call attached to imgListOld. It decides
' whether focusing txtOldID should post back.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports WELLEZA.BO

Imports System.Math
Partial Public Class ChangeID
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Picks the query and list parameters from the selected index, wires the client script on
    ''' imgListOld and txtOldID, then fetches the rows. The mapping depends on item positions, so
    ''' reordering SelectIDtoChange changes which query each item runs.
    ''' </summary>
    Private Sub fp_FillSelectedID()
        Dim ldt_IDTable As DataTable
        Try
            Dim ls_SQL As String
            Dim li_ObjectID As Integer
            Dim li_GridViewID As Integer
            Dim li_MaxLen As Integer

            Select Case SelectIDtoChange.SelectedIndex
                Case 0
                    ' Every branch checks the provider string, upper-cased, against "SQL" to
                    ' choose + with coalesce over & concatenation.
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ' coalesce keeps a null name from turning the whole display string into
                        ' NULL. The custom label is embedded as a literal with each ' doubled, so
                        ' a label such as Client's becomes 'Client''s' and cannot end the literal
                        ' early.
                        ls_SQL = "SELECT ClientID AS ProjectID,ClientID + ' |. '  +  coalesce(ClientLName,'') + ' |. '  +   coalesce(ClientFName,'')  + ' |. ' + coalesce(ClientCompany,'') + ' |. ' +  '" & Replace(CStr(Session("Client_CustomLabel")), "'", "''") & "' AS ID,0 AS IsGroup"
                    Else
                        ' The doubled double quotes in the VB string become " delimiters in the
                        ' SQL text. Here & joins the parts in place of +.
                        ls_SQL = "SELECT ClientID AS ProjectID,ClientID & "" |. "" & ClientLName & "" |. "" &   ClientFName  & ""  |. "" & ClientCompany  & ""  |. "" &  '" & Replace(CStr(Session("Client_CustomLabel")), "'", "''") & "' AS ID,0 AS IsGroup"
                    End If
                    ' Only clients with Status 'Active' are listed; groups below are not filtered
                    ' by status.
                    ls_SQL += " FROM Client WHERE Status = 'Active' "
                    ' UNION requires both SELECTs to return the same number of columns in the same
                    ' order: key, display text, IsGroup.
                    ls_SQL += " UNION "
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ' Group rows get the label plus " Group", skip the 'ALL' group, and carry
                        ' IsGroup -1.
                        ls_SQL += " SELECT CGID AS ProjectID,CGID + ' |. '  +   CGName + ' |. ' +  '" & Replace(CStr(Session("Client_CustomLabel")), "'", "''") & " Group'  AS ID,-1 AS IsGroup FROM ClientGroup WHERE CGID <> 'ALL'"
                    Else
                        ls_SQL += " SELECT CGID AS ProjectID,CGID & "" |. "" &   CGName & "" |. "" &  '" & Replace(CStr(Session("Client_CustomLabel")), "'", "''") & " Group' AS ID,-1 AS IsGroup FROM ClientGroup WHERE CGID <> 'ALL'"
                    End If
                    ' Sorting on IsGroup puts -1 before 0, so groups are listed ahead of
                    ' individual clients.
                    ls_SQL += " ORDER BY IsGroup;"

                    ' These two values become the txtBx and ReqObj parameters of the GetFullList
                    ' call built after the Select.
                    li_ObjectID = 29
                    li_GridViewID = 1
                Case 1
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ls_SQL = "SELECT  ActivityID AS ProjectID, ActivityID + ' |. ' + ActivityDescription  + ' |. ' +  '" & Replace(CStr(Session("Activity_CustomLabel")), "'", "''") & "'  AS ID,0 as IsGroup"
                    Else
                        ls_SQL = "SELECT ActivityID AS ProjectID, ActivityID & "" |. "" & ActivityDescription & "" |. "" & '" & Replace(CStr(Session("Activity_CustomLabel")), "'", "''") & "' AS ID, 0 AS IsGroup"
                    End If
                    ' IsInActive = 0 keeps only activities not flagged inactive.
                    ls_SQL += " FROM Activity WHERE IsInActive = 0"
                    ls_SQL += " UNION "
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ' The alias ActivityID is ignored in the output because a UNION takes its
                        ' column names from the first SELECT, so the key column is still
                        ' ProjectID.
                        ls_SQL += " SELECT AGID AS ActivityID, AGID + ' |. ' + AGDesc  + ' |. ' +  '" & Replace(CStr(Session("Activity_CustomLabel")), "'", "''") & " Group' AS ID, -1 AS IsGroup FROM ActivityGroup WHERE AGID <> 'ALL'"
                    Else
                        ls_SQL += " SELECT AGID AS ActivityID, AGID & "" |. "" & AGDesc  & "" |. "" &  '" & Replace(CStr(Session("Activity_CustomLabel")), "'", "''") & " Group' AS ID, -1 AS IsGroup FROM ActivityGroup WHERE AGID <> 'ALL'"
                    End If
                    ls_SQL += " ORDER BY IsGroup;"

                    li_ObjectID = 29
                    li_GridViewID = 4
                Case 2
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ' This query adds IsSub as a fourth column, so the group branch must also
                        ' supply one to keep the UNION aligned.
                        ls_SQL = "SELECT  EmployeeID AS ProjectID, EmployeeID +  ' |. ' +  EmpFName + ' |. ' +   coalesce(EmpLName,'') + ' |. ' +  '" & Replace(CStr(Session("gs_Employee_CusLabels_0")), "'", "''") & "' AS ID,IsSub, 0 AS IsGroup"
                    Else
                        ls_SQL = "SELECT EmployeeID AS ProjectID,EmployeeID & "" |. "" &  EmpFName & "" |. "" &   EmpLName & "" |. "" &  '" & Replace(CStr(Session("gs_Employee_CusLabels_0")), "'", "''") & "' AS  ID,IsSub, 0 AS IsGroup"
                    End If
                    ' Treats a null IsSub the same as 0, so employees without the flag still
                    ' appear.
                    ls_SQL += " FROM Employee WHERE (IsSub IS NULL OR IsSub = 0)"
                    ls_SQL += " UNION "
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ' IsVendorGroup fills the IsSub slot, and only non-vendor groups
                        ' (IsVendorGroup = 0) are included.
                        ls_SQL += " SELECT EGID AS ProjectID, EGID + ' |. ' + EGName  + ' |. ' +  '" & Replace(CStr(Session("gs_Employee_CusLabels_0")), "'", "''") & " Group' AS ID,IsVendorGroup AS IsSub, -1 AS IsGroup FROM EmployeeGroup WHERE EGID <> 'ALL' AND IsVendorGroup = 0 "
                    Else
                        ls_SQL += " SELECT EGID AS ProjectID, EGID & "" |. "" & EGName & "" |. "" &  '" & Replace(CStr(Session("gs_Employee_CusLabels_0")), "'", "''") & " Group' AS ID,IsVendorGroup AS IsSub, -1 AS IsGroup FROM EmployeeGroup WHERE EGID <> 'ALL' AND IsVendorGroup = 0 "
                    End If
                    ls_SQL += " ORDER BY IsGroup;"

                    li_ObjectID = 29
                    li_GridViewID = 0
                Case 3
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ' Fee schedules have no group table, so this query returns only two
                        ' columns with no IsGroup and no ORDER BY.
                        ls_SQL = "SELECT  FSID AS ProjectID, FSID + ' |. ' + coalesce(FSName,'')  AS ID "
                    Else
                        ls_SQL = "SELECT FSID AS ProjectID, FSID & "" |. "" & FSName  AS ID "
                    End If

                    ls_SQL += " FROM FeeSchedule WHERE Status = 'Active';"


                    li_ObjectID = 13
                    li_GridViewID = 0
                Case 4
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ls_SQL = "SELECT  BudgetID AS ProjectID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  AS ID "
                    Else
                        ls_SQL = "SELECT BudgetID AS ProjectID, BudgetID & "" |. "" & BudgetGroupDesc  AS ID "
                    End If

                    ' IsEstimate = 0 separates these budgets from the estimate budgets listed by
                    ' index 9.
                    ls_SQL += " FROM Budget WHERE IsEstimate = 0;"


                    li_ObjectID = 15
                    li_GridViewID = 0
                Case 5
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ls_SQL = "SELECT  ProjectID, ProjectID + ' |. ' + ProjectName + ' |. ' +  '" & Replace(CStr(Session("gs_Project_CusLabels_0")), "'", "''") & "' AS ID,0 AS IsGroup"
                    Else
                        ls_SQL = "SELECT ProjectID,ProjectID & "" |. "" & ProjectName & "" |. "" &  '" & Replace(CStr(Session("gs_Project_CusLabels_0")), "'", "''") & "' AS ID, 0 AS IsGroup"
                    End If

                    ls_SQL += " FROM Project"

                    ' The project list is restricted unless employee control is skipped, security
                    ' is off, or the user is SUPERVISOR, compared case-insensitively.
                    If (Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True) And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        ' The inner join keeps only projects whose ID appears as a ControlType 1
                        ' entry for the current user. The user ID is quote-doubled before being
                        ' embedded.
                        ls_SQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                        ls_SQL += " ON Project.ProjectID = EC.ControlID "
                    End If

                    ' The UNION comes after the optional join, so project groups are listed
                    ' whatever the restriction.
                    ls_SQL += " UNION "
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ls_SQL += " SELECT PGID AS ProjectID,PGID + ' |. ' + PGName + ' |. ' +  '" & Replace(CStr(Session("gs_Project_CusLabels_0")), "'", "''") & " Group' AS ID, -1 AS IsGroup FROM ProjectGroup WHERE PGID <> 'ALL'"
                    Else
                        ls_SQL += " SELECT PGID AS ProjectID,PGID & "" |. "" & PGName & "" |. "" &  '" & Replace(CStr(Session("gs_Project_CusLabels_0")), "'", "''") & " Group'  AS ID, -1 AS IsGroup FROM ProjectGroup WHERE PGID <> 'ALL'"
                    End If
                    ls_SQL += " ORDER BY IsGroup;"

                    li_ObjectID = 29
                    li_GridViewID = 3
                Case 6
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ls_SQL = "SELECT  ExpID AS ProjectID, ExpID + ' |. ' + ExpDescription  + ' |. ' +  '" & Replace(CStr(Session("EC_CustomLabel")), "'", "''") & "' AS ID,0 as IsGroup"
                    Else
                        ls_SQL = "SELECT ExpID AS ProjectID,ExpID & "" |. "" & ExpDescription  & "" |. "" &  '" & Replace(CStr(Session("EC_CustomLabel")), "'", "''") & "' AS ID, 0 as IsGroup"
                    End If
                    ls_SQL += " FROM Expense"
                    ls_SQL += " UNION "
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ls_SQL += " SELECT XGID as ExpID, XGID + ' |. ' + XGName + ' |. ' +  '" & Replace(CStr(Session("EC_CustomLabel")), "'", "''") & " Group' AS ID, -1 as IsGroup FROM ExpenseGroup WHERE XGID <> 'ALL'"
                    Else
                        ls_SQL += " SELECT XGID as ExpID, XGID & "" |. "" & XGName & "" |. "" &  '" & Replace(CStr(Session("EC_CustomLabel")), "'", "''") & " Group' AS ID, -1 as IsGroup FROM ExpenseGroup WHERE XGID <> 'ALL'"
                    End If
                    ls_SQL += " ORDER BY IsGroup;"

                    li_ObjectID = 29
                    li_GridViewID = 5
                Case 7
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ' Unlike index 2, the vendor text shows last name before first name and
                        ' uses the VNDRCustonLabel session label.
                        ls_SQL = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. ' + coalesce(EmpFName,'') + ' |. ' +  '" & Replace(CStr(Session("VNDRCustonLabel")), "'", "''") & "'  AS ID,IsSub, 0 AS IsGroup"
                    Else
                        ls_SQL = "SELECT EmployeeID AS ProjectID,EmployeeID & "" |. "" & EmpLName & "" |. "" & EmpFName  & "" |. "" &  '" & Replace(CStr(Session("VNDRCustonLabel")), "'", "''") & "' AS ID,IsSub, 0 AS IsGroup"
                    End If
                    ' Only active employees with IsSub = -1 are listed here; index 2 lists the
                    ' others.
                    ls_SQL += " FROM Employee WHERE Status = 'Active' AND IsSub = -1"
                    ls_SQL += " UNION "
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ' Only vendor groups are included, and the 'All V' group is left out.
                        ls_SQL += " SELECT EGID AS EmployeeID,EGID + ' |. ' + EGName  + ' |. ' +  '" & Replace(CStr(Session("VNDRCustonLabel")), "'", "''") & " Group' AS ID,IsVendorGroup AS IsSub, -1 AS IsGroup FROM EmployeeGroup WHERE EGID <> 'All V' AND IsVendorGroup = -1 "
                    Else
                        ls_SQL += " SELECT EGID AS EmployeeID,EGID & "" |. "" & EGName & "" |. "" &  '" & Replace(CStr(Session("VNDRCustonLabel")), "'", "''") & " Group' AS ID,IsVendorGroup AS IsSub, -1 AS IsGroup FROM EmployeeGroup WHERE EGID <> 'All V' AND IsVendorGroup = -1 "
                    End If
                    ls_SQL += " ORDER BY IsGroup;"

                    li_ObjectID = 29
                    li_GridViewID = 2
                Case 8
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ls_SQL = "SELECT  FSExpID AS ProjectID, FSExpID + ' |. ' + coalesce(FSName,'')  AS ID "
                    Else
                        ls_SQL = "SELECT FSExpID AS ProjectID, FSExpID & "" |. "" & FSName  AS ID "
                    End If

                    ls_SQL += " FROM FeeScheduleExp WHERE Status = 'Active';"


                    li_ObjectID = 14
                    li_GridViewID = 1
                Case 9
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ls_SQL = "SELECT  BudgetID AS ProjectID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  AS ID "
                    Else
                        ls_SQL = "SELECT BudgetID AS ProjectID, BudgetID & "" |. "" & BudgetGroupDesc  AS ID "
                    End If

                    ' Lists the budgets with IsEstimate = -1, the counterpart of index 4.
                    ls_SQL += " FROM Budget WHERE IsEstimate = -1;"


                    li_ObjectID = 16
                    li_GridViewID = 0

                Case 10

                    'OPerson Merge
                    If chkMerge.Enabled AndAlso chkMerge.Checked AndAlso txtOldID.Text.ToString <> "" Then
                        ' Runs only when merging is enabled and checked and an old ID has been
                        ' typed. fp_FillMergeAccountID gets the result of ff_GetAccountDetail
                        ' before the account list is rebuilt.
                        Call fp_FillMergeAccountID(ff_GetAccountDetail())
                    End If

                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ' Each account row shows its ID, name and type name taken from the joined
                        ' AccountTypeList.
                        ls_SQL = "SELECT AccountID AS ProjectID, AccountID + ' |. ' + coalesce(AccountName,'') + ' |. ' + coalesce(AccountTypeName,'') AS ID "
                    Else
                        ls_SQL = "SELECT AccountID AS ProjectID, AccountID & "" |. "" & AccountName & "" |. "" & AccountTypeName AS ID "
                    End If

                    ls_SQL += "FROM AccountList "
                    ls_SQL += "INNER JOIN AccountTypeList ON AccountList.AccountTypeID=AccountTypeList.AccountTypeID "
                    ' A null IsSystemType counts as non-system, so only explicitly flagged system
                    ' account types are hidden.
                    ls_SQL += " WHERE ( IsSystemType IS NULL OR IsSystemType  = 0 ) "
                    ' Accounts have no group rows, so they are ordered by ID alone.
                    ls_SQL += " ORDER BY AccountID;"


                    li_ObjectID = 40
                    li_GridViewID = 1

            End Select

            ' For index 2 the result is
            ' GetFullList('txtBx=29&ReqObj=0&reqtextbxName=txtOldID&flts=True','divFullList','txtOldID').
            ' The same script targets divFullList and txtOldID for every category.
            imgListOld.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=" & li_ObjectID & "&ReqObj=" & li_GridViewID & "&reqtextbxName=txtOldID&flts=True','divFullList','txtOldID');")

            'Only when img list is clicked will full list get filled with combo options from table
            If SelectIDtoChange.SelectedItem.Value.ToString.ToUpper = "COA" AndAlso chkMerge.Enabled AndAlso chkMerge.Checked Then
                ' If the hidden field hdnDoPostBack holds 1 when txtOldID gets focus, the page
                ' posts back with txtOldID as the event target.
                txtOldID.Attributes.Add("onfocus", "if(document.getElementById('hdnDoPostBack').value==1) __doPostBack('txtOldID','');")
            Else
                ' Removing the handler in every other case stops a handler added on an earlier COA
                ' merge selection from firing after the user switches category or unchecks merge.
                txtOldID.Attributes.Remove("onfocus")
            End If


            ' Runs the query on the connection kept in Session("CnGlobal"), passing
            ' Session("MaximumRecords") as a row limit.
            ldt_IDTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ls_SQL, 1, 10, CInt(Session("MaximumRecords")), True)

            ' The table is kept in session state so it is still available on later requests under
            ' the key SelectedID.
            Session("SelectedID") = ldt_IDTable

        Catch ex As Exception
            ' Any failure here, such as a missing session value or a query error, is shown in an
            ' alert. The assignment above is skipped, so Session("SelectedID") keeps whatever it
            ' held before.
            Alert.Show(ex.Message, "", False, "", Me.Page.Title)
        Finally

        End Try
    End Sub

End Class
