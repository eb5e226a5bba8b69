' Members that Vendor_VendorEdit's pieces call and that none of them holds, written from their
' callers; fp_GetVendorCustomLabel is the vendor list's own (Vendor.aspx.vb), and
' fp_HideShowControls and fp_GetEmployeeSettings follow the employee form's, which this form
' mirrors.
Partial Class Vendor_VendorEdit

    ' The panel that PanelToShow names: the tab buttons post 1 general, 2 rates, 3 detail,
    ' 4 account.
    Private Enum eRefreshPanelNames
        ''' <summary>
        ''' Only the Account member is declared here; its value 4 is what the Account tab button
        ''' writes into PanelToShow.
        ''' </summary>
        tmAcctDet = 4
    End Enum

    ' The entry type that the to-do list takes for a vendor (its suppliers row).
    Private Enum eEntryType
        ''' <summary>
        ''' The value 1 matches the EntryType=1 that fp_ControlAttributes puts in the TasksNew.aspx
        ''' link.
        ''' </summary>
        VendorNewEdit = 1
    End Enum

    ' Slot 0 of a module's security string: access to the module.
    Private Enum eSecurityOptionType
        ModuleSecurityLevel = 0
    End Enum

    ' The Security module's slot that lets a user change a vendor's security profile: its
    ' "Allow Update".
    Private Enum SecuritySubModules
        Vendors = 1
    End Enum

    ''' <summary>
    ''' Runs on the page's current session state. Any mode other than exactly "Edit", including a
    ''' missing entry, hides the three links.
    ''' </summary>
    Private Sub fp_HideShowControls()
        ' The attachment and navigation links show only for a vendor being edited.
        If Session("EmpMode") = "Edit" Then
            lnkAttachFiles.Visible = True
            lnkNext.Visible = True
            lnkPrevious.Visible = True
        Else
            lnkAttachFiles.Visible = False
            lnkNext.Visible = False
            lnkPrevious.Visible = False
        End If

        ' This works alongside fp_ControlAttributes, which removes the Clone link's click handler
        ' under the same session flag. Here the link is also disabled, not only made inert.
        lnkClone.Enabled = Session("AllowAddNew_Vendor")

        ' The match is case-insensitive, so "supervisor" also qualifies. fp_GeneralUpdate refuses
        ' this name as a login, so no vendor login can take it.
        If UCase(Session("gs_UserID")) = "SUPERVISOR" Then
            chkWebUser.Enabled = True
        Else
            chkWebUser.Enabled = False
        End If
    End Sub

    Private Sub fp_GetEmployeeSettings()
        ' Builds a complete ORDER BY clause from the per-user EMP_GRID_SORTFLD setting, with
        ' EmployeeID passed as the default column. For example, a stored value of EmpLName gives
        ' "ORDER BY EmpLName".
        Session("fs_EmpOrderBy") = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_GRID_SORTFLD", "EmployeeID", True, Session("gs_UserID").ToUpper)
        ' MAX_RECORDS is read with the session's MaximumRecords passed as the fallback value.
        fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")
    End Sub

    ''' <summary>
    ''' Resets twelve caption slots and five field types to their defaults, then overwrites them
    ''' from each CustomLabel row for the Vendor table. A field with no row, or with a null caption,
    ''' keeps its default text.
    ''' </summary>
    Private Sub fp_GetVendorCustomLabel()
        Dim ls_SQLstring As String
        Dim dr As IDataReader = Nothing
        Dim ls_CustomField As String
        Session("gs_Vendor_CusLabels_1") = "Custom 1"
        Session("gs_Vendor_CusLabels_2") = "Custom 2"
        Session("gs_Vendor_CusLabels_3") = "Custom 3"
        Session("gs_Vendor_CusLabels_4") = "Custom 4"
        Session("gs_Vendor_CusLabels_5") = "Custom 5"
        Session("gs_Vendor_CusLabels_6") = "Ded Amt 1"
        Session("gs_Vendor_CusLabels_7") = "Ded Amt 2"
        Session("gs_Vendor_CusLabels_8") = "Other Hours 1"
        Session("gs_Vendor_CusLabels_9") = "Other Hours 2"
        Session("gs_Vendor_CusLabels_10") = "State"
        Session("gs_Vendor_CusLabels_11") = "Zip"
        Session("gs_Vendor_CusLabels_12") = "Pension"
        ' The types are cleared on each call, so a type read in an earlier call does not survive
        ' when its row is gone.
        Session("VenOther1Type") = ""
        Session("VenOther2Type") = ""
        Session("VenOther3Type") = ""
        Session("VenOther4Type") = ""
        Session("VenOther5Type") = ""

        ls_SQLstring = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Vendor'"

        Try
            dr = gf_ExecuteReader(ls_SQLstring, CType(Session("cnGlobal"), OleDbConnection))

            Do While dr.Read()
                ' The field name is upper-cased, so a row stored as "other1" still matches OTHER1.
                ' A null cFieldName fails this cast and jumps to the Catch, leaving the labels
                ' read so far in place.
                ls_CustomField = CType(dr("cFieldName"), String).ToUpper
                Select Case ls_CustomField
                    Case "OTHER1"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_1") = dr("cFieldCaption")
                        End If
                        ' Concatenating with an empty string turns a DBNull type into "". Only the
                        ' five Other fields record a type; the remaining cases change the caption
                        ' only.
                        Session("VenOther1Type") = dr("cFieldType") & ""
                    Case "OTHER2"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_2") = dr("cFieldCaption")
                        End If
                        Session("VenOther2Type") = dr("cFieldType") & ""
                    Case "OTHER3"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_3") = dr("cFieldCaption")
                        End If
                        Session("VenOther3Type") = dr("cFieldType") & ""
                    Case "OTHER4"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_4") = dr("cFieldCaption")
                        End If
                        Session("VenOther4Type") = dr("cFieldType") & ""

                    Case "OTHER5"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_5") = dr("cFieldCaption")
                        End If
                        Session("VenOther5Type") = dr("cFieldType") & ""
                    Case "DEDUCT1AMT"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_6") = dr("cFieldCaption")
                        End If
                    Case "DEDUCT2AMT"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_7") = dr("cFieldCaption")
                        End If
                    Case "OTHERHRS1"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_8") = dr("cFieldCaption")
                        End If
                    Case "OTHERHRS2"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_9") = dr("cFieldCaption")
                        End If
                    ' These two names contain a space, so the stored cFieldName must match them
                    ' including that space.
                    Case "STATE LABEL"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_10") = dr("cFieldCaption")
                        End If
                    Case "ZIP LABEL"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_11") = dr("cFieldCaption")
                        End If
                    Case "PENSIONPERC"
                        If Not IsDBNull(dr("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_12") = dr("cFieldCaption")
                        End If
                End Select
            Loop

            gp_CloseReader(dr)
        Catch ex As Exception
            ' The error is handled here and not rethrown, so the page goes on with the default or
            ' partly read labels.
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' The Finally closes the reader even when Read or a cast throws partway through the
            ' loop.
            gp_CloseReader(dr)
            ls_SQLstring = Nothing
        End Try

    End Sub

End Class
