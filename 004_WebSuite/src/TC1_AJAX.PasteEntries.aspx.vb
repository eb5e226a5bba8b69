' Pastes copies of the time entries checked in the timecard grid as new rows, either unchanged
' (copy as is) or with overrides read from a session string: start date, day offsets, target
' project, employee, employee group and rates. The source rows come from fdt_PasteTC, filled by
' fp_FillDatasetWithToBeCopiedRows. Each checked grid row is looked up there by its TEID, cloned
' with a fresh GUID, run through status, permission, closing-date, hour-limit, memo and approval
' rules, and queued in the same table. When an employee group is chosen, the grid rows are
' repeated once per group member read from the database; otherwise a single pass over the grid
' runs. All queued rows are written by one fda_CopyPaste.Update call, then warnings are shown and
' the grid is refreshed.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

#Region " Time Entry - Copy /Paste Specials "

    'Time Entry - Copy /Paste Specials
    Private Sub fp_PasteTEntries(ByVal frm As Object)
        ' Holds the project IDs of queued rows, grown one slot at a time with ReDim Preserve; it
        ' stays Nothing until the first row is queued, which is why the first add skips the
        ' search.
        Dim aray() As String
        Dim sngBillRate As Single
        Dim sngCostRate As Single
        Dim bExcludeSourceEmp As Boolean
        ' These flags and the string fields below keep their defaults when the session holds no
        ' paste-special details, which leaves only the plain copy behaviour.
        Dim bPasteDateStart As Boolean = False
        Dim bPasteDateBack As Boolean
        Dim bPasteEmpGroup As Boolean
        Dim bPasteEmp As Boolean
        Dim bPasteTEExpand As Boolean
        Dim bPasteproj As Boolean = False

        bPasteEmp = False
        bPasteEmpGroup = False
        bPasteTEExpand = False
        bPasteDateBack = False
        Dim mdateDateStart As String = ""
        Dim ProjWBS1 As String = ""
        Dim StrEmployeeID As String = ""
        Dim strEGID As String = ""
        Dim mintDateOffset As String = ""
        Dim sDateBackOffset As String = ""
        Dim StrProjName As String = ""
        Dim sBillRate As String = ""
        Dim sCostRate As String = ""

        Dim drtwp As DataRow
        Dim drowarray1 As DataRow()
        Dim dtProjectsofUser As DataTable
        Dim n As Short
        Dim strTEID As String
        Dim strProjContractType As String
        Dim _Date As Date
        Dim sAutoApprove As String
        Dim sIncomplete As String
        Dim StrProjHrMemoRequired As String
        Dim EmpIDTemp As String
        Dim strProjID As String

        ' The details are one string of 16 fields split on Chr(254), read by position: seven flags
        ' (start date, project, employee, group, exclude source, forward offset, back offset),
        ' then start date, project ID, employee ID, group ID, forward days, back days, project
        ' name, bill rate and cost rate. Each flag goes through CBool, so its text must convert to
        ' a Boolean.
        If Session("pastespecial_okdetails") <> "" Then
            Dim byarray() As String = Session("pastespecial_okdetails").ToString.Split(Chr(254))
            bPasteDateStart = CBool(byarray(0))
            bPasteproj = CBool(byarray(1))
            bPasteEmp = CBool(byarray(2))
            bPasteEmpGroup = CBool(byarray(3))
            bExcludeSourceEmp = CBool(byarray(4))
            bPasteTEExpand = CBool(byarray(5))
            bPasteDateBack = CBool(byarray(6))
            mdateDateStart = CStr(byarray(7))
            ProjWBS1 = CStr(byarray(8))
            StrEmployeeID = CStr(byarray(9))
            strEGID = CStr(byarray(10))
            mintDateOffset = CStr(byarray(11))
            sDateBackOffset = CStr(byarray(12))
            StrProjName = CStr(byarray(13))
            sBillRate = CStr(byarray(14))
            sCostRate = CStr(byarray(15))
        End If

        Dim fbConsultantInSlelectedTEPeriod As Boolean = False

        ' Leaving here happens before the Try block, so the Finally that clears the session
        ' details and the paste table does not run.
        If Session("fbAllowCopyPate") = False Then
            Alert.Show("You do not have permission to copy time.", "", False, "", Me.Page.Title)
            Exit Sub
        End If

        ' The negative-hours flag is a page field refreshed from the session on each call; the
        ' zero-hour setting defaults to "0", which turns into False, so zero-hour rows are skipped
        ' unless the setting is on.
        fbAllowNegativeEntry = CBool(Session("AllowNegTE"))
        Dim gb_FTC_AllowZeroHourEntry As Boolean = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, ""))
        Dim iCount As Integer = 0
        Try
            Dim bPasteRateApply As Boolean = False
            Dim iAddedVieCnt As Short = 0
            Dim bEvaluateAllTEProjects As Boolean = False
            Dim bPastedByGroup As Boolean = False
            Dim sOKdtails As String = ""
            Dim iTimeCardRowCount As Short = 0
            Dim iVARowCount As Short = 0
            Dim bAutoApprove As Boolean = True
            Dim dicStr As String = ""
            Dim strStatus As String = ""

            ' fdt_PasteTC must be filled before either pass, since every cloned row is found in it
            ' by TEID.
            fp_FillDatasetWithToBeCopiedRows()
            fbGridFillInProgress = True

            ' Rates are only parsed for an employee override outside copy-as-is mode; CSng throws
            ' on empty or non-numeric text, which lands in the outer Catch and aborts the paste.
            If Not fbCopyAsIs Then
                'SET THE EMPLOYEE COST AND BILLRATE WHEN PASTING WITH SETTINGS
                If bPasteEmp Then
                    sngBillRate = CSng(sBillRate)
                    sngCostRate = CSng(sCostRate)
                    bPasteRateApply = True
                End If
            End If

            bEvaluateAllTEProjects = False
            sIncomplete = ""

            'cehcking projects that are associated with logged in user
            dtProjectsofUser = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT ProjectID,EmployeeID FROM Project WHERE EmployeeID='" & Session("gs_UserID").ToString().Replace("'", "''") & "'", True)

            If Not fbCopyAsIs Then
                ' Group mode: the reader yields one row per group member, and for each member the
                ' whole grid is walked again, so 3 members and 4 checked rows can give up to 12
                ' copies before the cap.
                If bPasteEmpGroup = True Then
                    'Fill data for every employee of the selected group and paste the records
                    Dim dRdr As IDataReader = Nothing
                    Dim SQL As String
                    ' With this set, a grid row is not copied onto the group member who already
                    ' owns it.
                    Dim bSkipSourceEmp As Boolean = bExcludeSourceEmp
                    Dim sUser As String
                    bPastedByGroup = True

                    ' The cost rate given to copies is the base rate times the overhead factor,
                    ' e.g. 50 × 1.2 = 60, while the bill rate is taken unchanged.
                    SQL = "SELECT Employee.EmployeeID, Employee.EmpBillRate, Employee.EmpCostRate*Employee.OverheadFactor AS EmpCostRate " & _
                        "FROM Employee INNER JOIN (EmployeeGroup INNER JOIN EmployeeGroupDetail ON EmployeeGroup.EGID = EmployeeGroupDetail.EGID) ON Employee.EmployeeID = EmployeeGroupDetail.EmployeeID WHERE EmployeeGroup.EGID='" & strEGID.Replace("'", "''") & "';"
                    Try

                        dRdr = gf_ExecuteReader(SQL, Session("cnGlobal"))
                        Do While dRdr.Read()
                            If Not (mdateDateStart = "") Then
                                _Date = CDate(mdateDateStart)
                            End If

                            sIncomplete = ""

                            'Check for Inactive projects
                            For n = 0 To gridTE.Items.Count() - 1
                                ' When pasting to a chosen project its status decides for every
                                ' row; otherwise the source row's project is checked. Only a
                                ' status equal to "active", ignoring case, lets the row through.
                                If bPasteproj = True Then
                                    strStatus = gf_ExecuteQueryScalar("select ProjectStatus from project where projectid='" & ProjWBS1.Replace("'", "''") & "'", Session("CnGlobal"))
                                Else
                                    strStatus = gf_ExecuteQueryScalar("select ProjectStatus from project where projectid='" & gridTE.Items(n).Cells(5).Text.Trim().Replace("'", "''") & "'", Session("CnGlobal"))
                                End If

                                ' Unchecked grid rows are never copied.
                                If CType(gridTE.Items(n).FindControl("chkSelected"), CheckBox).Checked = False OrElse strStatus.ToLower <> "active" Then
                                    Continue For
                                End If
                                If Not fbAllowNegativeEntry Then
                                    ' A negative value in either cell 9 or cell 10 is enough to
                                    ' skip the row.
                                    If (CDbl(gridTE.Items(n).Cells(10).Text) < 0 Or CDbl(gridTE.Items(n).Cells(9).Text) < 0) Then
                                        Continue For
                                    End If
                                End If

                                If Not gb_FTC_AllowZeroHourEntry Then
                                    ' Likewise a zero in either of the two cells skips the row
                                    ' when zero-hour entries are not allowed.
                                    If (CDbl(gridTE.Items(n).Cells(10).Text) = 0 Or CDbl(gridTE.Items(n).Cells(9).Text) = 0) Then
                                        Continue For
                                    End If
                                End If

                                If bSkipSourceEmp And gridTE.Items(n).Cells(4).Text = Trim(dRdr("EmployeeID")) Then
                                    Continue For
                                End If

                                sUser = gridTE.Items(n).Cells(4).Text
                                If bPasteEmp Then
                                    sUser = StrEmployeeID
                                Else
                                    sUser = gridTE.Items(n).Cells(4).Text
                                End If

                                ' Under DCAA or self-editing-only rules, copies are made only for
                                ' the group member who is the logged-in user; the check compares
                                ' the member, not the grid row's employee.
                                If ((ViewState("DCAA_Compliant") = True) Or (Session("giTE_SelfEditingOnly") = True)) AndAlso (Session("gs_UserID") <> Trim(dRdr("EmployeeID"))) Then
                                    Continue For
                                End If
                                '#############################################################################################################
                                'Copy and Past entry checking with Prevent TE Rule which configured in setup project page. If 
                                'prev TE to record rule is ON there is no chance to paste entries into project that prev timeentry rule is ON 
                                '#############################################################################################################

                                If bPasteproj Then
                                    ' With a chosen project under the prevent rule, GoTo finall
                                    ' ends the whole group paste, not just this row; rows queued
                                    ' before that point are still saved by the Update further
                                    ' down.
                                    If PreventEntries(ProjWBS1) Then
                                        sOKdtails = "Cannot paste entries, because Prevent TE Rule is ON for the selected " & Session("gs_Project_CusLabels_0")
                                        GoTo finall
                                    Else
                                        ' Any value other than "0" counts as memo required, and
                                        ' here the requirement is met only by text in the page's
                                        ' memo box; failing it also ends the whole group paste.
                                        StrProjHrMemoRequired = gf_ExecuteQueryScalar("select MAX(TEMemoRequired) from project where ProjectID='" & ProjWBS1.Replace("'", "''") & "'", Session("CnGlobal"))

                                        If StrProjHrMemoRequired <> "0" AndAlso txtTEMemo.Text.Trim() = "" Then
                                            Alert.Show("Memo is requried field., Incomplete Entry", "", False, "", Me.Page.Title)
                                            GoTo finall
                                        End If
                                    End If
                                Else
                                    ' Without a chosen project, a source project under the prevent
                                    ' rule skips just this row and keeps a message for the end.
                                    If PreventEntries(gridTE.Items(n).Cells(5).Text) Then
                                        sOKdtails = "Cannot paste some entries, because Prevent TE Rule is ON"
                                        Continue For
                                    End If

                                    ' Same memo-box test for the source project, but failing it
                                    ' skips only this row.
                                    StrProjHrMemoRequired = gf_ExecuteQueryScalar("select MAX(TEMemoRequired) from project where ProjectID='" & gridTE.Items(n).Cells(5).Text.Trim().Replace("'", "''") & "'", Session("CnGlobal"))

                                    If StrProjHrMemoRequired <> "0" AndAlso txtTEMemo.Text.Trim() = "" Then
                                        Alert.Show("Memo is requried field., Incomplete Entry", "", False, "", Me.Page.Title)
                                        Continue For
                                    End If
                                End If

                                ' Cell 2 carries the source TEID; if no row in fdt_PasteTC
                                ' matches, nothing is built and the new row is dropped.
                                strTEID = gridTE.Items(n).Cells(2).Text.Trim()

                                drowarray1 = fdt_PasteTC.Select("TEID='" & strTEID & "'")

                                ' The new row stays detached until every check passes; any
                                ' Continue For before the Add simply discards it.
                                drtwp = fdt_PasteTC.NewRow()
                                If drowarray1.Length > 0 Then
                                    drtwp.ItemArray = drowarray1(0).ItemArray
                                    ' A fresh GUID keeps the copy from clashing with its source;
                                    ' each new ID is appended to the comma-separated list in
                                    ' ViewState.
                                    drtwp("TEID") = System.Guid.NewGuid()
                                    Me.ViewState("ls_PastedeGuidIDs") += CStr(drtwp("TEID").ToString() + ",")
                                    ' The copy starts unbilled with no transaction, and both
                                    ' timestamps take the current time converted from the server's
                                    ' zone to UTC.
                                    drtwp("TEBillStatus") = "N"
                                    drtwp("TransactionID") = DBNull.Value
                                    drtwp("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                                    drtwp("CreatedOn") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())

                                    'SET THE EMPLOYEE COST AND BILLRATE WHEN PASTING
                                    drtwp("TEBillRate") = dRdr("EmpBillRate")
                                    drtwp("TECostRate") = dRdr("EmpCostRate")

                                    'SET AUTOAPPROVAL FOR COPIED TIME ENTRIES SAME AS THAT IN PROJECTS SETUP
                                    Dim strSQLstring As String = "select AutoApproveTE from project where projectid='" & gridTE.Items(n).Cells(5).Text.Trim().Replace("'", "''") & "'"
                                    ' AutoApproveTE converts through Boolean into a Short, so a
                                    ' true value becomes -1 and false becomes 0; an empty result
                                    ' also gives 0.
                                    sAutoApprove = gf_ExecuteQueryScalar(strSQLstring, Session("CnGlobal"))

                                    If sAutoApprove <> "" Then
                                        iTimeCardRowCount = CType(sAutoApprove, Boolean)
                                    Else
                                        iTimeCardRowCount = 0
                                    End If

                                    '----------SETTING TAKEN FROM EMPLOYEE SETUP>>TIME APPROVER TAB
                                    'THIS WILL OVERRIDE THE SETTING OF PROJECT APPROVAL
                                    If txtEmpProj.Text.Trim() <> "" Then
                                        ' The employee setting is read only when an employee is
                                        ' entered and the view is by employee (index 0).
                                        ' iVARowCount is declared outside the loops, so when this
                                        ' branch is skipped it holds whatever an earlier row set.
                                        If cmbViewBy.SelectedIndex = 0 Then
                                            strSQLstring = "select MAX(AutoApproveTime) from employee where employeeid='" & txtEmpProj.Text.Trim().Replace("'", "''") & "'"
                                            sAutoApprove = gf_ExecuteQueryScalar(strSQLstring, Session("CnGlobal"))
                                            If sAutoApprove <> "" Then
                                                iVARowCount = CType(sAutoApprove, Boolean)
                                            Else
                                                iVARowCount = 0
                                            End If
                                        End If
                                    End If

                                    bAutoApprove = CBool(Session("giAllowToApproveTEs"))

                                    ' Example: project auto-approve gives -1, employee gives 0 and
                                    ' the user may approve, so the copy is posted (-1), status 2,
                                    ' approved by the user; if the user may not approve, the copy
                                    ' stays unposted with status 0.
                                    If (((iTimeCardRowCount = -1) Or (iVARowCount = -1)) And (bAutoApprove)) Then
                                        drtwp("TEPosted") = -1
                                        drtwp("ApprovalStatus") = 2
                                        drtwp("ApprovedBy") = Session("gs_UserID")
                                    Else
                                        drtwp("TEPosted") = 0
                                        drtwp("ApprovalStatus") = 0
                                        drtwp("ApprovedBy") = ""
                                    End If

                                    ' Date overrides stack in order: the start date replaces the
                                    ' source date, then the forward offset adds days, then the
                                    ' back offset subtracts days. With start day D, forward 7 and
                                    ' back 2, the copy lands on D + 5.
                                    If bPasteDateStart = True Then
                                        _Date = CDate(mdateDateStart)
                                        drtwp("TEDate") = _Date
                                    End If

                                    If ((bPasteTEExpand = True) And (Not mintDateOffset = "")) Then
                                        _Date = CDate(drtwp("TEDate"))
                                        _Date = _Date.AddDays(CDbl(mintDateOffset))
                                        drtwp("TEDate") = _Date
                                    End If

                                    If ((bPasteDateBack = True) And (Not sDateBackOffset = "")) Then
                                        _Date = CDate(drtwp("TEDate"))
                                        _Date = _Date.AddDays(-1 * CDbl(sDateBackOffset))
                                        drtwp("TEDate") = _Date
                                    End If

                                    ' A copy whose final date is on or before the closing date is
                                    ' skipped and flagged, so one message about the closing date
                                    ' appears after the loops.
                                    If (Session("gs_ClosingDate").ToString().Trim() <> "") Then
                                        If (CDate(drtwp("TEDate")).Date <= CDate(Session("gs_ClosingDate"))) Then
                                            fbConsultantInSlelectedTEPeriod = True
                                            Continue For
                                        End If
                                    End If

                                    ' Marketing and overhead projects force the copy to
                                    ' non-billable; for other contract types the billable flag is
                                    ' kept from the source row.
                                    If (bPasteproj = True) Then
                                        drtwp("ProjectID") = ProjWBS1
                                        drtwp("ProjectName") = StrProjName
                                        strProjContractType = UCase(ProjContractType(drtwp("ProjectID")))
                                        If ((strProjContractType = "MARKETING") Or (strProjContractType = "OVERHEAD")) Then
                                            drtwp("TEBill") = False
                                        End If
                                    End If

                                    ' In group mode the row's employee is the group member, not
                                    ' the single employee override.
                                    drtwp("EmployeeID") = dRdr("EmployeeID")

                                    Try
                                        Dim strSQL As String
                                        Dim strResult As String

                                        strSQL = "SELECT IsSub FROM Employee WHERE EmployeeID = '" & drtwp("EmployeeID").ToString().Replace("'", "''") & "';"
                                        strResult = gf_ExecuteQueryScalar(strSQL, Session("CnGlobal"))

                                        ' Only "-1" marks a subcontractor; any other result gives
                                        ' 0, and if the lookup throws, the value copied from the
                                        ' source row is kept.
                                        Select Case strResult
                                            Case "-1"
                                                drtwp("IsSub") = -1
                                            Case Else
                                                drtwp("IsSub") = 0
                                        End Select
                                    Catch ex As Exception
                                        'Leave Default
                                    End Try

                                    Dim oTE As BQWS_TimeEntry.TimeEntry
                                    ' The provider name picks the database mode of the TimeEntry
                                    ' object: "JET" means Access, anything else SQL.
                                    If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                                        oTE = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
                                    Else
                                        oTE = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
                                    End If

                                    oTE.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
                                    oTE.EvaluateApplyToBHoursOnly = fb_ApplyToBHoursOnly
                                    ' The project table is loaded for the row's final project, so
                                    ' a changed target project is the one whose limits are
                                    ' checked.
                                    oTE.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Project WHERE ProjectID='" & drtwp("ProjectID").ToString().Replace("'", "''") & "'", 0, 10, 10, False)

                                    oTE.Tax1 = CDbl(drtwp("TeTax1"))

                                    oTE.Tax2 = CDbl(drtwp("TeTax2"))

                                    oTE.Tax3 = CDbl(drtwp("TeTax3"))

                                    oTE.BillRate = CDbl(drtwp("TEBillRate"))
                                    oTE.CostRate = CDbl(drtwp("TECostRate"))
                                    oTE.TEHours = CDbl(drtwp("TEHours"))
                                    oTE.ClassID = drtwp("ClassID").ToString

                                    ' When the stop limit is exceeded, the by-project view (index
                                    ' 1) abandons the rest of the grid for this member while the
                                    ' reader moves on to the next member; in other views only this
                                    ' row is skipped.
                                    If ff_ExceededToStopLimitPasteTE(oTE) Then
                                        If cmbViewBy.SelectedIndex = 1 Then
                                            Exit For
                                        Else
                                            Continue For
                                        End If
                                    End If

                                    Dim sTotalHoursExpend As Double = CDbl(0)
                                    Dim dTEaHours As Double = CDbl(drtwp("aHours"))
                                    Dim sHourstoStop As Double = CDbl(0)
                                    Dim bStopatCtrlHrs As Boolean

                                    ' The hours already spent, the assigned hours and the stop
                                    ' flag come back through the arguments, for the row's final
                                    ' project, employee, activity and date.
                                    gp_CheckControlHoursUnits(System.Web.HttpContext.Current.Session, drtwp("ProjectID").ToString() & "", drtwp("EmployeeID").ToString() & "", drtwp("ActivityID").ToString() & "", 0, sTotalHoursExpend, sHourstoStop, bStopatCtrlHrs, drtwp("TEID").ToString() & "", drtwp("TEDate").ToString() & "")

                                    If bStopatCtrlHrs = True AndAlso sHourstoStop > 0 Then
                                        ' Example: 40 assigned hours, 38 spent and a copy of 3
                                        ' hours gives 40 − 41 = −1, so the row is over the limit
                                        ' by 1 hour.
                                        If (sHourstoStop - (sTotalHoursExpend + dTEaHours)) < 0 Then 'that means hours're exceeded
                                            Dim sStopAtCtrlHrs As String = gf_ExecuteQueryScalar("SELECT StopatCtrlHrs FROM Project WHERE ProjectID = '" & drtwp("ProjectID").ToString().Replace("'", "''") & "';", Session("CnGlobal"))

                                            ' The row is blocked only when the project's
                                            ' StopatCtrlHrs is "-1"; otherwise an over-limit copy
                                            ' is still queued.
                                            If sStopAtCtrlHrs = "-1" Then
                                                Dim strTemp As String = "By recording this time you have exceeded the assigned " & sHourstoStop.ToString & " hours "
                                                strTemp = strTemp & "by " & sTotalHoursExpend + dTEaHours - sHourstoStop & " hours.\n\n"
                                                strTemp += "The settings for this " & Session("gs_Project_CusLabels_0") & " prevent you from recording time beyond the\n"
                                                strTemp += "assigned hours. Please contact your supervisor."

                                                Alert.Show(CStr(strTemp), "", False, "", Me.Page.Title)
                                                Continue For
                                            End If
                                        End If
                                    End If

                                    '#############################################################################################################
                                    'StrProjHrMemoRequired gets whether the memo is mandatory for the project
                                    'SDP-5211  
                                    '#############################################################################################################
                                    StrProjHrMemoRequired = gf_ExecuteQueryScalar("select MAX(TEMemoRequired) from project where ProjectID='" & drtwp("ProjectID").ToString().Replace("'", "''") & "'", Session("CnGlobal"))

                                    ' This memo check reads the memo copied from the source row,
                                    ' and the requirement comes from the project the row is pasted
                                    ' to.
                                    If Not (StrProjHrMemoRequired = "0") Then
                                        ' Appending "" turns a DBNull memo into an empty string,
                                        ' so a null memo counts as missing.
                                        If (drtwp("TEmemo") & "" = "") Then
                                            Alert.Show("Memo is requried field, Incomplete Entry", "", False, "", Me.Page.Title)
                                            Continue For
                                        End If
                                    End If

                                    ' The row's date decides here; a False result drops the copy
                                    ' without a message from this method.
                                    If fp_AllowBeyondSysTime(drtwp("TEDate")) = False Then
                                        Continue For
                                    End If

                                    ' The copy starts unlinked, with no link ID and no attached
                                    ' files, and WUD set to 1.
                                    drtwp("QBLinkID") = DBNull.Value
                                    drtwp("WUD") = 1
                                    drtwp("Linked") = 0
                                    drtwp("HasLinkedFiles") = 0

                                    ' The row is refused only when all three hold: the
                                    ' project-manager-only setting is on, the row belongs to
                                    ' another employee, and its project is not among the user's
                                    ' own projects.
                                    If Not ((Session("gi_TEAllow_RUD_ProjMgrOnly") = True) AndAlso (drtwp("EmployeeID") <> Session("gs_UserID").ToString()) AndAlso _
                                        (dtProjectsofUser.Select("ProjectID='" & drtwp("ProjectID") & "'").Length = 0)) Then
                                        fdt_PasteTC.Rows.Add(drtwp)

                                        If (iCount > 0) Then
                                            ' After the first add, a project ID is appended only
                                            ' when BinarySearch does not find it in the collected
                                            ' list.
                                            If Array.BinarySearch(aray, drtwp("ProjectID")) < 0 Then
                                                ReDim Preserve aray(iCount)
                                                aray(iCount) = drtwp("ProjectID")
                                                iCount = (iCount + 1)
                                            End If
                                        Else
                                            ReDim Preserve aray(iCount)
                                            aray(iCount) = drtwp("ProjectID")
                                            iCount = (iCount + 1)
                                        End If
                                        iAddedVieCnt = CType((iAddedVieCnt + 1), Int16)
                                        If (cmbViewBy.SelectedIndex = 1 Or bPasteproj) And bEvaluateAllTEProjects Then
                                            Exit For
                                        End If

                                        ' The check runs after the row is added, so the loop stops
                                        ' once 31 rows are queued. In the group path, Exit Do
                                        ' leaves both the row loop and the reader loop, so no
                                        ' further employee is read.
                                        If iAddedVieCnt > 30 Then
                                            Exit Do
                                        End If
                                    End If
                                End If
                            Next n
                        Loop
                    Catch ex As Exception
                        ' An error anywhere in the group loop is reported and ends the group
                        ' paste; the Finally closes the reader before the jump completes.
                        gp_ExceptionHandler(ex, False, "")
                        GoTo finall
                    Finally
                        gp_CloseReader(dRdr)
                    End Try

' Also the target of the early exits for the prevent rule and a missing memo; control then carries
' on to the Update, so rows queued so far are still saved.
finall:
                    gp_CloseReader(dRdr)
                End If
            End If
            ' The single pass runs for copy-as-is or whenever the details key is present in the
            ' session, even as an empty string, and never after the group path has run.
            If (fbCopyAsIs Or Not IsNothing(Session("pastespecial_okdetails"))) And Not bPastedByGroup Then
                For n = 0 To gridTE.Items.Count() - 1

                    If bPasteproj = True Then
                        strStatus = gf_ExecuteQueryScalar("select ProjectStatus from project where projectid='" & ProjWBS1.Replace("'", "''") & "'", Session("CnGlobal"))
                    Else
                        strStatus = gf_ExecuteQueryScalar("select ProjectStatus from project where projectid='" & gridTE.Items(n).Cells(5).Text.Trim().Replace("'", "''") & "'", Session("CnGlobal"))
                    End If

                    If (CType(gridTE.Items(n).FindControl("chkSelected"), CheckBox).Checked = False Or strStatus.ToLower <> "active") Then
                        Continue For
                    End If
                    If Not fbAllowNegativeEntry Then
                        If (CDbl(gridTE.Items(n).Cells(10).Text) < 0 Or CDbl(gridTE.Items(n).Cells(9).Text) < 0) Then
                            Continue For
                        End If
                    End If

                    If Not gb_FTC_AllowZeroHourEntry Then
                        If (CDbl(gridTE.Items(n).Cells(10).Text) = 0 Or CDbl(gridTE.Items(n).Cells(9).Text) = 0) Then
                            Continue For
                        End If
                    End If

                    ' Employee and project start as the grid row's own values; the overrides below
                    ' may replace them.
                    EmpIDTemp = gridTE.Items(n).Cells(4).Text.Trim()
                    strProjID = gridTE.Items(n).Cells(5).Text.Trim()

                    If Not fbCopyAsIs Then

                        strProjID = gridTE.Items(n).Cells(5).Text.Trim()

                        If (bPasteEmp = True) Then
                            EmpIDTemp = StrEmployeeID
                        Else
                            EmpIDTemp = gridTE.Items(n).Cells(4).Text.Trim()
                        End If

                        ' Under DCAA or self-editing-only rules, only rows whose final employee is
                        ' the logged-in user are copied.
                        If ((ViewState("DCAA_Compliant") = True) Or (Session("giTE_SelfEditingOnly") = True)) AndAlso (Session("gs_UserID") <> EmpIDTemp) Then
                            Continue For
                        End If

                        If bPasteproj = True Then
                            ' A chosen project under the prevent rule stops the whole pass, so no
                            ' later row is copied.
                            If PreventEntries(ProjWBS1) Then
                                strProjID = ProjWBS1
                                sOKdtails = "Cannot paste entries, because Prevent TE Rule is ON for the selected " & Session("gs_Project_CusLabels_0")
                                Exit For
                            End If
                        Else
                            If PreventEntries(gridTE.Items(n).Cells(5).Text.Trim()) Then
                                strProjID = gridTE.Items(n).Cells(5).Text.Trim()
                                sOKdtails = "Cannot paste some entries, because Prevent TE Rule is ON"
                                Continue For
                            End If
                        End If
                        ' The source row's project is checked as well, so a row is skipped when
                        ' either the chosen or the source project has the rule on.
                        If PreventEntries(gridTE.Items(n).Cells(5).Text.Trim()) Then
                            strProjID = gridTE.Items(n).Cells(5).Text.Trim()
                            sOKdtails = "Cannot paste some entries, because Prevent TE Rule is ON"
                            Continue For
                        End If
                    Else
                        ' Copy-as-is still applies the DCAA and prevent checks, using the row's
                        ' own employee and project.
                        If ((ViewState("DCAA_Compliant") = True) Or (Session("giTE_SelfEditingOnly") = True)) AndAlso (Session("gs_UserID") <> EmpIDTemp) Then
                            Continue For
                        End If
                        If PreventEntries(gridTE.Items(n).Cells(5).Text.Trim()) Then
                            sOKdtails = "Cannot paste some entries, because Prevent TE Rule is ON"
                            Continue For
                        End If
                    End If

                    'copy As Is for closing date
                    If (fbCopyAsIs = True) Then
                        If (Session("gs_ClosingDate").ToString().Trim() <> "") Then
                            ' Copy-as-is keeps the source date, so cell 3 is compared with the
                            ' closing date before any row is built; the other mode compares after
                            ' the date overrides.
                            If (CDate(gridTE.Items(n).Cells(3).Text.Trim()) <= CDate(Session("gs_ClosingDate"))) Then
                                fbConsultantInSlelectedTEPeriod = True
                                Continue For
                            End If
                        End If
                    End If

                    drtwp = fdt_PasteTC.NewRow
                    strTEID = gridTE.Items(n).Cells(2).Text.Trim()

                    drowarray1 = fdt_PasteTC.Select("TEID='" & strTEID & "'")

                    If drowarray1.Length > 0 Then
                        drtwp.ItemArray = drowarray1(0).ItemArray()
                        drtwp("TEID") = System.Guid.NewGuid()

                        ' dicStr gathers this pass's new IDs and replaces the ViewState list, so
                        ' after this pass the list holds only IDs added here.
                        dicStr = dicStr + CStr(drtwp("TEID").ToString() + ",")
                        Me.ViewState("ls_PastedeGuidIDs") = dicStr

                        drtwp("TEBillStatus") = "N"
                        drtwp("TransactionID") = DBNull.Value
                        drtwp("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                        drtwp("CreatedOn") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())

                        ' The override rates are applied only when an employee override was
                        ' requested outside copy-as-is mode.
                        If bPasteRateApply = True Then
                            'apply the employee setting for bill and cost rate
                            drtwp("TEBillRate") = sngBillRate
                            drtwp("TECostRate") = sngCostRate
                        End If

                        '-----------SETTING TAKEN FROM PROJECT SETUP>>TIME APPROVER TAB
                        Dim strSQLstring As String = "SELECT AutoApproveTE FROM project WHERE projectid='" & gridTE.Items(n).Cells(5).Text.Trim().Replace("'", "''") & "'"
                        sAutoApprove = gf_ExecuteQueryScalar(strSQLstring, Session("CnGlobal"))

                        If (sAutoApprove <> "") Then
                            iTimeCardRowCount = CType(sAutoApprove, Boolean)
                        Else
                            iTimeCardRowCount = 0
                        End If

                        '----------SETTING TAKEN FROM EMPLOYEE SETUP>>TIME APPROVER TAB
                        'THIS WILL OVERRIDE THE SETTING OF PROJECT APPROVAL
                        If txtEmpProj.Text.Trim() <> "" Then
                            If cmbViewBy.SelectedIndex = 0 Then
                                strSQLstring = "SELECT MAX(AutoApproveTime) FROM employee WHERE employeeid='" & txtEmpProj.Text.Trim().Replace("'", "''") & "'"
                                sAutoApprove = gf_ExecuteQueryScalar(strSQLstring, Session("CnGlobal"))
                                If sAutoApprove <> "" Then
                                    iVARowCount = CType(sAutoApprove, Boolean)
                                Else
                                    iVARowCount = 0
                                End If
                            End If
                        End If

                        bAutoApprove = CBool(Session("giAllowToApproveTEs"))

                        If (((iTimeCardRowCount = -1) Or (iVARowCount = -1)) And (bAutoApprove)) Then
                            drtwp("TEPosted") = -1
                            drtwp("ApprovalStatus") = 2
                            drtwp("ApprovedBy") = Session("gs_UserID")
                        Else
                            drtwp("TEPosted") = 0
                            drtwp("ApprovalStatus") = 0
                            drtwp("ApprovedBy") = ""
                        End If

                        ' None of the date, project or employee overrides apply to copy-as-is, so
                        ' such copies keep the source date, project and employee.
                        If Not fbCopyAsIs Then
                            'Date
                            If bPasteDateStart = True Then
                                _Date = CDate(mdateDateStart)
                                drtwp("TEDate") = _Date
                            End If

                            If ((bPasteTEExpand = True) And (Not mintDateOffset = "")) Then
                                _Date = CDate(drtwp("TEDate"))
                                _Date = _Date.AddDays(CDbl(mintDateOffset))
                                drtwp("TEDate") = _Date
                            End If

                            If ((bPasteDateBack = True) And (Not sDateBackOffset = "")) Then
                                _Date = CDate(drtwp("TEDate"))
                                _Date = _Date.AddDays(-1 * CDbl(sDateBackOffset))
                                drtwp("TEDate") = _Date
                            End If

                            If (Session("gs_ClosingDate").ToString().Trim() <> "") Then
                                If (CDate(drtwp("TEDate")).Date <= CDate(Session("gs_ClosingDate"))) Then
                                    fbConsultantInSlelectedTEPeriod = True
                                    Continue For
                                End If
                            End If

                            If (bPasteproj = True) Then
                                drtwp("ProjectID") = ProjWBS1
                                drtwp("ProjectName") = StrProjName
                                strProjContractType = UCase(ProjContractType(drtwp("ProjectID")))
                                If ((strProjContractType = "MARKETING") Or (strProjContractType = "OVERHEAD")) Then
                                    drtwp("TEBill") = False
                                End If
                            End If

                            ' The employee override follows bPasteRateApply, which in this mode
                            ' equals the employee flag.
                            If (bPasteRateApply = True) Then
                                drtwp("EmployeeID") = StrEmployeeID
                            End If
                        End If

                        'TE taxes
                        Dim oTE As BQWS_TimeEntry.TimeEntry
                        If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                            oTE = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
                        Else
                            oTE = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
                        End If

                        oTE.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
                        oTE.EvaluateApplyToBHoursOnly = fb_ApplyToBHoursOnly
                        oTE.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Project WHERE ProjectID='" & drtwp("ProjectID").ToString().Replace("'", "''") & "'", 0, 10, 10, False)

                        oTE.Tax1 = CDbl(drtwp("TeTax1"))

                        oTE.Tax2 = CDbl(drtwp("TeTax2"))

                        oTE.Tax3 = CDbl(drtwp("TeTax3"))

                        oTE.BillRate = CDbl(drtwp("TEBillRate"))
                        oTE.CostRate = CDbl(drtwp("TECostRate"))
                        oTE.TEHours = CDbl(drtwp("TEHours"))
                        oTE.ClassID = drtwp("ClassID").ToString

                        ' In the by-project view an exceeded stop limit ends the whole pass; in
                        ' other views only this row is skipped.
                        If ff_ExceededToStopLimitPasteTE(oTE) Then
                            If cmbViewBy.SelectedIndex = 1 Then
                                Exit For
                            Else
                                Continue For
                            End If
                        End If

                        Dim sTotalHoursExpend As Double = CDbl(0)
                        Dim dTEaHours As Double = CDbl(drtwp("aHours"))
                        Dim sHourstoStop As Double = CDbl(0)
                        Dim bStopatCtrlHrs As Boolean

                        gp_CheckControlHoursUnits(System.Web.HttpContext.Current.Session, drtwp("ProjectID").ToString() & "", drtwp("EmployeeID").ToString() & "", drtwp("ActivityID").ToString() & "", 0, sTotalHoursExpend, sHourstoStop, bStopatCtrlHrs, drtwp("TEID").ToString() & "", drtwp("TEDate").ToString() & "")

                        If bStopatCtrlHrs = True AndAlso sHourstoStop > 0 Then
                            If (sHourstoStop - (sTotalHoursExpend + dTEaHours)) < 0 Then 'that means hours're exceeded
                                Dim msg As String
                                Dim sStopAtCtrlHrs As String = gf_ExecuteQueryScalar("SELECT StopatCtrlHrs FROM Project WHERE ProjectID = '" & drtwp("ProjectID").ToString().Replace("'", "''") & "';", Session("CnGlobal"))

                                If sStopAtCtrlHrs = "-1" Then
                                    msg = "By recording this time you have exceeded the assigned " & sHourstoStop.ToString & " hours "
                                    msg = msg & "by " & sTotalHoursExpend + dTEaHours - sHourstoStop & " hours.\n\n"
                                    msg += "The settings for this " & Session("gs_Project_CusLabels_0") & " prevent you from recording time beyond the\n"
                                    msg += "assigned hours. Please contact your supervisor.\n"

                                    Alert.Show(CStr(msg), "", False, "", Me.Page.Title)
                                    Continue For
                                End If
                            End If
                        End If

                        '#############################################################################################################
                        'StrProjHrMemoRequired gets whether the memo is mandatory for the project
                        'SDP-5211  
                        '#############################################################################################################
                        StrProjHrMemoRequired = gf_ExecuteQueryScalar("select MAX(TEMemoRequired) from project where ProjectID='" & drtwp("ProjectID").ToString().Replace("'", "''") & "'", Session("CnGlobal"))

                        If Not (StrProjHrMemoRequired = "0") Then
                            If (drtwp("TEmemo") & "" = "") Then
                                Alert.Show("Memo is requried field, Incomplete Entry", "", False, "", Me.Page.Title)
                                Continue For
                            End If
                        End If

                        If fp_AllowBeyondSysTime(drtwp("TEDate")) = False Then
                            Continue For
                        End If

                        drtwp("QBLinkID") = DBNull.Value
                        'Move the timeentry transaction to a dataset that will be eventually used
                        drtwp("WUD") = 1
                        drtwp("Linked") = 0
                        drtwp("HasLinkedFiles") = 0
                        ' This pass also clears the vendor bill link, which the group path does
                        ' not.
                        drtwp("VendorBillID") = DBNull.Value

                        If Not ((Session("gi_TEAllow_RUD_ProjMgrOnly") = True) AndAlso (drtwp("EmployeeID") <> Session("gs_UserID").ToString()) AndAlso _
                            (dtProjectsofUser.Select("ProjectID='" & drtwp("ProjectID") & "'").Length = 0)) Then
                            fdt_PasteTC.Rows.Add(drtwp)

                            If (iCount > 0) Then
                                If Array.BinarySearch(aray, drtwp("ProjectID")) < 0 Then
                                    ReDim Preserve aray(iCount)
                                    aray(iCount) = drtwp("ProjectID")
                                    iCount = (iCount + 1)
                                End If
                            Else
                                ReDim Preserve aray(iCount)
                                aray(iCount) = drtwp("ProjectID")
                                iCount = (iCount + 1)
                            End If
                            iAddedVieCnt = CType((iAddedVieCnt + 1), Int16)
                            If Not fbCopyAsIs Then
                                If (cmbViewBy.SelectedIndex = 1 Or bPasteproj) And bEvaluateAllTEProjects Then
                                    Exit For
                                End If
                            End If

                            ' As in the group path, the check follows the Add, so the 31st queued
                            ' row ends the pass.
                            If iAddedVieCnt > 30 Then
                                Exit For
                            End If
                        End If
                    End If
                Next n
            End If

            ' Writes every queued row in one call; rows that failed a check were never added to
            ' the table. An error here goes to the outer Catch.
            fda_CopyPaste.Update(fdt_PasteTC)

            If sOKdtails.Trim() <> "" Then
                ' When at least one prevent-rule message was kept and no row was queued, it is
                ' replaced by a general message.
                If iAddedVieCnt < 1 Then
                    sOKdtails = "Cannot paste, because Prevent TE Rule is ON"
                End If
                Alert.Show(CStr(sOKdtails), "", False, "", Me.Page.Title)
            End If

            If fbConsultantInSlelectedTEPeriod = True Then
                Alert.Show("Time entries with date prior to the closing date were not copied.", "", False, "", Me.Page.Title)
            End If

            ' The counter only passes 30 when the cap stopped a loop, so this message appears only
            ' in that case.
            If iAddedVieCnt > 30 Then
                Alert.Show("Only 30 items can be pasted at a time,other entries were skipped.", "", False, "", Me.Page.Title)
            End If

            n = 0
            ' Clears any row styling on the current grid page.
            For n = 0 To gridTE.Items.Count() - 1
                gridTE.Items(n).CssClass = ""
            Next

            ' The refresh reads this order, so entries most recently updated come first, which
            ' includes the new copies stamped with the current time.
            Session("TCSV_OrderBy") = "ORDER BY TimeEntry.LastUpdated DESC,TimeEntry.CreatedOn ASC"
            fp_Refresh(gridTE.CurrentPageIndex)

            ' No grid row stays selected after the paste.
            gridTE.SelectedIndex = -1

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' Runs whether the paste finished or failed inside the Try, so the next paste needs
            ' fresh details and a refilled table.
            Session("pastespecial_okdetails") = Nothing
            fdt_PasteTC = Nothing
        End Try

    End Sub


#End Region

End Class
