' Code-behind for a reports page that turns the user's report permissions into session flags and
' fills the report tree views. The permission step reads a pipe-separated mask into a byte array
' and stores use, update, delete, add-new and employee-control flags in Session. Each tree filler
' clears its TreeView and adds one "Reports" root named after the last folder of the session's
' ReportsPath. Under that root it adds group or report nodes from report folders or from the
' ReportList, Query and MyReports tables. Non-SUPERVISOR users lose rows blocked in ReportControl
' when security is on, and most group nodes load their children on demand. Both
' fp_subFillReportGrps and fp_FillReportTreeFromReportListTable clear and rebuild tv, so the one
' called last decides what it shows.
#Region "Imports statements"
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Data
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Web.HttpRequest
Imports System.Web.HttpResponse
Imports System.Web.Mail
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.TreeView
Imports System.Web.UI.HtmlControls.HtmlGenericControl
Imports System.Web.UI.HtmlControls.HtmlSelect
Imports System.Web.UI.HtmlControls.HtmlInputText
Imports System.Math
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.Configuration
Imports System.Security
Imports System.Security.Permissions
Imports System.Security.Principal
Imports WebSuite.WSExtensions


#End Region

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

#Region "Module Level Variables"

#End Region

    ''' <summary>
    ''' Starts with every permission granted, then reads the user's mask only when security is on
    ''' and the user is not SUPERVISOR. It ends the response when slot 0 denies use, and always
    ''' leaves fb_SkipEmployeeControl set, including after an error.
    ''' </summary>
    Private Sub fp_MoreReportSecurity(ByVal UID As String)
        '**********************************************************************
        '  Purpose: Gets the Security Settings of the logged in user for MoreReport.aspx
        '           Sets up the security for the logged in user and shows the screens
        '           to the user depending upon the security setings of the user

        '  Tables:
        '              -  ReportControl(R)

        '**********************************************************************
        Dim index As Int16
        ' Sixteen slots, indexed 0 to 15. Slot 0 is use, 1 update, 2 delete, 3 add new and 4
        ' employee-control skipping; no other slot is read here.
        Dim bySecuritySettings(15) As Byte   'holds security settings
        Dim sMask As String
        Dim I As Int16
        Try
            ' These defaults stand whenever security is off or the user is SUPERVISOR, so such
            ' users get every right.
            Session("AllowToUse_MoreReport") = True
            Session("AllowUpdate_MoreReport") = True
            Session("AllowDelete_MoreReport") = True
            Session("AllowAddNew_MoreReport") = True

            ' The string "1" converts to the byte 1 through late binding, so every slot starts as
            ' allowed.
            For I = 0 To bySecuritySettings.Length - 1
                bySecuritySettings(I) = "1"
            Next

            ' The SUPERVISOR test ignores case because the user ID is upper-cased first.
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                'if security is on Get the security settings of the user
                sMask = mdlGProc.gf_GetSecuritySettings(19, UID, _
                                                        Session("cnGlobal"), True, False)
                ' Empty fields become "1". String.Replace does not rescan its own output, so
                ' adjacent empties need repeated passes: "|0|||1|" becomes "|0|1||1|" after one
                ' pass and "|0|1|1|1|" after two.
                sMask = sMask.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' Drops the first and last characters, so "|0|1|1|1|" becomes "0|1|1|1". This
                ' assumes the mask also ends with a pipe.
                If Microsoft.VisualBasic.Left(sMask, 1) = "|" Then sMask = Microsoft.VisualBasic.Mid$(sMask, 2, sMask.Length - 2)

                ' Steps over the separators by reading only even positions, so each value must be
                ' a single character. "0|1|1|1" fills slots 0 to 3 with 0, 1, 1 and 1.
                For I = 0 To Len(Trim(sMask)) - 1 Step 2
                    Try
                        ' Once index passes 15, both assignments fail and the errors are
                        ' swallowed, so extra mask values are ignored.
                        bySecuritySettings(index) = "1"

                    Catch

                    End Try
                    Try
                        ' A character that cannot convert to a byte leaves the slot at 1, which
                        ' means allowed.
                        bySecuritySettings(index) = sMask.Substring(I, 1)

                    Catch

                    End Try
                    index += 1
                Next


                ' Only an explicit 0 in slot 0 removes the right to use the screen.
                If bySecuritySettings(0) = 0 Then
                    Session("AllowToUse_MoreReport") = False
                End If

                If Session("AllowToUse_MoreReport") = False Then
                    'show the error message if the user is not allowed to use this screen


                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    ' Response.End raises ThreadAbortException. The outer Catch therefore runs and
                    ' sets fb_SkipEmployeeControl before the abort continues.
                    Response.End()
                End If

                'set other permission settings
                If bySecuritySettings(1) = 0 Then
                    Session("AllowUpdate_MoreReport") = False
                End If

                If bySecuritySettings(2) = 0 Then
                    Session("AllowDelete_MoreReport") = False
                End If

                If bySecuritySettings(3) = 0 Then
                    Session("AllowAddNew_MoreReport") = False
                End If
            End If
            Try
                ' The BAS and LITE product flavors always skip employee control, whatever slot 4
                ' holds.
                If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                    Session("fb_SkipEmployeeControl") = True
                    Exit Sub
                End If
                ' When security is off, slot 4 keeps its default of 1, so employee control is
                ' skipped.
                If bySecuritySettings(4) = 1 Then
                    Session("fb_SkipEmployeeControl") = True
                Else
                    Session("fb_SkipEmployeeControl") = False
                End If
            Catch
                Session("fb_SkipEmployeeControl") = True
            End Try

        Catch ex As Exception
            ' Any failure in the permission reading also leaves employee control skipped.
            Session("fb_SkipEmployeeControl") = True
        End Try
    End Sub

    ''' <summary>
    ''' Builds tv from the subfolders of strReportDir, one expandable node per folder that holds at
    ''' least one .rpt file. The root's value comes from the session's ReportsPath, not from
    ''' strReportDir.
    ''' </summary>
    Private Sub fp_subFillReportGrps(ByVal strReportDir As String)
        '************************************************************************************************
        'Purpose   : fill the report groups in the reports treevuew. 
        '            In V102B tree is populated based on reportGroup column in reportList table
        '            The constraint for tree population is - There should be minimum one file of type '*.rpt'

        ' Inputs    : strReportDir - variable to hold the files with extension *.rpt in reports folder
        '                            (each folder in reports folder is one report group )

        ' Comments  : V102B onwards

        '************************************************************************************************
        gs_ReportDir = Session("ReportsPath")
        ' The tree is cleared and its root added before the Try. A failure while reading folders
        ' therefore leaves only the root, because the Catch is empty.
        tv.Nodes.Clear()

        Dim parentNode As New System.Web.UI.WebControls.TreeNode()
        parentNode.Text = _
            "Reports"
        ' Keeps the text after the last backslash, so a path ending in \Reports gives "Reports". A
        ' path with no backslash is used whole, because LastIndexOf returns -1.
        parentNode.Value = gs_ReportDir.Substring(gs_ReportDir.LastIndexOf("\") + 1, gs_ReportDir.Length - (gs_ReportDir.LastIndexOf("\") + 1))
        parentNode.SelectAction = Web.UI.WebControls.TreeNodeSelectAction.SelectExpand

        parentNode.Expanded = True
        tv.Nodes.Add(parentNode)

        Dim dirList() As String
        Dim strDirectory As String
        Dim strFolder As String


        Try
            ' Only the immediate subfolders are listed; deeper folders never become groups.
            dirList = System.IO.Directory.GetDirectories(strReportDir)

            ' The license flag is compared as the text "False".
            If Session("gb_HasAPLicense") = "False" Then
                Dim i As Integer = 0
                For Each strFolder In dirList

                    ' Looks for the first folder whose path ends in "Accounts Payable", passes its
                    ' index to RemoveAt, and stops searching.
                    If strFolder.EndsWith("Accounts Payable") Then
                        dirList.RemoveAt(i)
                        Exit For
                    End If
                    i += 1
                Next
            End If

            ' In HOST mode, when the custom reports path differs from the standard one, matching
            ' custom folders are appended after the standard groups.
            If Session("Mode") = "HOST" AndAlso Session("gs_CustomReportsPath") <> Session("ReportsPath") Then
                Try
                    Dim strCustomReportsDir As String = Session("gs_CustomReportsPath")
                    Dim strCustomReportsSubDirs() As String = System.IO.Directory.GetDirectories(strCustomReportsDir)
                    For Each strFolder In strCustomReportsSubDirs
                        If strFolder.EndsWith("Custom Reports") Then
                            ' ReDim Preserve with the old count as upper bound grows the array by
                            ' exactly one. A 5-element list becomes 6, and the new folder goes
                            ' into the last slot.
                            ReDim Preserve dirList(dirList.Count)
                            dirList(dirList.Count - 1) = strFolder
                        End If
                    Next
                Catch
                    ' A custom reports folder that cannot be read is skipped; the standard groups are still listed.
                End Try
            End If

            For Each strDirectory In dirList
                ' Folders with no .rpt file at their top level are left out of the tree.
                If System.IO.Directory.GetFiles(strDirectory, "*.rpt").Count = 0 Then
                    Continue For
                End If

                Dim node As New System.Web.UI.WebControls.TreeNode()
                ' The ToUpper makes the check case-insensitive, so any folder whose name ends in
                ' "Invoices" is never shown.
                If Not (strDirectory.ToUpper.EndsWith("INVOICES")) Then
                    node.SelectAction = TreeNodeSelectAction.Expand
                    ' The folder's own name (GetDirectories joins it on with the system's separator).
                    node.Text = System.IO.Path.GetFileName(strDirectory)
                    node.Value = System.IO.Path.GetFileName(strDirectory)
                    node.Expanded = False
                    ' PopulateOnDemand makes the TreeView raise its populate event the first time
                    ' the node is expanded. That is when the node's reports get loaded.
                    node.PopulateOnDemand = True
                    parentNode.ChildNodes.Add(node)
                    node.SelectAction = TreeNodeSelectAction.Expand
                End If
            Next
            tv.NodeStyle.CssClass = "ParentNode"

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills tvMemorized with memorized-report groups, as expandable nodes, and with ungrouped
    ''' queries, as report leaves. One combined query returns both kinds, and each ungrouped query
    ''' then needs further lookups.
    ''' </summary>
    Private Sub fp_FillMemorizedReportTree()
        Dim lsSQL As String = ""
        Dim ldtMemorizedReports As New DataTable

        Dim ldtMemorizedReportsDetails As New DataTable

        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            ' On SQL Server, QueryID is converted to text before MAX, and each MemorizedGroup
            ' collapses to one row flagged ISGROUP 1.
            lsSQL = "SELECT MAX(MemorizedGroup) AS Name,  MAX(CONVERT(VARCHAR(40),QueryID)) AS [QueryID], '' AS [QueryReport],1 AS ISGROUP FROM Query  Left JOIN "
            lsSQL += "(SELECT ReportID FROM ReportControl WHERE EmployeeID='" & ff_SQLText(Session("gs_UserID")) & "') CTRL  ON Query.ReportID= CTRL.ReportID WHERE "
            '+------------------------------+
            '| Qualify the IsPrivate column |
            '+------------------------------+
            If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                ' Non-SUPERVISOR users see public queries (IsPrivate=0) and only their own private
                ' ones (IsPrivate=-1).
                lsSQL += "( IsPrivate=0 OR ( Query.EmployeeID ='" & ff_SQLText(Session("gs_UserID")) & "' AND IsPrivate=-1) ) AND "
            End If

            ' The LEFT JOIN with CTRL.ReportID IS NULL drops queries whose report is listed in
            ' ReportControl for this user before grouping. A group therefore appears if any of its
            ' queries is unblocked.
            lsSQL += "MemorizedGroup IS NOT NULL AND CTRL.ReportID IS NULL AND MemorizedGroup <> '' GROUP BY MemorizedGroup "
            '+-------------------+
            '| Get the reports   |
            '+-------------------+
        Else
            ' This branch, used for any provider other than SQL, applies no ReportControl filter
            ' to groups.
            lsSQL = "SELECT MAX(MemorizedGroup) AS Name,  MAX(QueryID) AS [QueryID], '' AS [QueryReport],1 AS ISGROUP FROM Query WHERE "
            '+------------------------------+
            '| Qualify the IsPrivate column |
            '+------------------------------+
            If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                lsSQL += "( IsPrivate=0 OR ( Query.EmployeeID ='" & ff_SQLText(Session("gs_UserID")) & "' AND IsPrivate=-1) ) AND "
            End If

            lsSQL += "MemorizedGroup IS NOT NULL AND MemorizedGroup <> '' GROUP BY MemorizedGroup "
            '+-------------------+
            '| Get the reports   |
            '+-------------------+
        End If

        ' The UNION adds ungrouped queries as ISGROUP 0 rows. Their QueryReport gets a leading
        ' backslash, while group rows carry an empty QueryReport.
        lsSQL += "UNION "
        lsSQL += "SELECT DISTINCT QueryName AS Name,  QueryID AS [QueryID], '\' +  QueryReport AS [QueryReport] ,0 AS ISGROUP FROM Query "
        lsSQL += " WHERE (MemorizedGroup IS  NULL OR MemorizedGroup ='') AND (IsSystemFilter = 0 OR IsSystemFilter=-1)"
        '+------------------------------+
        '| Qualify the IsPrivate column |
        '+------------------------------+
        If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
            lsSQL += " AND ( IsPrivate=0 OR ( Query.EmployeeID ='" & ff_SQLText(Session("gs_UserID")) & "' AND IsPrivate=-1) )"
        End If
        ' Ordering by Name interleaves groups and single reports alphabetically.
        lsSQL += " ORDER BY Name"

        tvMemorized.Nodes.Clear()

        ldtMemorizedReports = mdlGDataAccess.gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lsSQL, True)

        If ldtMemorizedReports IsNot Nothing Then
            ' With zero rows the method exits after the Clear, so tvMemorized stays empty with no
            ' root.
            If ldtMemorizedReports.Rows.Count = 0 Then Exit Sub
        End If

        Dim Parent As System.Web.UI.WebControls.TreeNode
        gs_ReportDir = Session("ReportsPath")

        Parent = New System.Web.UI.WebControls.TreeNode()
        Parent.Text = _
            "Reports"
        Parent.Value = gs_ReportDir.Substring(gs_ReportDir.LastIndexOf("\") + 1, gs_ReportDir.Length - (gs_ReportDir.LastIndexOf("\") + 1))
        Parent.SelectAction = Web.UI.WebControls.TreeNodeSelectAction.Expand
        Parent.Expanded = True
        tvMemorized.Nodes.Add(Parent)

        If ldtMemorizedReports IsNot Nothing Then
            For i As Integer = 0 To ldtMemorizedReports.Rows.Count - 1
                Dim node As New System.Web.UI.WebControls.TreeNode()
                If ldtMemorizedReports.Rows(i).Item("ISGROUP") = 1 Then
                    ' For a group row QueryReport is empty, so the value is just the group's
                    ' highest QueryID as text.
                    node.Value = ldtMemorizedReports.Rows(i).Item(1).ToString & ldtMemorizedReports.Rows(i).Item(2).ToString
                    node.Text = ldtMemorizedReports.Rows(i).Item(0).ToString ' Report File Name
                    node.Collapse()
                    node.PopulateOnDemand = True

                    node.SelectAction = TreeNodeSelectAction.Expand
                    Parent.ChildNodes.Add(node)
                    Continue For

                End If

                ' With security on, a query is dropped if its report is blocked in ReportControl
                ' for the user's ID or for the gs_EmpNSS setting name.
                If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    '+------------------------------------------------------------------------+
                    '| Unmemorized Reports. Fetch the reports which are not there in report  |
                    '| control table for that employee. Check performed only securtiy is on   |
                    '+------------------------------------------------------------------------+
                    lsSQL = "SELECT Query.QueryID AS [QueryID], QueryName,ReportName,ReportFileName,IsSystemReport,Description,ReportList.ReportID,ReportGroup FROM (ReportList INNER JOIN Query ON ReportList.ReportID=Query.ReportID) "
                    lsSQL += " LEFT JOIN "
                    lsSQL += " (SELECT ReportID FROM ReportControl WHERE EmployeeID='" & ff_SQLText(Session("gs_UserID")) & "' OR SettingName='" & ff_SQLText(Session("gs_EmpNSS")) & "') CTRL  ON ReportList.ReportID=CTRL.ReportID "
                    ' The query is matched by name and must point at a report file ending in
                    ' ".rpt".
                    lsSQL += " WHERE CTRL.ReportID IS NULL AND QueryName='" & gf_CleanString(ldtMemorizedReports.Rows(i).Item("Name")) & "' AND RIGHT(ReportFileName,4)='.rpt' "

                Else
                    lsSQL = "SELECT QueryName,ReportName,ReportFileName, IsSystemReport, Description, ReportList.ReportID, ReportGroup, Query.QueryID AS [QueryID] FROM ReportList"
                    lsSQL += " INNER JOIN"
                    lsSQL += " Query ON ReportList.ReportID=Query.ReportID WHERE QueryName='" & gf_CleanString(ldtMemorizedReports.Rows(i).Item("Name")) & "' AND RIGHT(ReportFileName,4)='.rpt' "
                End If

                ' The details query runs only when ff_IsMemorizedReport returns True for this
                ' QueryID.
                If ff_IsMemorizedReport(ldtMemorizedReports.Rows(i).Item("QueryID").ToString) = True Then

                    ldtMemorizedReportsDetails = mdlGDataAccess.gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lsSQL, True)

                    ' When no detail row comes back, the query is silently left out of the tree.
                    If ldtMemorizedReportsDetails.Rows.Count <> 0 Then
                        ' Only the first matching row is read. For example, QueryID 42 with file
                        ' Sales.rpt gives the value "42\Sales.rpt".
                        node.Value = ldtMemorizedReportsDetails.Rows(0).Item("QueryID").ToString & "\" & _
                            ldtMemorizedReportsDetails.Rows(0).Item("ReportFileName").ToString

                        node.Text = ldtMemorizedReportsDetails.Rows(0).Item("QueryName").ToString
                        node.ToolTip = ldtMemorizedReportsDetails.Rows(0).Item("ReportName").ToString & "\" & ldtMemorizedReportsDetails.Rows(0).Item("ReportFileName").ToString
                        node.PopulateOnDemand = True
                        Parent.ChildNodes.Add(node)
                    End If

                End If

            Next
        End If
        tvMemorized.NodeStyle.CssClass = "ParentNode"
    End Sub

    ''' <summary>
    ''' Looks up the query's name by ID and returns False only when that name parses as a GUID in
    ''' "D" form (hyphenated, no braces). Any other name, including a missing one, returns True.
    ''' </summary>
    Private Function ff_IsMemorizedReport(ByVal pQueryID As String) As Boolean
        'For Crystal Reports the query will not have the report name
        'So for memorized reports, the report name will be the GUID value
        'The below function will check whether the report name is Guid value
        'Returns True if its not otherwise False
        Dim lsSQL As String
        lsSQL = " SELECT QueryName " & _
        " FROM  Query " & _
        " WHERE  QueryID =" & gf_AppendSQLInsertString(pQueryID, "GUID", Session("gs_DataProvider"))

        Dim lsResult As String
        lsResult = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
        Dim guidResult As System.Guid
        If System.Guid.TryParseExact(lsResult, "D", guidResult) Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Makes a value usable inside a SQL string literal, so O'Neil becomes O''Neil.
    ''' Convert.ToString turns Nothing into an empty string.
    ''' </summary>
    Private Function ff_SQLText(ByVal pValue As Object) As String
        'Doubles the single quotes of a value placed inside a SQL string literal
        Return Convert.ToString(pValue).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Fills tvFavorites with one expandable node for each report group that holds a report in the
    ''' user's MyReports list.
    ''' </summary>
    Private Sub fp_FillFavoriteReportTree()
        Dim lsSQL As String
        Dim ldtFeference As New DataTable
        Dim ldtFavoriteDetails As New DataTable
        'Used to fill the favorite reports treeview 
        lsSQL = ""
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            lsSQL = "SELECT DISTINCT ReportGroup FROM (ReportList INNER JOIN MyReports ON ReportList.ReportID=MyReports.ReportID)  LEFT JOIN "
            ' As in the memorized tree, reports blocked for the user's ID or the gs_EmpNSS setting
            ' name are excluded before the groups are made distinct.
            lsSQL += "(SELECT ReportID FROM ReportControl WHERE EmployeeID='" & ff_SQLText(Session("gs_UserID")) & "' OR SettingName='" & ff_SQLText(Session("gs_EmpNSS")) & "') CTRL  ON ReportList.ReportID= CTRL.ReportID "
            lsSQL += " WHERE MyReports.EmployeeID='" & ff_SQLText(Session("gs_UserID")) & "' AND CTRL.ReportID IS NULL;"
        Else
            lsSQL = "SELECT DISTINCT ReportGroup FROM (ReportList INNER JOIN MyReports ON ReportList.ReportID=MyReports.ReportID) "
            lsSQL += " WHERE MyReports.EmployeeID='" & ff_SQLText(Session("gs_UserID")) & "';"
        End If
        tvFavorites.Nodes.Clear()
        ldtFeference = mdlGDataAccess.gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lsSQL, True)

        ' When the query returns Nothing, no root is added at all, unlike the memorized tree,
        ' which still adds its root.
        If ldtFeference IsNot Nothing Then
            If ldtFeference.Rows.Count = 0 Then Exit Sub
            Dim Parent As System.Web.UI.WebControls.TreeNode
            gs_ReportDir = Session("ReportsPath")

            Parent = New System.Web.UI.WebControls.TreeNode()
            Parent.Text = _
                "Reports"
            Parent.Value = gs_ReportDir.Substring(gs_ReportDir.LastIndexOf("\") + 1, gs_ReportDir.Length - (gs_ReportDir.LastIndexOf("\") + 1))
            Parent.SelectAction = Web.UI.WebControls.TreeNodeSelectAction.SelectExpand
            Parent.Expanded = True
            tvFavorites.Nodes.Add(Parent)

            For i As Integer = 0 To ldtFeference.Rows.Count - 1
                Dim node As New System.Web.UI.WebControls.TreeNode()
                ' Each node's value and text are both the group name, so the on-demand population
                ' receives the group name.
                node.Value = ldtFeference.Rows(i).Item(0).ToString
                node.Text = ldtFeference.Rows(i).Item(0).ToString ' Report File Name
                node.Collapse()
                node.PopulateOnDemand = True
                node.SelectAction = TreeNodeSelectAction.Expand
                Parent.ChildNodes.Add(node)
            Next
        End If

        tvFavorites.NodeStyle.CssClass = "ParentNode"

    End Sub

    ''' <summary>
    ''' Fills tv from the distinct ReportGroup values in ReportList instead of from folders. Each
    ''' group becomes a one-level, on-demand node.
    ''' </summary>
    Private Sub fp_FillReportTreeFromReportListTable()
        Dim lsSQL As String = ""
        Dim ldtFeference As New DataTable
        Dim ldtReportIDGroup As New DataTable
        Dim sSecuritySkipReportListCTE As String = ""

        'V102B
        'This Function fills the treview with Report Groups of reports in reportList Table Only
        'where Each Group Cannot have Subtree View


        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ' If there are NOT security settings entered for a specific user or group, 
            ' then don't show the ReportList member.
            lsSQL = "SELECT DISTINCT ReportGroup FROM ReportList LEFT JOIN (SELECT ReportControl.ReportID FROM ReportControl WHERE ReportControl.EmployeeID='" & ff_SQLText(Session("gs_UserID")) & "') "
            ' Only the user's EmployeeID is checked against ReportControl here, not the gs_EmpNSS
            ' setting name that the favorites and memorized trees also check.
            lsSQL += "dReportControl  ON ReportList.ReportID = dReportControl.ReportID "
            If Session("gb_HasAPLicense") = "False" Then
                ' Without an Accounts Payable license that group is excluded in both branches,
                ' matching the folder-based tree.
                lsSQL += "WHERE  dReportControl.ReportID IS NULL AND ReportList.ReportGroup <> 'Accounts Payable' ;"
            Else
                lsSQL += "WHERE  dReportControl.ReportID IS NULL;"
            End If
        Else ' Show all possible Report Groups    
            If Session("gb_HasAPLicense") = "False" Then
                lsSQL = "SELECT DISTINCT ReportGroup FROM ReportList WHERE ReportGroup <> 'Accounts Payable'"
            Else
                lsSQL = "SELECT DISTINCT ReportGroup FROM ReportList"
            End If
        End If

        ldtFeference = mdlGDataAccess.gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lsSQL, True)

        ' The tree is cleared after the query, so an empty result leaves tv with no root.
        tv.Nodes.Clear()

        If ldtFeference IsNot Nothing Then
            If ldtFeference.Rows.Count = 0 Then Exit Sub
        End If

        Dim Parent As System.Web.UI.WebControls.TreeNode
        If Session("ReportsPath") Is Nothing Then
            ' When ReportsPath is missing from the session, it is loaded from the APPSETTINGS
            ' settings first, so the root value below can be computed.
            Session("ReportsPath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ReportsPath", System.Web.HttpContext.Current.Session("gs_SettingPath"))
        End If
        gs_ReportDir = Session("ReportsPath")

        Parent = New System.Web.UI.WebControls.TreeNode()
        Parent.Text = _
            "Reports"
        Parent.Value = gs_ReportDir.Substring(gs_ReportDir.LastIndexOf("\") + 1, gs_ReportDir.Length - (gs_ReportDir.LastIndexOf("\") + 1))
        Parent.SelectAction = Web.UI.WebControls.TreeNodeSelectAction.SelectExpand
        Parent.Expanded = True

        tv.Nodes.Add(Parent)

        If ldtFeference IsNot Nothing Then
            For i As Integer = 0 To ldtFeference.Rows.Count - 1
                Dim node As New System.Web.UI.WebControls.TreeNode()
                node.SelectAction = TreeNodeSelectAction.Expand
                node.Value = ldtFeference.Rows(i).Item(0).ToString
                node.Text = ldtFeference.Rows(i).Item(0).ToString ' Report File Name
                node.Expanded = False
                ' Group children are loaded only on expansion, through the populate-on-demand
                ' event.
                node.PopulateOnDemand = True
                Parent.ChildNodes.Add(node)
                node.SelectAction = TreeNodeSelectAction.Expand
            Next
        End If
        tv.NodeStyle.CssClass = "ParentNode"

    End Sub





#Region "  Lock screen After click "
    ''' <summary>
    ''' Makes a click on the control show the lock-screen overlay with the given message.
    ''' </summary>
    Public Sub LockScreenAfterClick(ByVal wc As System.Web.UI.WebControls.WebControl, ByVal message As String)
        Me.AddLockScreenScript()
        ' Single quotes are backslash-escaped for the JavaScript literal, so "Don't" becomes
        ' skm_LockScreen('Don\'t');.
        wc.Attributes("onclick") = String.Format("skm_LockScreen('{0}');", message.Replace("'", "\'"))
    End Sub
    Public Sub LockScreenAfterDDLChange(ByVal ddl As System.Web.UI.WebControls.DropDownList, ByVal message As String)
        Me.AddLockScreenScript()
        ddl.Attributes("onchange") = String.Format("skm_LockScreen('{0}');", message.Replace("'", "\'"))
    End Sub

    ''' <summary>
    ''' Only registers the lock-screen script and markup; no handler is attached to any control
    ''' here.
    ''' </summary>
    Public Sub LockScreenAfterReportViewerPDFClick()
        Me.AddLockScreenScript()
    End Sub
    '   Add The script for Lock Screen after click
    Private Sub AddLockScreenScript()
        ' The include key guards both registrations, so the script and the overlay divs are each
        ' added at most once per page however many controls call the helpers.
        If Not ClientScript.IsClientScriptIncludeRegistered("skm_LockScreen") Then
            ClientScript.RegisterClientScriptInclude("skm_LockScreen", Page.ResolveUrl("~/_JSScript/LockScreen.js?version=1.0"))
            ClientScript.RegisterClientScriptBlock(Me.GetType(), "skm_LockScreen_divs", "<div id=""skm_LockBackground"" class=""LockOff""></div><div id=""skm_LockPane"" class=""LockOff""><div id=""skm_LockPaneText"">&nbsp;</div></div>", False)
        End If
    End Sub
#End Region

End Class
