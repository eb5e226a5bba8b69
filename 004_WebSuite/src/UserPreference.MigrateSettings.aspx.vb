' Code-behind for a user preferences page. It fills the message opacity and duration drop-downs,
' wires client-side tab switching and filter pop-up windows just before rendering, shows one email
' body textbox at a time, and reports the result of a calendar connection test in a modal alert.
' Migration starts in btnMigrate_Click, which derives the current year from the database version
' and looks for the most recent earlier year whose settings rows exist in BQSTable.
' fp_MigrateFilterSettings then renames those rows to the current year, and fp_UpdatePaths
' rewrites the stored last-visited-page value. Every query runs on the connection held in
' Session("cnGlobal").
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI

Imports WebSuite.mdlGeneral
Imports WebSuite.mdlGProc
Imports WebSuite.mdlGDataAccess


Imports MeldaZa.FBAppUsage
Imports MeldaZa.BQControlMaster

Imports MeldaZa.BQControlAccess

Imports BQTimeLock2015Netx64.BRINOMEXGeneralFunctions
Imports MeldaZa.BQEmailNotification
Imports MeldaZa.BQEmailParameter


Imports MeldaZa.FBUserProfile

Imports MeldaZa.FBBQMultilingual

Imports MeldaZa.BQUserDisplayFilters
Imports MeldaZa.FBUserPreference
Imports MeldaZa.BQUserProfileSetting
Imports MeldaZa.BQReportFontSetting
Imports MeldaZa.BQCurrencyRate
Imports MeldaZa.FBFieldAttribute


Imports System.Web.UI.WebControls
Partial Class UserPreference
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Binds 16 fixed pairs. The shown text is a percentage label and the posted value is a
    ''' separate number, so the value is not the label's percentage; for example, "50%" posts 0.6.
    ''' </summary>
    Private Sub fp_FillOpacityDropDown()
        Dim ls_Opacity As New List(Of KeyValuePair(Of String, Double))
        ls_Opacity.Add(New KeyValuePair(Of String, Double)("25%", 0.1))
        ls_Opacity.Add(New KeyValuePair(Of String, Double)("30%", 0.2))
        ls_Opacity.Add(New KeyValuePair(Of String, Double)("35%", 0.3))
        ls_Opacity.Add(New KeyValuePair(Of String, Double)("40%", 0.4))
        ls_Opacity.Add(New KeyValuePair(Of String, Double)("45%", 0.5))
        ls_Opacity.Add(New KeyValuePair(Of String, Double)("50%", 0.6))
        ls_Opacity.Add(New KeyValuePair(Of String, Double)("55%", 0.7))
        ls_Opacity.Add(New KeyValuePair(Of String, Double)("60%", 0.8))
        ls_Opacity.Add(New KeyValuePair(Of String, Double)("65%", 0.9))
        ls_Opacity.Add(New KeyValuePair(Of String, Double)("70%", 1))
        ls_Opacity.Add(New KeyValuePair(Of String, Double)("75%", 1.1))
        ls_Opacity.Add(New KeyValuePair(Of String, Double)("80%", 1.2))
        ls_Opacity.Add(New KeyValuePair(Of String, Double)("85%", 1.3))
        ls_Opacity.Add(New KeyValuePair(Of String, Double)("90%", 1.4))
        ls_Opacity.Add(New KeyValuePair(Of String, Double)("95%", 1.5))
        ls_Opacity.Add(New KeyValuePair(Of String, Double)("100%", 2))
        ddMessageOpacity.DataSource = Nothing
        ddMessageOpacity.DataSource = ls_Opacity
        ' "Key" and "Value" are the property names of KeyValuePair, so the label is displayed and
        ' the number is posted.
        ddMessageOpacity.DataTextField = "Key"
        ddMessageOpacity.DataValueField = "Value"
        ddMessageOpacity.DataBind()
    End Sub

    ''' <summary>
    ''' Builds 18 entries: a lone 2, then 10 through 90 in steps of 5 (17 values).
    ''' </summary>
    Private Sub fp_FillDurationDropDown()
        Dim ls_Duration As New List(Of KeyValuePair(Of String, Integer))
        ls_Duration.Add(New KeyValuePair(Of String, Integer)("2", 2))
        For i As Integer = 10 To 90 Step 5

            ' The Integer i is converted implicitly to the String key, so the entry for 10 shows
            ' "10" and posts 10.
            ls_Duration.Add(New KeyValuePair(Of String, Integer)(i, i))
        Next
        ddMessageDuration.DataSource = Nothing
        ddMessageDuration.DataSource = ls_Duration
        ddMessageDuration.DataTextField = "Key"
        ddMessageDuration.DataValueField = "Value"
        ddMessageDuration.DataBind()
    End Sub


    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Each tab click shows its panel, writes that tab's number (1 to 4) into the element with
        ' id txtpnl, and returns false to cancel the control's default action.
        pnlTabTimeExp.Attributes.Add("onclick", "javascript: showPanel('pnlTEMiddle','pnlTabTimeExp');document.getElementById('txtpnl').value=1;return false;")
        pnlTabMore.Attributes.Add("onclick", "javascript: showPanel('pnlMoreMiddle','pnlTabMore');document.getElementById('txtpnl').value=2;return false;")
        pnlTabFilters.Attributes.Add("onclick", "javascript: showPanel('pnlFilterMiddle','pnlTabFilters');document.getElementById('txtpnl').value=3;return false;")
        pnlTabCalendarServerDetails.Attributes.Add("onclick", "javascript: showPanel('pnlCalendarServerDetails','pnlTabCalendarServerDetails');document.getElementById('txtpnl').value=4;return false;")

        ' Clears ReturnURL on every render of this page.
        Session("ReturnURL") = ""
        ' Each filter link opens its page in a named window, so repeated clicks load into the same
        ' window instead of opening new ones, and then bring it to the front.
        lnkClientFilter.Attributes.Add("onclick", "javascript:var Wnd=window.open('../Filters/FilterPageClient.aspx','FilterClient','status=0,toolbar=0,height=500,scrollbars=1,resizable=0, width=980');Wnd.focus()")
        lnkProjectFilter.Attributes.Add("onclick", "javascript:var Wnd=window.open('../Filters/FilterPageProjectBI.aspx','FilterProject','status=0,toolbar=0,height=500,scrollbars=1,resizable=0, width=980');Wnd.focus()")
        lnkEmployeeFilter.Attributes.Add("onclick", "javascript:var Wnd=window.open('../Filters/FilterPageEmployee.aspx','FilterPageEmployee','status=0,toolbar=0,height=500,scrollbars=1,resizable=0, width=980');Wnd.focus()")
        lnkActivityFilter.Attributes.Add("onclick", "javascript:var Wnd=window.open('../Filters/FilterPageActivity.aspx','FilterActivity','status=0,toolbar=0,height=500,scrollbars=1,resizable=0, width=980');Wnd.focus()")
        lnkExpenseFilter.Attributes.Add("onclick", "javascript:var Wnd=window.open('../Filters/FilterPageExpense.aspx','FilterExpense','status=0,toolbar=0,height=500,scrollbars=1,resizable=0, width=980');Wnd.focus()")
        ' If the user cancels the confirm, it returns false, no postback happens and
        ' btnMigrate_Click does not run.
        btnMigrate.Attributes.Add("onclick", "javascript:return confirm('Your current filter settings will be lost. Are you sure to migrate filter settings?');")
    End Sub
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Removed at the end of every request, so the value lasts only for the request that set
        ' it.
        Session.Remove("AllowToUse_Emp")
    End Sub


    ''' <summary>
    ''' Each of the three radio handlers acts only when its button becomes checked and leaves
    ''' exactly one of the three email body textboxes visible; the unchecking event of the other
    ''' buttons changes nothing.
    ''' </summary>
    Protected Sub rInvoices_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rInvoices.CheckedChanged
        If rInvoices.Checked = True Then
            txtEmailBdyInvoices.Visible = True
            txtEmailBdyReports.Visible = False
            txtEmailBdyStatements.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as above; only the statements body stays visible.
    ''' </summary>
    Protected Sub rStatements_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rStatements.CheckedChanged
        If rStatements.Checked = True Then
            txtEmailBdyInvoices.Visible = False
            txtEmailBdyReports.Visible = False
            txtEmailBdyStatements.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as above; only the reports body stays visible.
    ''' </summary>
    Protected Sub rReports_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rReports.CheckedChanged
        If rReports.Checked = True Then
            txtEmailBdyInvoices.Visible = False
            txtEmailBdyReports.Visible = True
            txtEmailBdyStatements.Visible = False
        End If
    End Sub

    Protected Sub btnMigrate_Click(sender As Object, e As EventArgs) Handles btnMigrate.Click
        Dim ls_Version As String = ""
        Dim ls_CurrentYear As Integer
        Dim ls_PreviousYear As Integer
        ''get last dbversion

        ls_Version = gf_ExecuteQueryScalar("SELECT VersionNum FROM Miscellaneous;", Session("cnGlobal"))

        ' Keeps the text before the first dot and subtracts one, so version "15.2" gives 2000 + 15
        ' - 1 = 2014 as the current year and 2013 as the previous one. The version text must
        ' contain a dot. If it is empty, both years stay 0.
        If ls_Version <> "" Then
            ls_Version = ls_Version.Substring(0, ls_Version.IndexOf("."))
            ls_CurrentYear = 2000 + CInt(ls_Version) - 1

            ls_PreviousYear = ls_CurrentYear - 1
        End If

        ' Always runs four times; i itself is unused. ls_PreviousYear drives the search: with a
        ' current year of 2014 it tries the prefixes BQWS2013, BQWS2012, BQWS2011 and BQWS2010 in
        ' that order.
        For i As Integer = ls_CurrentYear To ls_CurrentYear - 3 Step -1
            Dim ls_CurYear As String = "BQWS" + CStr(ls_PreviousYear)
            Dim pSql As String = "SELECT COUNT(*) FROM BQSTable WHERE ParamName LIKE '" + ls_CurYear + "%';"
            Dim ls_ParamNum As String = gf_ExecuteQueryScalar(pSql, Session("cnGlobal"))
            ' Migrates only when the prefix has at least one row. An empty or zero count moves the
            ' search one year further back.
            If Not String.IsNullOrEmpty(ls_ParamNum) AndAlso ls_ParamNum <> "" AndAlso CInt(ls_ParamNum) > 0 Then

                ' Each call renames one category of rows under the found prefix. The found year,
                ' not the year just before the current one, is what gets replaced by the current
                ' year.
                fp_MigrateFilterSettings(ls_CurYear & "_%_%_FILTERS", ls_CurrentYear, ls_PreviousYear)
                fp_MigrateFilterSettings(ls_CurYear & "_%_%_TE", ls_CurrentYear, ls_PreviousYear)
                fp_MigrateFilterSettings(ls_CurYear & "_%_%_EE", ls_CurrentYear, ls_PreviousYear)
                fp_MigrateFilterSettings(ls_CurYear & "_%_%_DISPLAYSETTINGS", ls_CurrentYear, ls_PreviousYear)
                fp_MigrateFilterSettings(ls_CurYear & "_%_AUTOFILL_SIMPLE_%", ls_CurrentYear, ls_PreviousYear)
                fp_MigrateFilterSettings(ls_CurYear & "_%_START_STOP", ls_CurrentYear, ls_PreviousYear)
                ' Runs after the renames and receives the current year, which fp_UpdatePaths
                ' compares with 2011.
                fp_UpdatePaths("SUPERVISOR_MY_LAST_VISITED_PAGE", ls_CurrentYear)

                ' Stops at the most recent year that has rows, so older years are never migrated
                ' on top of it.
                Exit For
            End If

            ls_PreviousYear = ls_PreviousYear - 1

        Next

    End Sub

    'migrate filter settings from last year value after user uprade 2014, 
    Private Sub fp_MigrateFilterSettings(ByVal pLastyearPName As String, ByVal pCurrentYear As Integer, ByVal pPreviousYear As Integer)
        ' For each row that matches the pattern, builds the new name by replacing the old year
        ' with the current one. If no row has that name yet, the row is renamed. If one does, the
        ' existing current-year row is deleted first, so the older row's value replaces it.
        ' Example: BQWS2013_5_X_TE becomes BQWS2014_5_X_TE.
        Dim ls_sql As String = ""
        Dim lr_reader As IDataReader = Nothing
        Dim i_Count As Integer

        Dim lsParamName As String = ""
        Try
            ls_sql = "SELECT ParamName FROM BQSTable WHERE ParamName LIKE '" + pLastyearPName + "';"
            lr_reader = gf_ExecuteReader(ls_sql, HttpContext.Current.Session.Item("cnGlobal"))
            While lr_reader.Read
                ' Replace converts both years to text and changes every occurrence, so the same
                ' digits anywhere else in the name change too.
                lsParamName = Replace(lr_reader("ParamName"), pPreviousYear, pCurrentYear) 'update line
                i_Count = gf_ExecuteQueryScalar("SELECT COUNT(ParamName) FROM BQSTable WHERE ParamName='" + Replace(lsParamName, "'", "''") + "'", Session("cnGlobal"), "Integer")
                If i_Count = 0 Then
                    ls_sql = "UPDATE BQSTable SET ParamName='" + Replace(lsParamName, "'", "''") + "' WHERE ParamName = '" & Replace(lr_reader("ParamName"), "'", "''") & "'"
                    ''' EXECUTE THE QUERY
                    gf_ExecuteQuery(Session("cnGlobal"), ls_sql)
                Else
                    ' Confirms the source row still exists before deleting the target, so a target
                    ' row is removed only when a row is there to take its name.
                    i_Count = CInt(gf_ExecuteQueryScalar("SELECT COUNT(ParamName) FROM BQSTable WHERE ParamName='" & Replace(lr_reader("ParamName"), "'", "''") & "'", Session("cnGlobal")))
                    If i_Count > 0 Then

                        ' The delete must come before the update; otherwise the rename would leave
                        ' two rows with the same ParamName.
                        gf_ExecuteQuery(Session("cnGlobal"), "DELETE FROM BQSTable WHERE ParamName='" + Replace(lsParamName, "'", "''") + "'")

                        ls_sql = "UPDATE BQSTable SET ParamName='" + Replace(lsParamName, "'", "''") + "' WHERE ParamName = '" & Replace(lr_reader("ParamName"), "'", "''") & "'"
                        ''' EXECUTE THE QUERY
                        gf_ExecuteQuery(Session("cnGlobal"), ls_sql)
                    End If
                End If

            End While
        Catch ex As Exception
            ' Rethrows the same exception unchanged to btnMigrate_Click.
            Throw
        Finally
            ' Errors are passed on to the caller, and the reader is closed in every case. Rows renamed before a
            ' failure stay renamed.
            gp_CloseReader(lr_reader)
        End Try
    End Sub

    Protected Sub btnTestConnection_Click(sender As Object, e As EventArgs) Handles btnTestConnection.Click
        ' An empty message means the connection succeeded; any other text is the failure reason.
        Dim lsErrorMessage As String = BRINOMEXCalendarEvent.TestConnection(False)

        If lsErrorMessage <> String.Empty Then
            ' The error text is JavaScript-encoded before it goes inside the quoted alert
            ' argument. Both branches use the key "Alert Message", so at most one alert is
            ' registered per request.
            Page.ClientScript.RegisterStartupScript(GetType(UserPreference), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Connection failed : " & HttpUtility.JavaScriptStringEncode(lsErrorMessage) & "'); </script>")
        Else
            Page.ClientScript.RegisterStartupScript(GetType(UserPreference), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "',' Connection was successfully established with the exchange server.'); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Reads every stored value whose name matches paramName. It acts only when the year is above
    ''' 2011, choosing a replacement navigation script by which page the stored value mentions. It
    ''' then writes that script to all rows with exactly that name. Any exception is caught and
    ''' dropped, so btnMigrate_Click finishes regardless.
    ''' </summary>
    Private Sub fp_UpdatePaths(ByVal paramName As String, ByVal ls_WS_Version As Integer)
        Dim ls_sql As String = ""
        Dim ReaderPath As OleDbDataReader = Nothing
        Dim cmdPath As OleDbCommand = Nothing
        Dim lsPathCode As String = ""

        Try
            cmdPath = New OleDbCommand("SELECT ParamValue FROM BQSTable WHERE ParamName LIKE '" + paramName + "';", HttpContext.Current.Session.Item("cnGlobal"))
            ReaderPath = cmdPath.ExecuteReader()

            If ReaderPath.HasRows Then
                While ReaderPath.Read()
                    If ls_WS_Version > 2011 Then
                        If ReaderPath.Item("ParamValue").ToString.Contains("GlobalSettings.aspx") Then
                            ' Quotes are doubled because the text goes inside an SQL string
                            ' literal; the stored value ends up with single quotes.
                            lsPathCode = "pageLoad(''ApplicationSettings/GlobalSettings.aspx'', ''ts_setting'', ''Global Settings'',null);pageLoadfromTabs(''ApplicationSettings/GlobalSettings.aspx'',''ts_setting'',''Global Settings'',''tab_globalsetting'')"
                        ElseIf ReaderPath.Item("ParamValue").ToString.Contains("UserPreference.aspx") Then
                            lsPathCode = "pageLoad(''ApplicationSettings/UserPreference.aspx'', ''ts_setting'', ''Preferences'',''btnsetting'');pageLoadfromTabs(''ApplicationSettings/GlobalSettings.aspx'',''ts_setting'',''Preferences'',''tab_userpreference'')"
                        ElseIf ReaderPath.Item("ParamValue").ToString.Contains("changePwd.aspx") Then
                            lsPathCode = "pageLoad(''ApplicationSettings/changePwd.aspx'', ''ts_setting'', ''Password'',''btnsetting'');pageLoadfromTabs(''ApplicationSettings/changePwd.aspx'',''ts_setting'',''Password'',''tab_password'')"
                        ElseIf ReaderPath.Item("ParamValue").ToString.Contains("MoreReports.aspx") Then
                            lsPathCode = "pageLoad(''ReportCenter/MoreReports.aspx'', ''ts_report'', ''Report Center'',''btnreport'');"
                        End If
                        ' Values that mention none of the four pages leave lsPathCode empty on the
                        ' first row, and no update is issued.
                        If lsPathCode <> "" Then
                            ls_sql = "UPDATE BQSTable SET ParamValue='" + lsPathCode + "' WHERE ParamName = '" + paramName + "'"
                            gf_ExecuteQuery(Session("cnGlobal"), ls_sql)

                        End If
                    End If
                End While

            End If
        Catch ex As Exception

        Finally
            ' Runs whether or not the reads and updates succeeded, releasing the reader before the
            ' command.
            If ReaderPath IsNot Nothing Then ReaderPath.Close()
            If cmdPath IsNot Nothing Then cmdPath.Dispose()
        End Try

    End Sub


End Class
