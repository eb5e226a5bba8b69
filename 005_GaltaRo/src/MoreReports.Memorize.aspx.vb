Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Linq
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GaltaRo.mdlNavigation
Imports GaltaRo.mdlGlobalConstants
Imports GaltaRo.mdlGlobalVariables
Imports GaltaRo.mdlUsage
Imports System.Drawing
Imports System.Web

Partial Public Class MoreReports
    Inherits System.Web.UI.Page
#Region "Class Variables"

#End Region

#Region "Private Methods"

    Private Sub fp_VerifyCrystalDB(ByRef pRpt As ReportDocument, ByRef pArcStr As String)


        '*****************************************************************************************
        ' Verifies the Crystal database and sets the database login to that database if necessary
        '*****************************************************************************************

        '   DESCRIPTION
        '---------------------------------------------------------------------------------------------------------
        ' Verifies the Crystal database and sets the database login to that database if necessary
        ' For a non-JET data provider the RAS routine is used; otherwise every table of the report
        ' gets the session's database and password as its log on information.

        '   PARAMETERS
        '---------------------------------------------------------------------------------------------------------
        '   pRpt- Report to check database location
        '   pArcStr - Archive string (can be blank)

        Try

            ' A missing session value compares as an empty string, so it takes the RAS path.
            If Session("gs_DataProvider") <> "JET" Then
                Use_in_proc_RAS(pRpt, "")
                Exit Sub
            End If

            'MM_368(Begin)--14.05.2013
            'Set tableLogOnInfo, connection information and crystal report table variables
            Dim localCnInfo As CrystalDecisions.Shared.ConnectionInfo = New ConnectionInfo()
            Dim tableLogOnInfo As CrystalDecisions.Shared.TableLogOnInfo = New CrystalDecisions.Shared.TableLogOnInfo()
            Dim crrpTable As CrystalDecisions.CrystalReports.Engine.Table

            'Set the connection information to the session's database and password
            With localCnInfo
                .ServerName = CType(Session("DBName"), String)
                .Password = CType(ControlChars.Lf + Session("Password"), String)
            End With

            'Set the table connection to use the local cnInfo
            Dim crrpTables As CrystalDecisions.CrystalReports.Engine.Tables = pRpt.Database.Tables
            For Each crrpTable In crrpTables
                ' Each table's own LogOnInfo is taken so its other settings survive. Only the
                ' connection is replaced, and every table shares the one localCnInfo instance.
                tableLogOnInfo = crrpTable.LogOnInfo
                tableLogOnInfo.ConnectionInfo = localCnInfo
                crrpTable.ApplyLogOnInfo(tableLogOnInfo)
            Next

            ' Verify the database
            pRpt.VerifyDatabase()
            'MM_368(End)

        Catch
            Throw
        End Try

    End Sub

    Private Sub fp_MemorizePanelOKClick()

        '*****************************************************************************************
        ' Handles what happens when the OK link button is clicked on the Memorize Report Panel
        '*****************************************************************************************

        '   DESCRIPTION
        '---------------------------------------------------------------------------------------------------------
        ' Handles what happens when the OK link button is clicked on the Memorize Report Panel
        ' Checks if the user has entered a report name and that it doesn't already exist, then
        ' saves it to the memorize report tree view and the query table

        If Me.txtMemorizeReportName.Text.Trim() = "" Then

            Alert.Show("You must enter a report name before memorizing it.", "alert", False, "MID", "Alert Panel")
            txtMemorizeReportName.Focus()
            Exit Sub

        End If

        Dim rv As Object
        Dim cnGlobal As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)

        ' OleDb parameters are positional, so the "?" name is ignored and only the order of
        ' AddWithValue calls matters.
        Using cmdCount As New OleDbCommand("SELECT COUNT(QueryName) FROM Query WHERE QueryName=?;", cnGlobal)
            cmdCount.Parameters.AddWithValue("?", txtMemorizeReportName.Text.Trim())
            ' The session-held connection is opened on demand and is not closed here, so it stays
            ' open for later requests in the session.
            If cnGlobal.State <> ConnectionState.Open Then
                cnGlobal.Open()
            End If
            ' If the scalar is DBNull or Nothing, Convert.ToString gives "", which the next check
            ' treats as no duplicate. For example, a count of 3 gives "3" and is rejected.
            rv = Convert.ToString(cmdCount.ExecuteScalar())
        End Using

        ' This compares the same trimmed text that is later saved, so " Sales " and "Sales" count
        ' as one name.
        If rv <> "0" And rv <> "" Then

            Alert.Show("You have attempted to use an existing name. Please enter a different name.", "alert", False, "MID", "Alert Panel")
            txtMemorizeReportName.Focus()
            Exit Sub

        End If

        ' The panel, overlay and disabled areas are restored only after a successful save. Each
        ' failed check above leaves the panel open with focus on the name box.
        fp_savenew()

        pnlMemorizeReport.Visible = False
        Panelmorereports.Enabled = True
        pnlBottom.Enabled = True
        fp_overlayShowHide(False)

    End Sub

    Private Sub fp_MemorizeToolbarClick(Optional ByVal pSender As String = Nothing)


        '*****************************************************************************************
        ' Handles what happens when the Memorize icon is clicked
        '*****************************************************************************************

        '   DESCRIPTION
        '---------------------------------------------------------------------------------------------------------
        ' Handles what happens when the Memorize icon is clicked
        ' Checks if the panel is in favorites or memorized, and if the user has selected a report, then
        ' changes the panel to be visible and other objects in the form to be disabled.
        ' Sets the view state value to track if the user is saving the memorized report as something
        ' different or not.

        '   PARAMETERS
        '---------------------------------------------------------------------------------------------------------
        '   pSender - optional parameter for if the memorize click is coming from the SaveAs link

        If lblReportName.Text.ToUpper.IndexOf(".RPT") < 0 Then
            ' The match is case-insensitive and finds ".RPT" anywhere in the text. A repeat
            ' registration with the same type and key in one request is ignored, so only one alert
            ' is emitted.
            Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please select a report before memorizing it.'); </script>")
            Exit Sub
        End If


        ' txtpnl must hold a number here, since the string is compared with 2 and 3 by late-bound
        ' conversion. A value of 2 means the memorized tree is active, 3 means favorites, and any
        ' other number skips both checks.
        If Me.txtpnl.Value = 2 Then
            If tvMemorized.SelectedNode Is Nothing Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please select a report before memorizing it.'); </script>")
                ' Clearing the name makes the .RPT check fail on later clicks until a report is
                ' picked again.
                lblReportName.Text = ""
                Exit Sub
            End If

        ElseIf Me.txtpnl.Value = 3 Then
            If tvFavorites.SelectedNode Is Nothing Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please select a report before memorizing it.'); </script>")
                lblReportName.Text = ""
                Exit Sub
            End If
        End If

        ' The overlay is shown before the memorize panel becomes visible and the page areas are
        ' disabled, so nothing behind it stays clickable.
        fp_overlayShowHide(True)
        fp_FillGroupCombo()
        pnlMemorizeReport.Visible = True
        pnlMemorizeReport.Style.Add("top", "150px")
        Panelmorereports.Enabled = False
        pnlBottom.Enabled = False

        ' The order sets precedence: Save As beats an active search, which beats a favorites
        ' selection, which beats the main tree. If none applies, the ViewState value from an
        ' earlier click is kept.
        If pSender = "lnkSaveAs" Then
            Me.ViewState("SaveMemorizedReport") = "SAVEAS"
        ElseIf Me.txtFind.Text <> "" Then
            Me.ViewState("SaveMemorizedReport") = "MEMORIZE_SEARCHED"
        ElseIf Me.tvFavorites.SelectedNode IsNot Nothing Then
            Me.ViewState("SaveMemorizedReport") = "MEMORIZE_FAVORITE"
        ElseIf Me.tv.SelectedNode IsNot Nothing Then
            Me.ViewState("SaveMemorizedReport") = "MEMORIZE"
        End If

    End Sub
#End Region


#Region "Protected / Friend Methods"

    Protected Sub fp_overlayShowHide(ByVal pshow As Boolean)

        '*****************************************************************************************
        ' Shows and hides the overlay div and screenblocker if the user clicks on 'Save As' icon
        '*****************************************************************************************

        '   DESCRIPTION
        '---------------------------------------------------------------------------------------------------------
        ' Shows and hides the overlay div and screenblocker if the user clicks on 'Save As' icon

        '   PARAMETERS
        '---------------------------------------------------------------------------------------------------------
        '   pShow - Boolean value for when the overlay is in the show state

        If pshow Then

            ' The fixed 2000px height lets the overlay cover long pages. Hiding changes only
            ' display, so the height stays set.
            Me.overlayDiv.Style.Add("height", "2000px")
            Me.overlayDiv.Style.Add("display", "block")

        Else

            Me.overlayDiv.Style.Add("display", "none")

        End If

    End Sub

#End Region

End Class
