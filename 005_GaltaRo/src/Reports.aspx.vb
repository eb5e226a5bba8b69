Imports System.Web
Imports System.Web.UI.WebControls
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine


Partial Public Class MoreReports
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Code-behind for a report-selection page: it works out which .rpt file the user picked,
    ''' builds a record filter from the page's checkbox-enabled filter rows, and passes both to the
    ''' shared print routine. The date dropdown handlers prefill the from/to boxes and toggle the
    ''' matching checkbox. fp_Print drives each request: it loads gs_ReportDir from the session,
    ''' calls fp_CheckSelectedTreeview to choose the folder, then ff_FilterStringNET, and then
    ''' merges the free-text query. After that it trims the session filter DataSet to selected rows,
    ''' applies the big-data filter requirement, and prints, previews or emails. The session values
    ''' Mode, gs_CustomReportsPath, ReportsPath, cnGlobal and ds_Filters are read across these
    ''' steps.
    ''' </summary>
    Protected WithEvents txtFind As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Although it is a TextBox, this holds the selected report name or path; fp_Print refuses to
    ''' run unless its text contains ".rpt" in any letter case.
    ''' </summary>
    Protected WithEvents lblReportName As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Main report tree; under the HOST mode, a node whose parent value is "Custom Reports" or
    ''' "Custom" resolves to the session's custom-reports folder instead of gs_ReportDir.
    ''' </summary>
    Protected WithEvents tv As System.Web.UI.WebControls.TreeView
    ''' <summary>
    ''' Memorized-report tree; the text before the first backslash in a node's value is used as a
    ''' QueryID to ask the database whether the report is a system report.
    ''' </summary>
    Protected WithEvents tvMemorized As System.Web.UI.WebControls.TreeView
    ''' <summary>
    ''' Favorites tree; only a parent value of exactly "Custom Reports" selects the custom folder
    ''' here, unlike the main tree, which also accepts "Custom".
    ''' </summary>
    Protected WithEvents tvFavorites As System.Web.UI.WebControls.TreeView
    ''' <summary>
    ''' Enables the first date filter; ff_FilterStringNET includes filter 1 only while this is
    ''' checked, and cmbDate1 sets or clears it.
    ''' </summary>
    Protected WithEvents chk1 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtDateFrom1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDateTo1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmbDate1 As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Enables the second date filter, kept in step with cmbDate2 the same way chk1 follows
    ''' cmbDate1.
    ''' </summary>
    Protected WithEvents chk2 As System.Web.UI.WebControls.CheckBox

    ''' <summary>
    ''' One handler serves all four field dropdowns; the sender tells fp_FillCombos which dropdown
    ''' changed, and an empty SelectedValue skips the refill.
    ''' </summary>
    Protected Sub cmbField3_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbField3.SelectedIndexChanged, cmbField4.SelectedIndexChanged, cmbField5.SelectedIndexChanged, cmbField6.SelectedIndexChanged
        If CType(sender, DropDownList).SelectedValue IsNot Nothing Then
            fp_FillCombos(CType(sender, DropDownList))
        End If
    End Sub

    ''' <summary>
    ''' On Error Resume Next means a failure in gp_selStaticDate or in a date-to-text conversion is
    ''' skipped silently, leaving whatever the boxes already held.
    ''' </summary>
    Protected Sub cmbDate1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDate1.SelectedIndexChanged
        On Error Resume Next

        Dim ld_dateTo As Date
        Dim ld_DateFrom As Date

        ' gp_selStaticDate fills both dates through its ByRef arguments from the dropdown's text;
        ' the Date values are then turned into text implicitly using the current culture.
        gp_selStaticDate(cmbDate1.Text, ld_dateTo, ld_DateFrom)

        txtDateFrom1.Text = ld_DateFrom
        txtDateTo1.Text = ld_dateTo
        txtDateFrom1.Enabled = True
        txtDateTo1.Enabled = True
        ' "As Of" keeps only the end date editable, because the range is open at the start.
        If cmbDate1.Text = "As Of" Then
            txtDateFrom1.Enabled = False
        End If

        ' "All Dates" turns the date filter off entirely by unchecking chk1 and locking both
        ' boxes; any other choice turns it on, so picking a period is enough to apply it.
        If cmbDate1.Text = "All Dates" Then
            chk1.Checked = False
            txtDateFrom1.Enabled = False
            txtDateTo1.Enabled = False

        Else
            chk1.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' Same behaviour as cmbDate1_SelectedIndexChanged, but driving txtDateFrom2, txtDateTo2 and
    ''' chk2.
    ''' </summary>
    Protected Sub cmbDate2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDate2.SelectedIndexChanged
        On Error Resume Next
        Dim ld_dateTo As Date
        Dim ld_DateFrom As Date

        gp_selStaticDate(cmbDate2.Text, ld_dateTo, ld_DateFrom)

        txtDateFrom2.Text = ld_DateFrom
        txtDateTo2.Text = ld_dateTo
        txtDateFrom2.Enabled = True
        txtDateTo2.Enabled = True
        If cmbDate2.Text = "As Of" Then
            txtDateFrom2.Enabled = False
        End If

        If cmbDate2.Text = "All Dates" Then
            chk2.Checked = False
            txtDateFrom2.Enabled = False
            txtDateTo2.Enabled = False

        Else
            chk2.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Sets ls_ReportFile to either Session("gs_CustomReportsPath") or gs_ReportDir followed by
    ''' ls_ReportName, based on pSender. gs_ReportDir must already be loaded, which fp_Print does
    ''' first. When no branch assigns it, ls_ReportFile keeps the value the caller passed in.
    ''' </summary>
    Private Sub fp_CheckSelectedTreeview(ByRef ls_ReportName As String, ByRef ls_ReportFile As String, Optional ByVal pSender As String = "")
        Dim lstrAccessReports As String
        Dim larrMemorizedReports() As String
        Dim larrReportNameForQuery() As String
        Dim lstrFindReports As String
        Select Case pSender

            Case "tv"
                If Not tv.SelectedNode Is Nothing Then
                    ' A node at the root has no Parent, so reading Parent.Value assumes the
                    ' selected node is a child node.
                    If tv.SelectedNode.Parent.Value = "Custom Reports" OrElse tv.SelectedNode.Parent.Value = "Custom" Then
                        If Session("Mode") = "HOST" Then
                            If tv.SelectedNode.Parent.Value = "Custom Reports" OrElse tv.SelectedNode.Parent.Value = "Custom" Then
                                ' Only HOST mode uses the custom-reports path; other modes fall
                                ' back to gs_ReportDir even for custom nodes.
                                ls_ReportFile = Session("gs_CustomReportsPath") & ls_ReportName
                            End If
                        Else
                            ls_ReportFile = gs_ReportDir & ls_ReportName
                        End If
                    Else
                        ls_ReportFile = gs_ReportDir & ls_ReportName
                    End If
                End If
            Case "tvMemorized"
                If Not tvMemorized.SelectedNode Is Nothing Then
                    ' A memorized node value such as "42\Sales.rpt" splits so that element 0,
                    ' "42", is the QueryID looked up below.
                    larrMemorizedReports = tvMemorized.SelectedNode.Value.Split("\")
                    ' Reads the isSystemReport flag of the report linked to that query; single
                    ' quotes in the id are doubled so they stay inside the SQL string literal.
                    lstrAccessReports = gf_ExecuteQueryScalar("SELECT " & _
                                                                            " isSystemReport " & _
                                                                    " FROM " & _
                                                                            " ReportList INNER JOIN Query ON ReportList.ReportID = Query.ReportID" & _
                                                                    " WHERE " & _
                                                                            " QUERY.QueryID='" & Replace(larrMemorizedReports(0), "'", "''") & "'", Session("cnGlobal"))
                    ' Only a returned "0" (not a system report) under HOST mode selects the custom
                    ' folder; any other value, including no match, uses gs_ReportDir.
                    If Session("Mode") = "HOST" AndAlso lstrAccessReports = "0" Then
                        ls_ReportFile = Session("gs_CustomReportsPath") & ls_ReportName
                    Else
                        ls_ReportFile = gs_ReportDir & ls_ReportName
                    End If
                End If
            Case "tvFavorites"
                If Not tvFavorites.SelectedNode Is Nothing Then
                    If Session("Mode") = "HOST" AndAlso tvFavorites.SelectedNode.Parent.Value = "Custom Reports" Then

                        ls_ReportFile = Session("gs_CustomReportsPath") & ls_ReportName
                    Else
                        ls_ReportFile = gs_ReportDir & ls_ReportName
                    End If
                End If
            Case "txtFind"
                lstrFindReports = ""
                ' The file name used in the lookup is picked by position. For example, "a\b\c.rpt"
                ' has 3 parts and uses part 2, "c.rpt", while "a\b\c\d.rpt" has 4 and uses part 3,
                ' "d.rpt". A name with fewer than three parts makes the index lookup throw.
                larrReportNameForQuery = ls_ReportName.Split("\")
                If larrReportNameForQuery.Length > 3 Then
                    lstrFindReports = larrReportNameForQuery(3)
                Else
                    lstrFindReports = larrReportNameForQuery(2)
                End If
                ' Same isSystemReport test as for memorized reports, but matched on ReportFileName
                ' instead of a QueryID.
                lstrAccessReports = gf_ExecuteQueryScalar("SELECT " & _
                                                                        " isSystemReport " & _
                                                                " FROM " & _
                                                                        " ReportList " & _
                                                                " WHERE " & _
                                                                        " ReportFileName='" & Replace(lstrFindReports, "'", "''") & "'", Session("cnGlobal"))
                If Session("Mode") = "HOST" AndAlso lstrAccessReports = "0" Then

                    ls_ReportFile = Session("gs_CustomReportsPath") & ls_ReportName
                Else
                    ls_ReportFile = gs_ReportDir & ls_ReportName

                End If

            ' Runs every source check in turn, and each match overwrites ls_ReportFile. The
            ' effective priority is therefore a non-empty txtFind, then favorites, then memorized,
            ' then the main tree.
            Case "ViewReports"
                If Not tv.SelectedNode Is Nothing Then
                    If tv.SelectedNode.Parent.Value = "Custom Reports" OrElse tv.SelectedNode.Parent.Value = "Custom" Then
                        If Session("Mode") = "HOST" Then
                            If tv.SelectedNode.Parent.Value = "Custom Reports" OrElse tv.SelectedNode.Parent.Value = "Custom" Then
                                ls_ReportFile = Session("gs_CustomReportsPath") & ls_ReportName
                            End If
                        Else
                            ls_ReportFile = gs_ReportDir & ls_ReportName
                        End If
                    Else
                        ls_ReportFile = gs_ReportDir & ls_ReportName
                    End If
                End If
                If Not tvMemorized.SelectedNode Is Nothing Then
                    larrMemorizedReports = tvMemorized.SelectedNode.Value.Split("\")
                    lstrAccessReports = gf_ExecuteQueryScalar("SELECT " & _
                                                                            " isSystemReport " & _
                                                                    " FROM " & _
                                                                            " ReportList INNER JOIN Query ON ReportList.ReportID = Query.ReportID" & _
                                                                    " WHERE " & _
                                                                            " QUERY.QueryID='" & Replace(larrMemorizedReports(0), "'", "''") & "'", Session("cnGlobal"))
                    If Session("Mode") = "HOST" AndAlso lstrAccessReports = "0" Then
                        ls_ReportFile = Session("gs_CustomReportsPath") & ls_ReportName
                    Else
                        ls_ReportFile = gs_ReportDir & ls_ReportName
                    End If
                End If
                If Not tvFavorites.SelectedNode Is Nothing Then
                    If Session("Mode") = "HOST" AndAlso tvFavorites.SelectedNode.Parent.Value = "Custom Reports" Then

                        ls_ReportFile = Session("gs_CustomReportsPath") & ls_ReportName
                    Else
                        ls_ReportFile = gs_ReportDir & ls_ReportName
                    End If
                End If
                ' Unlike the "txtFind" case, this branch runs only when the find box has text, so
                ' a stale selection in a tree can still be overridden by a search.
                If txtFind.Text <> "" Then
                    lstrFindReports = ""
                    larrReportNameForQuery = ls_ReportName.Split("\")
                    If larrReportNameForQuery.Length > 3 Then
                        lstrFindReports = larrReportNameForQuery(3)
                    Else
                        lstrFindReports = larrReportNameForQuery(2)
                    End If
                    lstrAccessReports = gf_ExecuteQueryScalar("SELECT " & _
                                                                            " isSystemReport " & _
                                                                    " FROM " & _
                                                                            " ReportList " & _
                                                                    " WHERE " & _
                                                                            " ReportFileName='" & Replace(lstrFindReports, "'", "''") & "'", Session("cnGlobal"))
                    If Session("Mode") = "HOST" AndAlso lstrAccessReports = "0" Then

                        ls_ReportFile = Session("gs_CustomReportsPath") & ls_ReportName
                    Else
                        ls_ReportFile = gs_ReportDir & ls_ReportName

                    End If
                End If
            ' Any other sender, including the default empty string, always uses the standard
            ' report directory.
            Case Else
                ls_ReportFile = gs_ReportDir & ls_ReportName
        End Select

    End Sub

    ''' <summary>
    ''' PRorPV chooses the output mode. A value containing "EMAIL" (case-sensitive) sends no viewer
    ''' to the page. "PVLEGACY" (any case) opens the legacy viewer window. Anything else opens the
    ''' result as a PDF.
    ''' </summary>
    Private Sub fp_Print(ByRef PRorPV As String)
        Dim lin As Boolean
        Dim lstrFilterString As String
        Dim ls_ReportName As String
        Dim ls_ReportFile As String
        Dim ls_Criteria As String
        Dim lstrUsrID2 As String
        Dim larrEffected() As String
        Dim lbTheDefaultValues As Boolean
        Dim larrDisabled() As String

        lin = True
        lstrFilterString = ""
        ls_ReportName = ""
        ls_ReportFile = ""
        Dim msgToReturn As String = ""

        ' Stops with a client-side modal alert when no .rpt name is present; the script is
        ' registered rather than run, so it appears when the page renders.
        If lblReportName.Text.ToUpper.IndexOf(".RPT") < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please select a report before previewing it.'); </script>")
            Exit Sub
        End If
        ' This must come before fp_CheckSelectedTreeview, which builds paths from gs_ReportDir.
        gs_ReportDir = Session("ReportsPath")
        lbTheDefaultValues = False
        ls_ReportName = Trim(lblReportName.Text) & ""
        If ls_ReportName = "" Then
            Exit Sub
        End If
        ' "ViewReports" makes the resolver look at every tree and the find box rather than just
        ' one source.
        Call fp_CheckSelectedTreeview(ls_ReportName, ls_ReportFile, "ViewReports")

        ' chkAppend is passed on to gp_PrintReportNET as the default-values flag.
        If chkAppend.Checked = True Then
            lbTheDefaultValues = True
        End If

        lstrFilterString = ff_FilterStringNET(ls_ReportFile)

        ' Free-text criteria typed by the user are added to the generated filter, in parentheses
        ' so that their own operators stay grouped.
        ls_Criteria = Trim(txtQuery.Text) & ""

        If ls_Criteria <> "" Then
            If Len(Trim(lstrFilterString)) > 0 Then

                ' lin is True, so the Case lin branch matches a checked OptQSa and joins with AND,
                ' while unchecked joins with OR. For example, "{A}=1" with the criteria "{B}=2"
                ' and OptQSa unchecked gives "{A}=1 or ({B}=2)".
                Select Case OptQSa.Checked
                    Case False
                        lstrFilterString = lstrFilterString & " or (" & ls_Criteria & ")"
                    Case lin
                        lstrFilterString = lstrFilterString & " AND (" & ls_Criteria & ")"
                End Select
            Else
                lstrFilterString = "(" & ls_Criteria & ")"
            End If
        End If

        ' The two arrays hold one empty element each and are passed to gp_PrintReportNET
        ' unchanged.
        ReDim larrEffected(0)
        ReDim larrDisabled(0)

        lstrUsrID2 = ""
        ' This cleaned name is used later to locate the exported file when it is opened as a PDF.
        lstrUsrID2 = gf_CleanReportFilePathName(ls_ReportName)

        Dim pv As String = "Report_View.aspx"
        Dim msg As String
        Dim ds As DataSet = Nothing
        Dim dtblackListedReports As DataTable = Nothing
        Dim rowBl() As DataRow

        ' The session filter DataSet is copied, so the trimming below changes only what goes to
        ' the report and leaves the user's stored selections intact.
        If Not Session("ds_Filters") Is Nothing Then
            ds = CType(Session("ds_Filters"), DataSet).Copy()
            If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1") Is Nothing Then
                ' Each _SelectItem table is replaced by a new table of the same name holding only
                ' rows with Sel <> 0. The old table is removed first because a DataSet cannot hold
                ' two tables with one name.
                Dim dvd1 As DataView = ds.Tables("_SelectItem1").DefaultView
                dvd1.RowFilter = "Sel <> 0"
                ds.Tables.Remove("_SelectItem1")
                ds.Tables.Add(dvd1.ToTable("_SelectItem1"))
            End If
            If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2") Is Nothing Then
                Dim dvd2 As DataView = ds.Tables("_SelectItem2").DefaultView
                dvd2.RowFilter = "Sel <> 0"
                ds.Tables.Remove("_SelectItem2")
                ds.Tables.Add(dvd2.ToTable("_SelectItem2"))
            End If
            If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3") Is Nothing Then
                Dim dvd1 As DataView = ds.Tables("_SelectItem3").DefaultView
                dvd1.RowFilter = "Sel <> 0"
                ds.Tables.Remove("_SelectItem3")
                ds.Tables.Add(dvd1.ToTable("_SelectItem3"))
            End If
            If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4") Is Nothing Then
                Dim dvd4 As DataView = ds.Tables("_SelectItem4").DefaultView
                dvd4.RowFilter = "Sel <> 0"
                ds.Tables.Remove("_SelectItem4")
                ds.Tables.Add(dvd4.ToTable("_SelectItem4"))
            End If
            ' When _SelectItem10 is present, _SelectItem5 is dropped from the copy, so only one of
            ' the pair reaches the report; _SelectItem11 does the same with _SelectItem6.
            If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem10") Is Nothing Then
                Dim dvd1 As DataView = ds.Tables("_SelectItem10").DefaultView
                dvd1.RowFilter = "Sel <> 0"
                ds.Tables.Remove("_SelectItem10")
                ds.Tables.Add(dvd1.ToTable("_SelectItem10"))
                If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5") Is Nothing Then
                    ds.Tables.Remove("_SelectItem5")
                End If
            End If

            If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem11") Is Nothing Then
                Dim dvd2 As DataView = ds.Tables("_SelectItem11").DefaultView
                dvd2.RowFilter = "Sel <> 0"
                ds.Tables.Remove("_SelectItem11")
                ds.Tables.Add(dvd2.ToTable("_SelectItem11"))
                If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6") Is Nothing Then
                    ds.Tables.Remove("_SelectItem6")
                End If
            End If

        End If

        ' In HOST big-data mode, reports on the block list must be given a filter. Only the file
        ' name after the last backslash is looked up; for example, "C:\R\Sales.rpt" is checked as
        ' "Sales.rpt", and a path without a backslash is checked whole because LastIndexOf returns
        ' -1.
        If Session("Mode") = "HOST" AndAlso Session("BigData") = True Then
            rowBl = StandardReportsBlackList.dtblackListedReports.Select("ReportName='" & Replace(ls_ReportFile.Substring(ls_ReportFile.LastIndexOf("\", StringComparison.InvariantCultureIgnoreCase) + 1), "'", "''") & "'")
            If rowBl.Length > 0 Then
                ' The requirement applies when both the session flag and that report's column
                ' value of -1 are set; only the first matching row is read. Typed criteria count
                ' as a filter, but the DataSet selections do not.
                If Session("BigDataTE") = True AndAlso rowBl(0)("BigDataTE") = -1 Then
                    If lstrFilterString = "" Then
                        Alert.Show("This report requires the user to provide one or more filters. Please provide one and try again.", "alert", False, "MID", "Alert Panel")
                        Exit Sub
                    End If
                End If
                If Session("BigDataTransaction") = True AndAlso rowBl(0)("BigDataTransaction") = -1 Then
                    If lstrFilterString = "" Then
                        Alert.Show("This report requires the user to provide one or more filters. Please provide one and try again.", "alert", False, "MID", "Alert Panel")
                        Exit Sub
                    End If
                End If
            End If
        End If
        ' The empty strings, zero, False values and Nothing are passed as they stand; ds may be
        ' Nothing when the session holds no filters.
        msg = gp_PrintReportNET(PRorPV,
                                  ls_ReportFile,
                                 lstrFilterString,
                                 0,
                                 larrEffected,
                                 larrDisabled,
                                 "",
                                 lbTheDefaultValues,
                                 "",
                                 False,
                                 ds,
                                 "",
                                 False,
                                 False,
                                 "",
                                 Nothing,
                                 "",
                                ViewState("fsSyncSoftware"))
        msgToReturn = msg
        ' An empty result means success. The text "False" is silently ignored, and any other
        ' message is shown after JavaScript encoding so that quotes cannot break the alert script.
        If msgToReturn <> "" Then
            If msgToReturn <> "False" Then
                Alert.Show(HttpUtility.JavaScriptStringEncode(msgToReturn), "alert", False, "MID", "Alert Panel")
            End If
        Else

            If PRorPV.Contains("EMAIL") = False AndAlso PRorPV.ToUpper() <> "PVLEGACY" Then
                ' The flag is reset to "False" just before the PDF is opened.
                Session("FileExportComplete") = "False"
                Call gf_OpenReportInvoiceAsPDF(lstrUsrID2, Page, "", ViewState("ViewAs"))
            Else
                If PRorPV.ToUpper() = "PVLEGACY" Then
                    ' The legacy viewer is opened in a new window after the page loads, because
                    ' RegisterStartupScript places the script at the end of the form.
                    Page.ClientScript.RegisterStartupScript(GetType(MoreReports), "MyWin", "<script language=Javascript> var RptWnd=window.open('" + pv + "','_new','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');if(RptWnd!=null){RptWnd.focus()}</script>")
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Builds the filter from up to eight optional rows. Rows 1 and 2 are date filters, rows 3 to 6
    ''' are field filters (range or discrete), and rows 7 and 8 are group filters. Each non-empty
    ''' fragment is added with a single space and no operator, so any connecting AND/OR must come
    ''' from the helper functions. ls_ReportFile is passed on to the helpers and not changed here.
    ''' </summary>
    Private Function ff_FilterStringNET(ByRef ls_ReportFile As String) As String

        Dim llParamCounter As Short
        Dim lstrNormalFilterString As String
        Dim lstrParamFilterString As String
        Dim lstrFilterString As String

        lstrNormalFilterString = ""
        lstrParamFilterString = ""
        lstrFilterString = ""
        lstrNormalFilterString = ""
        lstrParamFilterString = ""
        ' The counter starts at 0, and each helper call receives it as it stands at that point.
        llParamCounter = 0
        Dim lstrTemp As String
        If chk1.Checked = True Then
            lstrTemp = ff_CheckFilterStringNET(1, llParamCounter, ls_ReportFile)
            If lstrTemp <> "" Then
                If lstrNormalFilterString <> "" Then
                    lstrNormalFilterString = lstrNormalFilterString & " " & lstrTemp
                Else
                    lstrNormalFilterString = lstrTemp

                End If
                ' Assigning True to this Short stores -1. Calls before the first non-empty
                ' fragment therefore see 0, and every call after it sees -1 rather than a running
                ' count.
                llParamCounter = True
            End If
        End If

        If chk2.Checked = True Then
            lstrTemp = ff_CheckFilterStringNET(2, llParamCounter, ls_ReportFile)
            If lstrTemp <> "" Then
                If lstrNormalFilterString <> "" Then
                    lstrNormalFilterString = lstrNormalFilterString & " " & lstrTemp
                Else
                    lstrNormalFilterString = lstrTemp

                End If
                llParamCounter = True
            End If
        End If

        ' Field rows use a range condition when OptRange1 is checked and ff_CheckFilterStringParam
        ' otherwise. Checkbox N pairs with OptRange N-2 and with the data-table and txtDiscrete
        ' index N-2.
        If chk3.Checked = True Then
            If OptRange1.Checked = True Then
                lstrTemp = ff_CheckFilterStringNET(3, llParamCounter, ls_ReportFile)
                If lstrTemp <> "" Then
                    If lstrNormalFilterString <> "" Then
                        lstrNormalFilterString = lstrNormalFilterString & " " & lstrTemp
                    Else
                        lstrNormalFilterString = lstrTemp

                    End If
                    llParamCounter = True
                End If
            Else
                lstrTemp = ff_CheckFilterStringParam(3, llParamCounter, ls_ReportFile)
                If lstrTemp <> "" Then
                    If lstrNormalFilterString <> "" Then
                        lstrNormalFilterString = lstrNormalFilterString & " " & lstrTemp
                    Else
                        lstrNormalFilterString = lstrTemp

                    End If
                    llParamCounter = True
                End If
            End If
        Else
            ' An unchecked field row gets fp_RemoveDataTbl with its number as text, and its
            ' discrete-selection box is reset to the "Select Items" prompt.
            fp_RemoveDataTbl("1")
            txtDiscrete1.Text = "Select Items"
        End If


        If chk4.Checked = True Then
            If OptRange2.Checked = True Then
                lstrTemp = ff_CheckFilterStringNET(4, llParamCounter, ls_ReportFile)
                If lstrTemp <> "" Then
                    If lstrNormalFilterString <> "" Then
                        lstrNormalFilterString = lstrNormalFilterString & " " & lstrTemp
                    Else
                        lstrNormalFilterString = lstrTemp

                    End If
                    llParamCounter = True
                End If
            Else
                lstrTemp = ff_CheckFilterStringParam(4, llParamCounter, ls_ReportFile)
                If lstrTemp <> "" Then
                    If lstrNormalFilterString <> "" Then
                        lstrNormalFilterString = lstrNormalFilterString & " " & lstrTemp
                    Else
                        lstrNormalFilterString = lstrTemp

                    End If
                    llParamCounter = True
                End If
            End If
        Else
            fp_RemoveDataTbl("2")
            txtDiscrete2.Text = "Select Items"
        End If

        If chk5.Checked = True Then
            If OptRange3.Checked = True Then
                lstrTemp = ff_CheckFilterStringNET(5, llParamCounter, ls_ReportFile)
                If lstrTemp <> "" Then
                    If lstrNormalFilterString <> "" Then
                        lstrNormalFilterString = lstrNormalFilterString & " " & lstrTemp
                    Else
                        lstrNormalFilterString = lstrTemp

                    End If
                    llParamCounter = True
                End If
            Else
                lstrTemp = ff_CheckFilterStringParam(5, llParamCounter, ls_ReportFile)
                If lstrTemp <> "" Then
                    If lstrNormalFilterString <> "" Then
                        lstrNormalFilterString = lstrNormalFilterString & " " & lstrTemp
                    Else
                        lstrNormalFilterString = lstrTemp

                    End If
                    llParamCounter = True
                End If
            End If
        Else
            fp_RemoveDataTbl("3")
            txtDiscrete3.Text = "Select Items"
        End If

        If chk6.Checked = True Then
            If OptRange4.Checked = True Then
                lstrTemp = ff_CheckFilterStringNET(6, llParamCounter, ls_ReportFile)
                If lstrTemp <> "" Then
                    If lstrNormalFilterString <> "" Then
                        lstrNormalFilterString = lstrNormalFilterString & " " & lstrTemp
                    Else
                        lstrNormalFilterString = lstrTemp

                    End If
                    llParamCounter = True
                End If
            Else
                lstrTemp = ff_CheckFilterStringParam(6, llParamCounter, ls_ReportFile)
                If lstrTemp <> "" Then
                    If lstrNormalFilterString <> "" Then
                        lstrNormalFilterString = lstrNormalFilterString & " " & lstrTemp
                    Else
                        lstrNormalFilterString = lstrTemp

                    End If
                    llParamCounter = True
                End If
            End If
        Else
            fp_RemoveDataTbl("4")
            txtDiscrete4.Text = "Select Items"

        End If

        If chk7.Checked = True Then
            If OptRange5.Checked = True Then
                ' Group rows first build their discrete data table in the chosen mode, then pass
                ' the same mode string to ff_CheckFilterStringParam_GROUP, so the two arguments
                ' must match.
                fp_MakeGroupDiscreteDataTable("Range", 7)
                lstrTemp = ff_CheckFilterStringParam_GROUP(7, llParamCounter, ls_ReportFile, "Range")
                If lstrTemp <> "" Then
                    If lstrNormalFilterString <> "" Then
                        lstrNormalFilterString = lstrNormalFilterString & " " & lstrTemp
                    Else
                        lstrNormalFilterString = lstrTemp

                    End If
                    llParamCounter = True
                End If
            Else
                fp_MakeGroupDiscreteDataTable("Discrete", 7)
                lstrTemp = ff_CheckFilterStringParam_GROUP(7, llParamCounter, ls_ReportFile, "Discrete")
                If lstrTemp <> "" Then
                    If lstrNormalFilterString <> "" Then
                        lstrNormalFilterString = lstrNormalFilterString & " " & lstrTemp
                    Else
                        lstrNormalFilterString = lstrTemp

                    End If
                    llParamCounter = True
                End If
            End If
        Else
            ' Group rows 7 and 8 use data-table numbers "5" and "6", the same numbers that
            ' fp_Print drops when _SelectItem10 or _SelectItem11 is present.
            fp_RemoveDataTbl("5")
            txtDiscrete5.Text = "Select Items"

        End If

        If chk8.Checked = True Then
            If OptRange6.Checked = True Then
                fp_MakeGroupDiscreteDataTable("Range", 8)
                lstrTemp = ff_CheckFilterStringParam_GROUP(8, llParamCounter, ls_ReportFile, "Range")
                If lstrTemp <> "" Then
                    If lstrNormalFilterString <> "" Then
                        lstrNormalFilterString = lstrNormalFilterString & " " & lstrTemp
                    Else
                        lstrNormalFilterString = lstrTemp

                    End If
                    llParamCounter = True
                End If
            Else
                fp_MakeGroupDiscreteDataTable("Discrete", 8)
                lstrTemp = ff_CheckFilterStringParam_GROUP(8, llParamCounter, ls_ReportFile, "Discrete")
                If lstrTemp <> "" Then
                    If lstrNormalFilterString <> "" Then
                        lstrNormalFilterString = lstrNormalFilterString & " " & lstrTemp
                    Else
                        lstrNormalFilterString = lstrTemp

                    End If
                    llParamCounter = True
                End If
            End If
        Else
            fp_RemoveDataTbl("6")
            txtDiscrete6.Text = "Select Items"

        End If

        ' If no row is checked or every helper returned empty, the result is "". In big-data mode
        ' this is what triggers the mandatory-filter alert in fp_Print, unless free-text criteria
        ' were typed.
        lstrFilterString = lstrNormalFilterString
        ff_FilterStringNET = lstrFilterString
    End Function

End Class
