' Drives the project center time and expense tab. The From/To range pickers switch between project
' dropdowns and textboxes with list-window buttons, depending on the View By choice. The dropdowns
' are filled from active projects. Captions for the six custom fields of time entries and expense
' logs are published as Chr(254)-delimited lists in hidden fields. The user's time-card and
' project-control rights are loaded into Session and ViewState, starting from full access and only
' ever revoking. A View By change refills the pickers before rewiring the list buttons, and
' PreRender reapplies client attributes last so they match the request's final state.
Imports System.web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports VB = Microsoft.VisualBasic

Partial Public Class ProjectCenter_frmprojCenterTimeExpense
    Inherits BasePage

    Private Sub fp_SetCustomLabels()
        Dim sCustLabel As String = ""
        ' Both hidden fields are reset first so the += concatenations below build from scratch on
        ' every call instead of appending to a posted-back value.
        hdnTEOtherCustomLabels.Value = ""
        hdnELOtherCustomLabels.Value = ""

        'get Other1 field name
        sCustLabel = gf_GetSingleCustomLabelSetting("Time Entry", "Other1", "cFieldCaption", "")
        ' Each entry is either the configured caption plus " :" or a "Custom n:" fallback, and
        ' Other2 through Other6 are prefixed with Chr(254), giving six entries in Other1-Other6
        ' order; e.g. a caption "Dept" for Other1 and no others gives "Dept :" then Chr(254)
        ' "Custom 2:" through Chr(254) "Custom 6:".
        If sCustLabel <> "" Then
            hdnTEOtherCustomLabels.Value = sCustLabel & " :"
        Else
            hdnTEOtherCustomLabels.Value = "Custom 1:"
        End If

        'get Other2 field name
        sCustLabel = gf_GetSingleCustomLabelSetting("Time Entry", "Other2", "cFieldCaption", "")
        If sCustLabel <> "" Then
            hdnTEOtherCustomLabels.Value += Chr(254) & sCustLabel & " :"
        Else
            hdnTEOtherCustomLabels.Value += Chr(254) & "Custom 2:"
        End If

        'get Other3 field name
        sCustLabel = gf_GetSingleCustomLabelSetting("Time Entry", "Other3", "cFieldCaption", "")
        If sCustLabel <> "" Then
            hdnTEOtherCustomLabels.Value += Chr(254) & sCustLabel & " :"
        Else
            hdnTEOtherCustomLabels.Value += Chr(254) & "Custom 3:"
        End If

        'get Other4 field name
        sCustLabel = gf_GetSingleCustomLabelSetting("Time Entry", "Other4", "cFieldCaption", "")
        If sCustLabel <> "" Then
            hdnTEOtherCustomLabels.Value += Chr(254) & sCustLabel & " :"
        Else
            hdnTEOtherCustomLabels.Value += Chr(254) & "Custom 4:"
        End If

        'get Other5 field name
        sCustLabel = gf_GetSingleCustomLabelSetting("Time Entry", "Other5", "cFieldCaption", "")
        If sCustLabel <> "" Then
            hdnTEOtherCustomLabels.Value += Chr(254) & sCustLabel & " :"
        Else
            hdnTEOtherCustomLabels.Value += Chr(254) & "Custom 5:"
        End If

        'get Other6 field name
        sCustLabel = gf_GetSingleCustomLabelSetting("Time Entry", "Other6", "cFieldCaption", "")
        If sCustLabel <> "" Then
            hdnTEOtherCustomLabels.Value += Chr(254) & sCustLabel & " :"
        Else
            hdnTEOtherCustomLabels.Value += Chr(254) & "Custom 6:"
        End If

        sCustLabel = ""

        'get Other1 field name
        sCustLabel = gf_GetSingleCustomLabelSetting("Expense Log", "Other1", "cFieldCaption", "")
        ' Same six-entry layout for the expense log captions; only the first entry assigns, the
        ' rest append.
        If sCustLabel <> "" Then
            hdnELOtherCustomLabels.Value = sCustLabel & " :"
        Else
            hdnELOtherCustomLabels.Value = "Custom 1:"
        End If

        'get Other2 field name
        sCustLabel = gf_GetSingleCustomLabelSetting("Expense Log", "Other2", "cFieldCaption", "")
        If sCustLabel <> "" Then
            hdnELOtherCustomLabels.Value += Chr(254) & sCustLabel & " :"
        Else
            hdnELOtherCustomLabels.Value += Chr(254) & "Custom 2:"
        End If

        'get Other3 field name
        sCustLabel = gf_GetSingleCustomLabelSetting("Expense Log", "Other3", "cFieldCaption", "")
        If sCustLabel <> "" Then
            hdnELOtherCustomLabels.Value += Chr(254) & sCustLabel & " :"
        Else
            hdnELOtherCustomLabels.Value += Chr(254) & "Custom 3:"
        End If

        'get Other4 field name
        sCustLabel = gf_GetSingleCustomLabelSetting("Expense Log", "Other4", "cFieldCaption", "")
        If sCustLabel <> "" Then
            hdnELOtherCustomLabels.Value += Chr(254) & sCustLabel & " :"
        Else
            hdnELOtherCustomLabels.Value += Chr(254) & "Custom 4:"
        End If

        'get Other5 field name
        sCustLabel = gf_GetSingleCustomLabelSetting("Expense Log", "Other5", "cFieldCaption", "")
        If sCustLabel <> "" Then
            hdnELOtherCustomLabels.Value += Chr(254) & sCustLabel & " :"
        Else
            hdnELOtherCustomLabels.Value += Chr(254) & "Custom 5:"
        End If

        'get Other6 field name
        sCustLabel = gf_GetSingleCustomLabelSetting("Expense Log", "Other6", "cFieldCaption", "")
        If sCustLabel <> "" Then
            hdnELOtherCustomLabels.Value += Chr(254) & sCustLabel & " :"
        Else
            hdnELOtherCustomLabels.Value += Chr(254) & "Custom 6:"
        End If
    End Sub

    ''' <summary>
    ''' Any exception here is traced and reported to the user with a message; the pickers are left
    ''' as they were.
    ''' </summary>
    Private Sub fp_FillFromToCombos()
        Try
            Dim dtCustom As DataTable = New DataTable
            Dim dtUseraddress As DataTable = New DataTable
            ' If no View By item is selected, SelectedItem is Nothing and the resulting exception
            ' lands in the Catch below.
            Dim sViewBy As String = cmbViewBy.SelectedItem.Text

            'Added dataValue Field So when adding change run time i would get the ID not the text field again for Customers Dev-2944
            cmbFrom.DataValueField = "ID"
            ' Text and value both use the composed ID column, so an item's text and value are the
            ' same "ProjectID |. ProjectName |. ClientID" string.
            cmbFrom.DataTextField = "ID"
            cmbTo.DataValueField = "ID"
            cmbTo.DataTextField = "ID"
            blnFilter = chkFilters.Checked

            ' Only the projects view (the project label plus "s") loads rows; any other view
            ' leaves dtCustom as an empty table.
            Select Case sViewBy
                Case Session("gs_Project_CusLabels_0") & "s"
                    dtCustom = ff_Build_ddTables("Projects", blnFilter, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
            End Select

            ' Nothing about the pickers changes unless Session("SessionExpired") is the string
            ' "False".
            If Session("SessionExpired") = "False" Then
                ' Indexes 3, 4 and 6 show the dropdowns bound to dtCustom; every other index shows
                ' the textboxes with list buttons and empties the dropdowns so no stale selection
                ' survives.
                If cmbViewBy.SelectedIndex = 3 Or cmbViewBy.SelectedIndex = 4 Or cmbViewBy.SelectedIndex = 6 Then
                    cmbFrom.Visible = True
                    cmbTo.Visible = True
                    txtTo.Visible = False
                    txtFrom.Visible = False
                    imgListFrom.Visible = False
                    imgListTo.Visible = False
                    cmbFrom.DataSource = dtCustom
                    cmbFrom.DataBind()
                    cmbTo.DataSource = dtCustom
                    cmbTo.DataBind()
                    cmbFrom.Focus()
                Else
                    txtTo.Visible = True
                    txtFrom.Visible = True
                    cmbFrom.Visible = False
                    cmbTo.Visible = False
                    imgListFrom.Visible = True
                    imgListTo.Visible = True
                    cmbFrom.Items.Clear()
                    cmbTo.Items.Clear()
                    cmbFrom.SelectedIndex = -1
                    cmbTo.SelectedIndex = -1
                    txtFrom.Focus()
                End If
            End If
        Catch ex As Exception
            ' The alert is registered under a fixed key, so ASP.NET emits it once per page even if
            ' this runs twice in a request.
            System.Diagnostics.Trace.TraceError(ex.ToString())
            ClientScript.RegisterStartupScript(Me.GetType(), "FillFromToCombosError", "alert('The project list could not be loaded.');", True)
        End Try
    End Sub

    Private Function ff_Build_ddTables(ByVal pTableName As String, ByVal FiltersOn As Boolean, ByVal pUserID As String, _
                                             ByVal MaxRecords As Integer, ByVal pDataProvider As String, ByRef CN As OleDbConnection) As DataTable

        Dim SqlCustomerSQL As String = String.Empty
        ' The function-name variable starts as an empty table and is what Exit Function returns
        ' below.
        ff_Build_ddTables = New DataTable

        Select Case pTableName
            Case "Projects"
                'Changed ProjectID to Filed ids so that it will use the Text field in its twin stems Dev:2944
                If pDataProvider = "JET" Then
                    ' JET's ISNULL takes one argument, hence IIF(ISNULL(x),'',x); other providers
                    ' use ISNULL(x,''). Both yield the same ID, e.g. ProjectID "P1", null name and
                    ' ClientID "C9" give "P1 |.  |. C9".
                    SqlCustomerSQL = "SELECT ProjectID + ' |. ' + IIF(ISNULL(ProjectName),'',ProjectName) + ' |. ' + IIF(ISNULL(ClientID),'',ClientID)  as ID, ProjectName,ClientID, EmployeeID FROM Project "
                Else
                    SqlCustomerSQL = "SELECT ProjectID + ' |. ' + ISNULL(ProjectName,'') + ' |. ' + ISNULL(ClientID,'')  as ID , ProjectName,ClientID,EmployeeID FROM Project "
                End If
                ' Only active projects are listed, ordered by ProjectID.
                SqlCustomerSQL += "WHERE ((ProjectStatus = 'Active')) "
                SqlCustomerSQL += "ORDER BY ProjectID;"


                ff_Build_ddTables = gf_GetDataTable(CN, SqlCustomerSQL, 0, 10, MaxRecords, True)
                ' The table is also stored in Session("RevEmpTable"), replacing whatever was
                ' there.
                Session("RevEmpTable") = ff_Build_ddTables
                Exit Function


            Case Else
                ' Any table name other than "Projects" returns Nothing.
                Return Nothing
        End Select
    End Function

    Private Sub fp_SetDateToToday(ByVal ddMM As DropDownList, ByVal ddDD As DropDownList, ByVal ddYY As DropDownList)
        ' SelectedValue matches item values as strings, so the lists need unpadded numbers (3, not
        ' 03) and a four-digit year; a value with no matching item throws
        ' ArgumentOutOfRangeException.
        ddMM.SelectedValue = Today.Month
        ddDD.SelectedValue = Today.Day
        ddYY.SelectedValue = Today.Year
    End Sub

    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        ' The pickers are rebuilt first so the list-button wiring and the later steps see the new
        ' View By mode.
        fp_FillFromToCombos()
        fp_setListAttributes()
        fp_SetCustomLabelsViewBy()
        fp_PopulateTEReviewerGrid(0, True)
        HidenFocus.Value = ""
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' PreRender runs after postback event handlers, so the attributes reflect the checkbox and
        ' View By values those handlers left.
        fp_SetControlAttributes()
    End Sub

    Private Sub fp_SetControlAttributes()
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_center_time_expense_tab.htm',false)")
        fp_setListAttributes()
        ' Printing is disabled only when both the time-entry and expense-log print rights are
        ' False; if either is granted the link is left as it was.
        If Session("giTEAllowPrintPC") = False And Session("giELAllowPrintPC") = False Then
            lnkPrint.Enabled = False
        End If
        lnkShowFilters.Attributes.Add("onclick", "javascript:return CatchShowFiltersClick(this);")
        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this);")
        txtMemo.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")
    End Sub
    Private Sub fp_setListAttributes()
        Dim sViewBy As String
        blnFilter = chkFilters.Checked
        sViewBy = cmbViewBy.SelectedItem.Text
        Select Case sViewBy
            ' Only the projects view wires the list buttons; in other views their onclick is left
            ' as it was.
            Case Session("gs_Project_CusLabels_0") & "s"
                ' The picker URL carries the filter checkbox as "True" or "False" plus the two
                ' ViewState flags, and reqtextbxName tells the list window which textbox to fill.
                imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtFrom&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & Me.ViewState("giAllowViewManagedOnlyRevwr") & "&pAllowViewTEExpOfProjsIManage=" & Me.ViewState("giViewTEndExpForProjsImanage") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
                imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtTo&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & Me.ViewState("giAllowViewManagedOnlyRevwr") & "&pAllowViewTEExpOfProjsIManage=" & Me.ViewState("giViewTEndExpForProjsImanage") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        End Select
    End Sub

    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        Dim sErrorAccessLevel As String
        Dim i As Short
        Dim k As Short
        Dim arrEvalRights(41) As Byte
        Dim iPrExSec() As Byte
        '***********************************************************************************************
        '*  First initialize the TimeCard access/rights to 1 (Yes) as the Lowest level is a clerk who can do everything
        '***********************************************************************************************
        Session("giAllowToUseTCPC") = True
        ' Every right starts granted and the code below only revokes, so a Supervisor, or any user
        ' while gb_SecurityOn is not True, keeps full access. The exception is gi_TEHideCostRates,
        ' an inverted flag that starts False.
        Session("giTEAllowUpdatePC") = True
        Session("giTEAllowDeletePC") = True
        Session("giTEAllowAddNewPC") = True
        Session("giTERUDNUrTEs") = True
        Session("giAllowToApproveTEs") = True
        Session("giAllowBN_NBPC") = True
        Session("giTEAllowPrintPC") = True
        Session("giTEAdjustDateBeyondSystemSettingsPC") = True
        Session("gi_TEAllowBilledEditPC") = True
        Session("giTEAllowMemoPC") = True
        Session("gi_TEShowBill_CostRatesPC") = True
        Me.ViewState("gi_TEHideCostRates") = False
        Session("gi_TEAllowPostedEditPC") = True
        Session("gi_TEAllowDescriptionEditPC") = True
        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("gi_TEAllow_OTPC") = True
        Session("giTEAccesTopEvalPC") = True
        Session("gi_TEAllowApproveOwnTime") = True
        Session("TEAllowReadPC") = True 'Read in Transactions
        Me.ViewState("gi_TEShowWUDPC") = True
        Me.ViewState("gi_TEShowClassification") = True
        Me.ViewState("gi_TEAllowAccessToOtherFields") = {"True", "True", "True", "True", "True", "True"}
        '***********************************************************************************************
        '*  Next find out if user is Supervisor or not.
        '*  If notthen turn each of the array rights into a 0 (No) if the User Setup has restricted them
        '***********************************************************************************************

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            ' This early exit also skips the project-control section, leaving
            ' gi_AllowProjectControl untouched.
            Exit Sub
        End If

        For k = 0 To arrEvalRights.Length - 1
            ' All 42 slots default to 1, so slots past the end of a short setting string stay
            ' granted.
            arrEvalRights(k) = "1"
        Next k
        sErrorAccessLevel = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True, False)
        ' Empty fields become "1". Replace does not rescan text it just inserted, so "|||" becomes
        ' "|1||" after one pass and needs another; hence the repeated passes.
        sErrorAccessLevel = sErrorAccessLevel.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        If Left(sErrorAccessLevel, 1) = "|" Then
            ' Mid drops both the first and last character, so "|0|1|1|" becomes "0|1|1"; a
            ' trailing pipe is assumed.
            sErrorAccessLevel = Mid(sErrorAccessLevel, 2, sErrorAccessLevel.Length - 2)
        End If
        i = 0
        ' Reading every second character assumes single-character fields: "0|1|1" fills slots 0, 1
        ' and 2 with 0, 1 and 1.
        For k = 0 To Len(Trim(sErrorAccessLevel)) - 1 Step 2
            Try
                ' The slot is reset to 1 before the read, so a character that will not convert to
                ' Byte leaves the right granted. Fields beyond slot 41 throw in both Try blocks
                ' and are silently ignored.
                arrEvalRights(i) = CByte("1")
            Catch
            End Try
            Try
                arrEvalRights(i) = sErrorAccessLevel.Substring(k, 1)
            Catch
            End Try
            i += 1
        Next k

        ' Parsed values are applied only when security is on. Each 0 revokes the matching right,
        ' except slot 26, where a 1 sets the hide-cost-rates flag.
        If Session("gb_SecurityOn") = True Then
            If (arrEvalRights(0) = 0) Then Session("giAllowToUseTCPC") = False
            If (arrEvalRights(1) = 0) Then Session("giTEAllowUpdatePC") = False
            If (arrEvalRights(2) = 0) Then Session("giTEAllowDeletePC") = False
            If (arrEvalRights(3) = 0) Then Session("giTEAllowAddNewPC") = False
            If (arrEvalRights(4) = 0) Then Session("giTERUDNUrTEs") = False
            If (arrEvalRights(6) = 0) Then Session("giAllowToApproveTEs") = False
            If (arrEvalRights(7) = 0) Then Session("giAllowBN_NBPC") = False
            If (arrEvalRights(9) = 0) Then Session("giTEAccesTopEvalPC") = False

            If (arrEvalRights(10) = 0) Then Session("giTEAllowPrintPC") = False
            If (arrEvalRights(12) = 0) Then Session("giTEAdjustDateBeyondSystemSettingsPC") = False
            If (arrEvalRights(13) = 0) Then Session("gi_TEAllowBilledEditPC") = False
            If (arrEvalRights(14) = 0) Then Session("giTEAllowMemoPC") = False

            If (arrEvalRights(15) = 0) Then Session("gi_TEShowBill_CostRatesPC") = False
            If (arrEvalRights(16) = 0) Then Session("gi_TEAllowPostedEditPC") = False
            If (arrEvalRights(17) = 0) Then Session("gi_TEAllowDescriptionEditPC") = False
            If (arrEvalRights(18) = 0) Then Session("gi_TEAllow_RUD_EmpMNGR") = False
            If (arrEvalRights(19) = 0) Then Session("gi_TEAllow_OTPC") = False
            If (arrEvalRights(21) = 0) Then Session("gi_TEAllowApproveOwnTime") = False
            If (arrEvalRights(23) = 0) Then Me.ViewState("gi_TEShowWUDPC") = False
            If (arrEvalRights(26) = 1) Then Me.ViewState("gi_TEHideCostRates") = True
            If (arrEvalRights(27) = 0) Then Me.ViewState("gi_TEShowClassification") = False
            ' The Other-field flags are stored as the string "False", matching the string array
            ' built above.
            If (arrEvalRights(28) = 0) Then Me.ViewState("gi_TEAllowAccessToOtherFields")(0) = "False"
            If (arrEvalRights(29) = 0) Then Me.ViewState("gi_TEAllowAccessToOtherFields")(1) = "False"
            If (arrEvalRights(30) = 0) Then Me.ViewState("gi_TEAllowAccessToOtherFields")(2) = "False"

            If (arrEvalRights(39) = 0) Then Me.ViewState("gi_TEAllowAccessToOtherFields")(3) = "False"
            If (arrEvalRights(40) = 0) Then Me.ViewState("gi_TEAllowAccessToOtherFields")(4) = "False"
            If (arrEvalRights(41) = 0) Then Me.ViewState("gi_TEAllowAccessToOtherFields")(5) = "False"

            ' Read access in transactions is removed when either the time-card usage right or
            ' Session("MainSecurity_TC") is False.
            If Session("giAllowToUseTCPC") = False Or Session("MainSecurity_TC") = False Then
                Session("TEAllowReadPC") = False
            End If
        End If ' Session("gb_SecurityOn") = True THEN


        '***********************************************************************************************
        '*  Now the project control access levels.
        '*  First initialize the access/rights to 1 (Yes)
        '***********************************************************************************************
        ReDim iPrExSec(4)

        For k = 0 To iPrExSec.Length - 1
            ' The five project-control slots default to 1 and are parsed from security setting 31
            ' with the same rules as above.
            iPrExSec(k) = "1"
        Next k
        sErrorAccessLevel = gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True, False)
        sErrorAccessLevel = sErrorAccessLevel.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        If Left(sErrorAccessLevel, 1) = "|" Then
            sErrorAccessLevel = Mid(sErrorAccessLevel, 2, sErrorAccessLevel.Length - 2)
        End If

        i = 0
        For k = 0 To Len(Trim(sErrorAccessLevel)) - 1 Step 2
            Try
                iPrExSec(i) = CByte("1")
            Catch
            End Try
            Try
                iPrExSec(i) = sErrorAccessLevel.Substring(k, 1)
            Catch
            End Try
            i += 1
        Next k

        ' A 0 in either of the first two slots clears gi_AllowProjectControl. It is never set True
        ' here, so otherwise the key keeps its earlier value.
        If iPrExSec(0) = 0 Then Session("gi_AllowProjectControl") = False
        If iPrExSec(1) = 0 Then Session("gi_AllowProjectControl") = False
    End Sub

End Class
