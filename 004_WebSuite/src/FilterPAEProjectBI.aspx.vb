' Lets a user tick which active projects belong to their saved project filter, on a paged and
' sortable grid. Page_Load checks the session, computes project permissions into session values,
' counts and binds active projects (limited to the user's controlled projects when employee
' control applies), then ticks rows already in the saved filter. Paging first stores the current
' page's ticks in session under ProjFilter_ plus the page index and records that page in
' FilterPageList, so fp_LoadFilters can restore them when the page is revisited. Saving merges
' every stored page's IDs into the user's PROJ_FILTERS setting, and the return actions close or
' redirect the window depending on where the filter was opened from.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.SessionState
Imports System.Drawing
Imports WebSuiteFW
Imports WebSuite.mdlGProc
Imports WebSuite.mdlGDataAccess
Imports WebSuite.mdlWebUI
#End Region

Public Class FilterPaeProjectBI
    Inherits System.Web.UI.Page


#Region "Form Designer Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

#Region "event Handlers"
    ' <Summary>
    ' This event will fire when page is initialazing and generate required controls 
    ' </Summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' Required by the Web Form Designer
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Holds the rows last bound to gridProject; a page object is not kept across requests, so each
    ''' handler refills it.
    ''' </summary>
    Dim dt As New DataTable
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' When Session("ID") differs from the live session ID, including when it was never set,
        ' the timeout message is written and Response.End stops the request before any data work.
        If Session("ID") <> Session.SessionID Then 'this Is the put-in: while session variable Is not shared in process then we need to handle this manually
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Not Page.IsPostBack Then

            Me.Page.Title = Session("gs_Project_CusLabels_0") & " Filters"
            Me.Label1.Text = Session("gs_Project_CusLabels_0") & " Filters"

            ' Must run before the queries below: it sets giProject_SkipEmployeeControl, which
            ' decides whether they join on EmployeeControl.
            fp_GetProjectSecurity(Session("gs_UserID").ToString)

            Dim ll_Count As Integer
            'retreive record count 
            Dim ls_COUNTsql As String = "SELECT COUNT(*) FROM Project "


            ' The join keeps only projects listed for this user in EmployeeControl with
            ' ControlType 1, and applies only when employee control is not skipped, security is on
            ' and the user is not SUPERVISOR. Apostrophes in the user ID are doubled so it stays
            ' one SQL string literal, e.g. ab'c becomes 'ab''c'.
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ls_COUNTsql += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                ls_COUNTsql += "ON Project.ProjectID = EC.ControlID "
            End If
            ls_COUNTsql += "WHERE ProjectStatus = 'Active';"

            ' The count uses the same filter as the row query below, so VirtualItemCount matches
            ' the set of rows the grid pages through.
            ll_Count = CInt(gf_ExecuteQueryScalar(ls_COUNTsql, CType(Session("cnGlobal"), OleDbConnection), "Double"))
            gridProject.VirtualItemCount = ll_Count

            Dim ls_SQL As String = "SELECT ProjectID, ProjectName FROM Project "

            ' Same condition and join as the count query; the two must be kept in step.
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ls_SQL += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                ls_SQL += "ON Project.ProjectID = EC.ControlID "
            End If
            ls_SQL += "WHERE ProjectStatus = 'Active' ORDER BY ProjectID;"

            dt.BeginLoadData()
            dt = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, 0, 100, CInt(Session("MaximumRecords")), True)
            dt.EndLoadData()
            gridProject.DataSource = dt
            gridProject.DataBind()

            ' Clears the list of visited pages, so per-page ticks left in session from an earlier
            ' visit are not treated as current once the user pages; the call below reads the saved
            ' setting.
            Session("FilterPageList") = ""
            fp_LoadFilters()

        End If

        ' Runs on postbacks too, so the heading follows the current custom project label on every
        ' request.
        Me.Label1.Text = Session("gs_Project_CusLabels_0").ToString & " Filters"


    End Sub

    ''' <summary>
    ''' The link and the image button both end in fp_CloseFilterWindow.
    ''' </summary>
    Private Sub LinkReturn_Click(sender As Object, e As EventArgs) Handles LinkReturn.Click
        fp_CloseFilterWindow()
    End Sub
    Private Sub cmdReturn_Click(sender As Object, e As ImageClickEventArgs)
        fp_CloseFilterWindow()
    End Sub

#End Region


#Region "Private Functions"

    ''' <summary>
    ''' Chooses how to leave the page from session state: opened from Home, it clears
    ''' FilterCalledFrom and asks the browser to run LogoutNavigator(false); with a ReturnURL, it
    ''' redirects one folder up; otherwise it hands Control_ID to the opener through session, closes
    ''' the window and calls the opener's RefreshOpener. Any exception falls back to just closing
    ''' the window.
    ''' </summary>
    Private Sub fp_CloseFilterWindow()
        Try

            MaintainScrollPositionOnPostBack = False

            If Session("FilterCalledFrom") = "Home" Then
                Session("FilterCalledFrom") = ""

                Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPaeProjectBI), "1", "<script language=Javascript>  LogoutNavigator(false); </script>")


            ElseIf Session("ReturnURL") <> "" Then
                ' Passing False does not end the response, so the rest of the request still runs
                ' after the redirect is set.
                Response.Redirect("../" & Session("ReturnURL"), False)

            ElseIf Session("ReturnURL") = "" Then 'Filter calles from sub Pages
                ' A ReturnURL that was never set compares equal to an empty string under VB's
                ' late-bound string comparison, so it also lands in this branch.
                Session("FromFilterPage") = "True"
                ' A missing or empty Control_ID stores an empty string, so the opener never sees a
                ' stale ID from an earlier call.
                If (Request.QueryString("Control_ID") <> Nothing) And (Request.QueryString("Control_ID") <> "") Then
                    Session("Control_ID") = Request.QueryString("Control_ID")
                Else
                    Session("Control_ID") = ""
                End If

                ' The try/catch in the script still closes the window when there is no opener or
                ' it lacks RefreshOpener.
                Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPaeProjectBI), "Alert Message", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();}</script>")

            End If

        Catch ex As Exception

            Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPaeProjectBI), "2", "<script language=Javascript>window.close();</script>")

        End Try

    End Sub

    ''' <summary>
    ''' Ticks the checkbox of each grid row whose ProjectID (second cell) appears quoted in a filter
    ''' string such as 'P1','P7'. With IsSession True and PageNumber already in FilterPageList, the
    ''' string comes from that page's session entry; in every other case it comes from the user's
    ''' PROJ_FILTERS setting.
    ''' </summary>
    Private Sub fp_LoadFilters(Optional ByVal IsSession As Boolean = False, Optional ByVal PageNumber As String = "")

        Dim li_i, li_RecordCount As Integer
        Dim blnPageFound As Boolean = True
        'Find page here
        If IsSession = True Then
            If CStr(Session("FilterPageList")) <> "" Then   'If page is visited and then changed then add page 
                ' Wrapping both list and number in semicolons matches whole entries only: with the
                ' list "1;12", page 2 is not found even though "12" contains it.
                If (";" & CStr(Session("FilterPageList")) & ";").IndexOf(";" & PageNumber & ";") >= 0 Then
                    ' A page already visited sets blnPageFound to False, which selects the session
                    ' copy below.
                    blnPageFound = False
                Else
                    blnPageFound = True
                End If
            Else
                blnPageFound = True
            End If

        Else
            blnPageFound = True
        End If

        Dim ls_row_Text, ls_All_Projects As String
        Dim lc_Header As CheckBox
        Dim ls_Column As String = String.Empty

        li_RecordCount = Me.gridProject.Items.Count

        If (blnPageFound = True) Then
            ls_All_Projects = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
        Else
            ls_All_Projects = CStr(Session("ProjFilter_" & PageNumber))
        End If

        If ls_All_Projects <> "" Then
            For li_i = 0 To li_RecordCount - 1
                ' Appending "" turns a Nothing cell text into an empty string, and empty rows are
                ' skipped.
                ls_row_Text = Me.gridProject.Items(li_i).Cells(1).Text & ""
                If ls_row_Text <> "" Then
                    ' The quotes around the ID stop partial matches, e.g. P1 does not match inside
                    ' 'P12'.
                    If ls_All_Projects.IndexOf("'" & ls_row_Text & "'") >= 0 Then
                        ' The checkbox's unique ID is built from the row index plus two,
                        ' zero-padded to two digits: row 0 gives gridProject$ctl02$chkProj, row 7
                        ' ctl09, row 8 ctl10. fp_SaveFilters uses the same scheme.
                        If li_i < 8 Then
                            ls_Column = "0" & CStr(li_i + 2)
                            lc_Header = CType(FindControl("gridProject$ctl" & ls_Column & "$chkProj"), CheckBox)
                        Else
                            lc_Header = CType(FindControl("gridProject$ctl" & CStr(li_i + 2) & "$chkProj"), CheckBox)
                        End If

                        ' A row whose checkbox is not found under that name is left unchanged.
                        If Not lc_Header Is Nothing Then
                            lc_Header.Checked = True
                        End If
                    End If

                End If
            Next
        End If

    End Sub

    Private Sub lnkSaveProjFilters_Click(sender As Object, e As EventArgs) Handles lnkSaveProjFilters.Click
        fp_SaveFilters()
    End Sub
    Private Sub cmdSaveProjFilters_Click(sender As Object, e As ImageClickEventArgs)
        fp_SaveFilters()
    End Sub

    ''' <summary>
    ''' Builds a filter string from the ticked rows of the current grid page, stores it in session
    ''' as ProjFilter_ plus the page and adds the page to FilterPageList. With IsSession True it
    ''' stops there; otherwise it joins every listed page's string with commas and writes the result
    ''' to the user's PROJ_FILTERS setting. Label2 and showStatus report success or failure either
    ''' way.
    ''' </summary>
    Private Sub fp_SaveFilters(Optional ByVal IsSession As Boolean = False, Optional ByVal PageNumber As String = "")

        Dim li_i, li_RecordCount As Integer
        Dim ls_row_Text, ls_SaveString As String
        Dim lc_Checkbox As CheckBox
        Dim li_j As Short
        Dim ls_MaxPage As String
        Dim lia_PageList() As String


        Try

            ls_SaveString = String.Empty
            ls_row_Text = String.Empty

            li_RecordCount = Me.gridProject.Items.Count
            For li_i = 0 To li_RecordCount - 1
                If li_i < 8 Then
                    ls_row_Text = "0" & CStr(li_i + 2)
                    lc_Checkbox = CType(FindControl("gridProject$ctl" & ls_row_Text & "$chkProj"), CheckBox)
                Else
                    lc_Checkbox = CType(FindControl("gridProject$ctl" & CStr(li_i + 2) & "$chkProj"), CheckBox)
                End If

                If Not lc_Checkbox Is Nothing Then
                    If lc_Checkbox.Checked Then 'If Checkbox is checked then save Value of Project ID
                        ' Each ticked ID is quoted and followed by a comma, e.g. 'P1','P3', and
                        ' the last comma is trimmed below, giving the format fp_LoadFilters
                        ' searches.
                        ls_SaveString += "'" & Me.gridProject.Items(li_i).Cells(1).Text & "',"
                    End If
                End If
            Next

            If ls_SaveString <> "" Then
                ls_SaveString = ls_SaveString.TrimEnd(",")

            End If

            'If Page number is empty then use CurrentPageIndex.
            If PageNumber = "" Then PageNumber = CStr(Me.gridProject.CurrentPageIndex)

            ' Overwrites any earlier entry for this page, so unticking a row on a revisited page
            ' drops it from the merged filter.
            Session("ProjFilter_" & PageNumber) = ls_SaveString

            'For check pageNumber is already exists or not. 
            If CStr(Session("FilterPageList")) <> "" Then

                ' Adds the page only once; the first entry has no leading semicolon, so pages 0
                ' then 3 give "0;3".
                If (";" & CStr(Session("FilterPageList")) & ";").IndexOf(";" & PageNumber & ";") >= 0 Then
                Else
                    Session("FilterPageList") += ";" & PageNumber
                End If
            Else
                ' Adding to an empty or unset list stores just the number.
                Session("FilterPageList") += PageNumber
            End If

            ' Paging passes IsSession True: it only needs the session copy, and the setting is
            ' written when the user saves.
            If IsSession = True Then
                'This is here before next line to execute 
            Else

                ls_MaxPage = String.Empty

                ' Each visited page's string is appended with a trailing comma and the final
                ' commas trimmed, e.g. pages 0 and 3 holding 'P1' and 'P5','P6' give
                ' 'P1','P5','P6'.
                lia_PageList = Split(CStr(Session("FilterPageList")), ";")


                For li_j = 0 To UBound(lia_PageList)

                    If (ls_MaxPage IsNot Nothing) Then
                        ' Pages in the list with no session entry add nothing.
                        If (Session("ProjFilter_" & lia_PageList(li_j)) IsNot Nothing) Then
                            ls_MaxPage += Session("ProjFilter_" & lia_PageList(li_j)) & ","
                        End If
                    Else
                        If (Session("ProjFilter_" & lia_PageList(li_j)) IsNot Nothing) Then
                            ls_MaxPage += Session("ProjFilter_" & lia_PageList(li_j))
                        End If

                    End If
                Next

                ls_MaxPage = ls_MaxPage.TrimEnd(",")

                ' The user ID is upper-cased, matching how fp_LoadFilters reads the same setting.
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", ls_MaxPage, True, CStr(Session("gs_UserID").ToUpper))

            End If

            Me.Label2.Visible = True
            Me.Label2.ForeColor = Color.FromArgb(0, 0, 0, 255 - (New Random(Me.GetHashCode()).Next() Mod 10) * 10)
            Me.Label2.Text = " Changes Applied Successfully"
            Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPaeProjectBI), "Alert Message", "<script language=Javascript> window.status= 'Changes Applied Successfully.'; </script>")

        Catch ex As Exception
            Me.Label2.Visible = True
            Me.Label2.Text = " Error Saving Data!"
            Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPaeProjectBI), "Alert Message", "<script language=Javascript> window.status= 'Error Saving Data!'; </script>")

        End Try
        ' Set after the Try so it carries whichever message Label2 ended with.
        Session("showStatus") = "Project Filters:- " & Me.Label2.Text

    End Sub

    ''' <summary>
    ''' Order matters: the ticks are saved while CurrentPageIndex still names the old page, then the
    ''' index changes, the new page's rows are bound, and fp_LoadFilters restores that page's ticks
    ''' from session if it was visited before, or from the saved setting if not.
    ''' </summary>
    Private Sub gridProject_PageIndexChanged(source As Object, e As DataGridPageChangedEventArgs) Handles gridProject.PageIndexChanged

        'save filters before page change on View button clicked.
        fp_SaveFilters(True, CStr(gridProject.CurrentPageIndex))

        gridProject.CurrentPageIndex = e.NewPageIndex

        Dim ls_SQL As String = "SELECT ProjectID, ProjectName FROM Project "
        ' Relies on the session flag set by fp_GetProjectSecurity during the first load.
        If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ls_SQL += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
            ls_SQL += "ON Project.ProjectID = EC.ControlID "
        End If
        ls_SQL += "WHERE ProjectStatus = 'Active' ORDER BY ProjectID;"
        dt = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, CShort(e.NewPageIndex), 100, CInt(Session("MaximumRecords")), False)
        mdlWebUI.gp_BindGrid(gridProject, dt)

        ' Clears any selection carried over from the previous page.
        gridProject.SelectedIndex = -1

        fp_LoadFilters(True, CStr(gridProject.CurrentPageIndex))

    End Sub
    ''' <summary>
    ''' Sort datagrid
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridProject_SortCommand(source As Object, e As DataGridSortCommandEventArgs) Handles gridProject.SortCommand
        Dim ls_sort As String
        ' Only ProjectID, ProjectName or a grid column's own sort expression get through, because
        ' the expression is concatenated into the ORDER BY clause.
        If Not fp_IsGridSortExpression(e.SortExpression) Then
            Exit Sub
        End If
        ' Clicking the same column again flips its order; a new column always starts ascending.
        ' Field and order live in session so the toggle survives postbacks.
        If Session("fs_LastSortField") = e.SortExpression.ToString() Then
            If Session("fs_LastSortOrder") = "ASC" Then
                ls_sort = e.SortExpression.ToString & " DESC"
                Session("fs_LastSortOrder") = "DESC"
            Else
                ls_sort = e.SortExpression.ToString & " ASC"
                Session("fs_LastSortOrder") = "ASC"
            End If
        Else
            ls_sort = e.SortExpression.ToString & " ASC"
            Session("fs_LastSortOrder") = "ASC"
        End If

        Session("fs_LastSortField") = e.SortExpression.ToString()

        Dim ldt As New DataTable

        Dim ls_SQL As String = "SELECT ProjectID, ProjectName FROM Project "
        If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ls_SQL += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
            ls_SQL += "ON Project.ProjectID = EC.ControlID "
        End If
        ls_SQL += "WHERE ProjectStatus = 'Active' ORDER BY " & ls_sort & ";"

        ldt = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, 0, 10, CInt(Session("MaximumRecords")), True)
        gridProject.DataSource = ldt
        gridProject.DataBind()

        ' Ticks on the re-sorted first page come from the saved setting, and the visited-page list
        ' is then cleared, so later paging does not reuse per-page entries taken under the old
        ' order.
        fp_LoadFilters()
        Session("FilterPageList") = ""

    End Sub


    ''' <summary>
    ''' ProjectID and ProjectName are accepted in any letter case; other values must match a
    ''' column's SortExpression exactly, case included. Null or empty is rejected.
    ''' </summary>
    Private Function fp_IsGridSortExpression(ByVal as_Expression As String) As Boolean
        If String.IsNullOrEmpty(as_Expression) Then Return False
        If String.Equals(as_Expression, "ProjectID", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(as_Expression, "ProjectName", StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If
        For Each lc_Column As DataGridColumn In gridProject.Columns
            If Not String.IsNullOrEmpty(lc_Column.SortExpression) AndAlso String.Equals(lc_Column.SortExpression, as_Expression, StringComparison.Ordinal) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub gridProject_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridProject.ItemDataBound
        Select Case e.Item.ItemType
            Case ListItemType.Header
                If Not e.Item.FindControl("chkHeader") Is Nothing Then 'Ascertain presence of checkboxes.(Header Checkbox)
                    ' Wires the header checkbox to the client function selectAllChk, passing its
                    ' client ID, the row checkbox ID, the grid ID and 2.
                    CType(e.Item.FindControl("chkHeader"), CheckBox).Attributes.Add("onclick", "javascript: selectAllChk('" & CType(e.Item.FindControl("chkHeader"), CheckBox).ClientID & "','chkProj','gridProject',2);")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Sets every project permission to allowed, then, for users other than SUPERVISOR with
    ''' security on, turns off each one whose token for security area 16 is 0. A failure is passed
    ''' on while security is on; otherwise it leaves the values as they stand.
    ''' </summary>
    Private Sub fp_GetProjectSecurity(ByVal UID As String)
        Dim li_i As Short
        Dim ls_TokenIn As String
        ' Sixteen token slots, each preset to 1 (allowed); positions the security string does not
        ' supply keep that value.
        Dim lbt_TokenVal() As Byte = New Byte(15) {}
        Dim li_TokenCount As Short

        li_TokenCount = 0

        'initialize array
        For li_i = 0 To lbt_TokenVal.Length - 1
            lbt_TokenVal(CInt(li_i)) = CType("1", Byte)
        Next li_i

        'Set Defaults (1-able to use, 2-update, 3-delete,  4-Add new)
        Session("AllowToUse_Proj") = True
        Session("AllowUpdate_Proj") = True
        Session("AllowDelete_Proj") = True
        Session("AllowAddNew_Proj") = True
        Session("AllowReadUpdateDeleteAll_Proj") = True

        'group security
        Session("AllowGroupToUse_Proj") = True
        Session("AllowGroupUpdate_Proj") = True
        Session("AllowGroupDelete_Proj") = True

        'Tab security
        Session("AccessToAccTab_Proj") = True  'Account tab
        Session("AllowSetBillingInfo_Proj") = True   'Account tab
        Session("AccessToDetailTab_Proj") = True 'Detail tab


        'Detail 
        Session("Show_Proj_History") = True

        ' Defaults to skipping employee control, so the project queries stay unfiltered unless
        ' token 14 below turns it off.
        Session("giProject_SkipEmployeeControl") = True

        Try


            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then

                ls_TokenIn = mdlGProc.gf_GetSecuritySettings(16, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)

                ' Empty entries between bars become 1. Replace does not match overlapping text, so
                ' "|||" becomes "|1||" after one pass and "|1|1|" after the second; the repeats
                ' fill such runs.
                ls_TokenIn = ls_TokenIn.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' A leading bar is taken as wrapping the whole string, so the first and last
                ' characters are dropped, e.g. "|1|0|1|" becomes "1|0|1".
                If Left(ls_TokenIn, 1) = "|" Then
                    ls_TokenIn = Mid(ls_TokenIn, 2, ls_TokenIn.Length - 2)
                End If
                ' Reads every second character, as one-digit tokens separated by single bars:
                ' "1|0|1" puts 1, 0 and 1 into slots 0 to 2.
                For li_i = 0 To Len(Trim(ls_TokenIn)) - 1 Step 2

                    ' A character that is not a digit fails conversion and leaves the slot at 1;
                    ' past the sixteenth token both assignments fail and are swallowed, so extra
                    ' tokens are ignored.
                    Try
                        lbt_TokenVal(li_TokenCount) = CType("1", Byte)
                    Catch 'any error make this field write able
                    End Try

                    Try
                        lbt_TokenVal(li_TokenCount) = CType(ls_TokenIn.Substring(li_i, 1), Byte)
                    Catch
                    End Try
                    li_TokenCount += 1
                Next li_i

                'Set session variable for the page
                If lbt_TokenVal(0) = 0 Then Session("AllowToUse_Proj") = False
                ' Only a token of 0 revokes; any other digit leaves the permission allowed.
                If lbt_TokenVal(1) = 0 Then Session("AllowUpdate_Proj") = False
                If lbt_TokenVal(2) = 0 Then Session("AllowDelete_Proj") = False
                If lbt_TokenVal(3) = 0 Then Session("AllowAddNew_Proj") = False
                If lbt_TokenVal(4) = 0 Then Session("AllowReadUpdateDeleteAll_Proj") = False

                'group
                If lbt_TokenVal(5) = 0 Then Session("AllowGroupToUse_Proj") = False
                If lbt_TokenVal(6) = 0 Then Session("AllowGroupUpdate_Proj") = False
                If lbt_TokenVal(7) = 0 Then Session("AllowGroupDelete_Proj") = False

                'Tab security
                If lbt_TokenVal(9) = 0 Then Session("AccessToAccTab_Proj") = False    'Account tab
                If lbt_TokenVal(10) = 0 Then Session("AllowSetBillingInfo_Proj") = False   'Account tab
                If lbt_TokenVal(11) = 0 Then Session("AccessToDetailTab_Proj") = False  'Detail tab
                'detail 


                If lbt_TokenVal(13) = 0 Then Session("Show_Proj_History") = False
                ' Controls the Project Control Types
                If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                    ' These two flavors always skip employee control whatever token 14 holds; for
                    ' others, a non-zero token 14 skips it and 0 turns on the EmployeeControl
                    ' join.
                    Session("giProject_SkipEmployeeControl") = True
                Else
                    Session("giProject_SkipEmployeeControl") = CBool(lbt_TokenVal(14))
                End If
            End If

        Catch ex As Exception
            If Session("gb_SecurityOn") = True Then Throw
        End Try

    End Sub
#End Region


End Class
