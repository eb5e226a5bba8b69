Partial Class ProjectCenter_frmProjectCenterListView
    Inherits BasePage

#Region " Variables and Constants "

#End Region

#Region " Functions "

#Region " Get setting "

    ''' <summary>
    ''' Loads this user's saved list settings into the session, the page fields and the controls.
    ''' Settings that need the user id are read for the upper-cased id. The sort setting, defaulting
    ''' to ProjectID, is kept in session as a complete clause starting with " ORDER BY ". Any
    ''' exception is swallowed, so a failing read leaves that setting and all the ones after it at
    ''' their current values.
    ''' </summary>
    Private Sub fp_GetProjectSettings()
        Try
            Session("projcenter_OrderBy") = " ORDER BY " & _
                                         gf_GetSettings(Session("cnGlobal"), "PROJ_GRID_SORTFLD", "ProjectID", True, Session("gs_UserID").ToUpper)
            fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"))

            ' The setting comes back as text and is converted to Boolean by assignment; the
            ' default "0" converts to False, leaving the box unchecked.
            chkShowActive.Checked = gf_GetSettings(Session("cnGlobal"), "SHOW_ACTIVE_PROJECT", "0", True, Session("gs_UserID").ToUpper)
            ' The current SelectedIndex is passed as the default, so the dropdown stays as it is
            ' when the user has no saved value; an index out of range throws and is swallowed.
            ddRows.SelectedIndex = gf_GetSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_PROJECT", CStr(ddRows.SelectedIndex), True, Session("gs_UserID").ToUpper)
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " Get Employee Security "
    ''' <summary>
    ''' Turns the stored privilege string for UID into per-feature Boolean session flags. Every flag
    ''' starts True, so when security is off or the user is SUPERVISOR, all features are allowed.
    ''' Otherwise each single-character field of the settings string fills one slot of
    ''' abytPrivilege, and a slot holding 0 turns its flag off.
    ''' </summary>
    Private Sub fp_GetProjectSecurity(ByVal UID As String)
        Dim securitysetting As String = ""
        Dim lintPosition As Short
        Dim i As Short
        ' Sixteen slots, 0 to 15, each set to 1 by converting the string "1" to Byte; any slot the
        ' settings string does not reach stays allowed.
        Dim abytPrivilege(15) As Byte
        For i = 0 To abytPrivilege.Length - 1
            abytPrivilege(i) = "1"
        Next

        Session("AllowToUse_Proj") = True
        Session("AllowUpdate_Proj") = True
        Session("AllowDelete_Proj") = True
        Session("AllowAddNew_Proj") = True
        Session("AllowReadUpdateDeleteAll_Proj") = True
        Session("AllowGroupToUse_Proj") = True
        Session("AllowGroupUpdate_Proj") = True
        Session("AllowGroupDelete_Proj") = True
        Session("AccessToAccTab_Proj") = True
        Session("AllowSetBillingInfo_Proj") = True
        Session("AccessToDetailTab_Proj") = True
        Session("Show_Proj_History") = True
        Session("giProject_SkipEmployeeControl") = True
        Session("Show_ContractAmount") = True
        Try
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                ' The settings are requested with 16 and the user id against the global
                ' connection.
                securitysetting = gf_GetSecuritySettings(16, UID, Session("cnGlobal"))

                ' One Replace pass does not catch runs of empty fields, because matches cannot
                ' overlap. For example, "|||" becomes "|1||" after the first pass and "|1|1|"
                ' after the second. Repeating the pass turns each empty field into 1, which means
                ' allowed.
                securitysetting = securitysetting.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                ' Mid drops both the first and the last character. For example, "|0|1|1|" (7
                ' characters) becomes "0|1|1".
                If Left(securitysetting, 1) = "|" Then
                    securitysetting = Mid(securitysetting, 2, securitysetting.Length - 2)
                End If

                'Fill value to privilege array
                For i = 0 To Len(Trim(securitysetting)) - 1 Step 2
                    ' Fields are read two characters apart, so each field must be one character.
                    ' With "0|1|1", i takes 0, 2 and 4 and fills slots 0, 1 and 2 with 0, 1 and 1.
                    ' Past slot 15 the assignment throws and is swallowed, so extra fields are
                    ' ignored.
                    Try
                        abytPrivilege(lintPosition) = "1"
                    Catch
                    End Try

                    Try
                        ' A character that cannot convert to Byte throws here; the slot keeps the
                        ' 1 written just above.
                        abytPrivilege(lintPosition) = securitysetting.Substring(i, 1)
                    Catch
                    End Try
                    ' The slot index counts fields, not characters, which is why it is kept apart
                    ' from i.
                    lintPosition += 1
                Next
                'RUN PAGE BUT SOME BUTTON OR SOME CONTROL SHOULD BE DISABLED

                If abytPrivilege(0) = 0 Then
                    Session("AllowToUse_Proj") = False   'Cannot allow to use this page
                End If
                ' This check runs only in the secured, non-SUPERVISOR branch, and it uses a
                ' session flag set elsewhere. Response.End raises an exception that reaches the
                ' Catch below, which rethrows it because security is on.
                If Session("MainSecurity_ProjectCenter") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If
                If abytPrivilege(1) = 0 Then
                    Session("AllowUpdate_Proj") = False
                End If
                If abytPrivilege(2) = 0 Then
                    Session("AllowDelete_Proj") = False
                End If
                If abytPrivilege(3) = 0 Then
                    Session("AllowAddNew_Proj") = False
                End If
                If abytPrivilege(4) = 0 Then
                    Session("AllowReadUpdateDeleteAll_Proj") = False
                End If
                If abytPrivilege(5) = 0 Then
                    Session("AllowGroupToUse_Proj") = False
                End If
                If abytPrivilege(6) = 0 Then
                    Session("AllowGroupUpdate_Proj") = False
                End If
                If abytPrivilege(7) = 0 Then
                    Session("AllowGroupDelete_Proj") = False
                End If
                ' Slots 8 and 12 are parsed but not mapped to any flag here.
                If abytPrivilege(9) = 0 Then
                    Session("AccessToAccTab_Proj") = False
                End If
                If abytPrivilege(10) = 0 Then
                    Session("AllowSetBillingInfo_Proj") = False
                End If
                If abytPrivilege(11) = 0 Then
                    Session("AccessToDetailTab_Proj") = False
                End If
                If abytPrivilege(13) = 0 Then
                    Session("Show_Proj_History") = False
                End If
                ' For the BAS and LITE flavors, employee control is always skipped, whatever slot
                ' 14 holds.
                If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                    Session("giProject_SkipEmployeeControl") = True
                Else
                    Session("giProject_SkipEmployeeControl") = (abytPrivilege(14) <> 0)
                End If
                If abytPrivilege(15) = 0 Then
                    Session("Show_ContractAmount") = False
                End If
            End If
        Catch ex As Exception
            ' Errors are rethrown only when security is on. Otherwise the all-True defaults set
            ' above remain.
            If Session("gb_SecurityOn") = True Then Throw
        End Try
    End Sub
    ''' <summary>
    ''' Shows the manager filter textbox and its button only when AllowUpdate_FilterManagers is
    ''' true. That flag is not set by fp_GetProjectSecurity, and CBool of an unset session entry is
    ''' False, so both controls stay hidden until something else sets it.
    ''' </summary>
    Private Sub fp_ImplementProjectSecurity()
        txtSelectEmp.Visible = CBool(Session("AllowUpdate_FilterManagers"))
        imgbtn_filtermanagers.Visible = CBool(Session("AllowUpdate_FilterManagers"))
    End Sub
#End Region

#Region " Get Custome Label "
    ''' <summary>
    ''' Sets default captions for the fourteen project label slots and empty field types for OTHER1
    ''' to OTHER7. It then overrides them from the project rows of CustomLabel. A row with a NULL
    ''' caption keeps the default caption. Field names are matched after ToUpper, so their case in
    ''' the table does not matter.
    ''' </summary>
    Private Sub fp_GetProjectCustomLabel()
        Dim lrdr_CoCusLabels As IDataReader = Nothing
        Dim strSQL As String = String.Empty

        '--------------------------------------------------------------
        'PMS158-Get Custom Fields
        'NOTE: This section will get the Custom Fields captions for 
        'Project Center module. Otherwise assign the default values below.
        '--------------------------------------------------------------
        'PMS150
        Session("gs_Project_CusLabels_1") = "Custom 1"
        Session("gs_Project_CusLabels_2") = "Custom 2"
        Session("gs_Project_CusLabels_3") = "Custom 3"
        Session("gs_Project_CusLabels_4") = "Custom 4"
        Session("gs_Project_CusLabels_5") = "Custom 5"
        Session("gs_Project_CusLabels_6") = "Custom 6"
        Session("gs_Project_CusLabels_7") = "Custom 7"
        Session("gs_Project_CusLabels_8") = "State"
        Session("gs_Project_CusLabels_9") = "Zip"
        Session("gs_Project_CusLabels_10") = "Main Service Tax"
        Session("gs_Project_CusLabels_11") = "Main Expense Tax"
        Session("gs_Project_CusLabels_12") = "Code"
        Session("gs_Project_CusLabels_13") = "Phase"
        Session("gs_Project_CusLabels_14") = "Due Date"

        'PMS155 -get custom labels field type to format 
        Session("ProjOther1Type") = ""
        Session("ProjOther2Type") = ""
        Session("ProjOther3Type") = ""
        Session("ProjOther4Type") = ""
        Session("ProjOther5Type") = ""
        Session("ProjOther6Type") = ""
        Session("ProjOther7Type") = ""

        ' The query is fixed text with no user input.
        strSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType " &
                 "FROM CustomLabel WHERE cTableName = 'Project'"
        Try
            lrdr_CoCusLabels = gf_ExecuteReader(strSQL, Session("cnGlobal"))
            While lrdr_CoCusLabels.Read
                Select Case CStr(lrdr_CoCusLabels("cFieldName")).ToUpper
                    Case "OTHER1"
                        If Not IsDBNull(lrdr_CoCusLabels("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_1") = lrdr_CoCusLabels("cFieldCaption")
                        End If
                        ' Appending "" turns a DBNull type into an empty string. The type is
                        ' stored even when the caption is NULL.
                        Session("ProjOther1Type") = lrdr_CoCusLabels("cFieldType") & ""
                    Case "OTHER2"
                        If Not IsDBNull(lrdr_CoCusLabels("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_2") = lrdr_CoCusLabels("cFieldCaption")
                        End If
                        Session("ProjOther2Type") = lrdr_CoCusLabels("cFieldType") & ""
                    Case "OTHER3"
                        If Not IsDBNull(lrdr_CoCusLabels("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_3") = lrdr_CoCusLabels("cFieldCaption")
                        End If
                        Session("ProjOther3Type") = lrdr_CoCusLabels("cFieldType") & ""
                    Case "OTHER4"
                        If Not IsDBNull(lrdr_CoCusLabels("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_4") = lrdr_CoCusLabels("cFieldCaption")
                        End If
                        Session("ProjOther4Type") = lrdr_CoCusLabels("cFieldType") & ""

                    Case "OTHER5"
                        If Not IsDBNull(lrdr_CoCusLabels("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_5") = lrdr_CoCusLabels("cFieldCaption")
                        End If
                        Session("ProjOther5Type") = lrdr_CoCusLabels("cFieldType") & ""
                    Case "OTHER6"
                        If Not IsDBNull(lrdr_CoCusLabels("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_6") = lrdr_CoCusLabels("cFieldCaption")
                        End If
                        Session("ProjOther6Type") = lrdr_CoCusLabels("cFieldType") & ""
                    Case "OTHER7"
                        If Not IsDBNull(lrdr_CoCusLabels("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_7") = lrdr_CoCusLabels("cFieldCaption")
                        End If
                        Session("ProjOther7Type") = lrdr_CoCusLabels("cFieldType") & ""

                    ' Matching uses the whole upper-cased name, including spaces and parentheses,
                    ' for example "MAIN SERVICE TAX (MST)". Slots 8 to 14 have captions only and
                    ' no field type.
                    Case "STATE LABEL"
                        If Not IsDBNull(lrdr_CoCusLabels("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_8") = lrdr_CoCusLabels("cFieldCaption")
                        End If

                    Case "ZIP LABEL"
                        If Not IsDBNull(lrdr_CoCusLabels("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_9") = lrdr_CoCusLabels("cFieldCaption")
                        End If

                    Case "MAIN SERVICE TAX (MST)"
                        If Not IsDBNull(lrdr_CoCusLabels("cFieldCaption")) Then
                            'PMS91
                            Session("gs_Project_CusLabels_10") = lrdr_CoCusLabels("cFieldCaption")
                        End If

                    Case "MAIN EXPENSE TAX (MET)"
                        If Not IsDBNull(lrdr_CoCusLabels("cFieldCaption")) Then
                            'PMS91
                            Session("gs_Project_CusLabels_11") = lrdr_CoCusLabels("cFieldCaption")
                        End If

                    Case "CODE"
                        If Not IsDBNull(lrdr_CoCusLabels("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_12") = lrdr_CoCusLabels("cFieldCaption")
                        End If
                    Case "PHASE"
                        If Not IsDBNull(lrdr_CoCusLabels("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_13") = lrdr_CoCusLabels("cFieldCaption")
                        End If
                    Case "DUE DATE"
                        If Not IsDBNull(lrdr_CoCusLabels("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_14") = lrdr_CoCusLabels("cFieldCaption")
                        End If
                End Select
            End While
            Call gp_CloseReader(lrdr_CoCusLabels)
        Catch ex As Exception
            ' Captions already assigned before the failure keep their new values; the rest keep
            ' the defaults.
            Call gp_ExceptionHandler(ex)
        Finally
            ' Runs on both paths, so the reader is also closed when Read or a session write
            ' throws.
            Call gp_CloseReader(lrdr_CoCusLabels)
            strSQL = Nothing
        End Try
    End Sub
#End Region

#Region " Control Attributes "

    Private Sub fp_ControlAttributes()

    End Sub
#End Region

    ''' <summary>
    ''' Fills and binds the project grid for one page. PageNumber defaults to 0. The page size comes
    ''' from ddRows, and the record cap from fs_MaxRecords, which fp_GetProjectSettings assigns. A
    ''' page-size value above 32767 makes CShort throw OverflowException. fdt must be loaded before
    ''' the comparison, binding and ID copy steps that follow, so the order of the calls matters.
    ''' </summary>
    Private Sub fp_PopulateProjectGrid(Optional ByVal PageNumber As Integer = 0)
        ' The built SQL is saved in session as pfs_sSQL and read back from there for the query.
        Session("pfs_sSQL") = fp_GetProjectGridSQL(PageNumber)
        fdt = gf_GetDataTable(Session("cnGlobal"), Session("pfs_sSQL"), CShort(PageNumber), CShort(ddRows.SelectedValue), fs_MaxRecords, True)
        Call fp_ComparisonDataTable(CStr(Session("comp_table")))
        Call gp_BindGrid(gridProject, fdt)
        Call fp_CopyProjectIDToTempTable(fdt)
        Call fp_EfficiencyGridProjects()
    End Sub
#End Region
End Class
