' Loads display captions for the employee page's configurable fields and applies them to its
' labels, and sets which navigation and permission controls are usable. fp_GetEmployeeCustomLabel
' first writes default captions into session keys, then overrides them from CustomLabel rows for
' the Employee table. It then copies each non-empty caption onto its matching label with a colon
' appended. The same session keys carry the captions, and the ProOther1Type to ProOther5Type keys
' carry the types of the five Other fields. fp_HideShowControls reads the session edit mode and
' user values to toggle links and checkboxes.
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Public Class Employee_EmployeeView
    Inherits BasePage

	Private Sub fp_GetEmployeeCustomLabel()
		Dim sSql As String = ""
		Dim rdoData As System.Data.IDataReader = Nothing
		Dim sFieldName As String

		' Defaults are written before the query so every label still gets a caption when no row
		' matches or the query fails.
		Session("gs_Employee_CusLabels_1") = "Custom 1"
		Session("gs_Employee_CusLabels_2") = "Custom 2"
		Session("gs_Employee_CusLabels_3") = "Custom 3"
		Session("gs_Employee_CusLabels_4") = "Custom 4"
		Session("gs_Employee_CusLabels_5") = "Custom 5"
        Session("gs_Employee_CusLabels_6") = "Ded Amt 1"
        Session("gs_Employee_CusLabels_7") = "Ded Amt 2"
        Session("gs_Employee_CusLabels_8") = "Custom Hours 1"
        Session("gs_Employee_CusLabels_9") = "Custom Hours 2"
        Session("gs_Employee_CusLabels_10") = "State"
        Session("gs_Employee_CusLabels_11") = "Zip"
        Session("gs_Employee_CusLabels_12") = "Pension"
        Session("gs_Employee_CusLabels_13") = "SSN"

        ' The field types are cleared so a type kept in session from an earlier call does not
        ' survive when the matching row is absent.
        Session("ProOther1Type") = ""
        Session("ProOther2Type") = ""
        Session("ProOther3Type") = ""
        Session("ProOther4Type") = ""
        Session("ProOther5Type") = ""

		sSql = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel " & "WHERE cTableName = 'Employee'"

		Try

			rdoData = gf_ExecuteReader(sSql, Session("cnGlobal"))

			Do While rdoData.Read
				' Upper-casing makes the match case-insensitive, so "other1" selects the OTHER1
				' branch. Names with spaces such as "STATE LABEL" must match exactly, including
				' the space. Unmatched names are skipped, and with duplicate rows the last one
				' read wins.
				sFieldName = CType(rdoData.Item("cFieldName"), String).ToUpper()
				If sFieldName = "OTHER1" Then
					' A null caption leaves the default caption in place.
					If Not IsDBNull(rdoData.Item("cFieldCaption")) Then
						Session("gs_Employee_CusLabels_1") = rdoData.Item("cFieldCaption")
					End If
                    ' Concatenating with "" turns a DBNull type into an empty string. Only the
                    ' five Other fields record a type.
                    Session("ProOther1Type") = rdoData.Item("cFieldType") & ""
                ElseIf sFieldName = "OTHER2" Then
                    If Not IsDBNull(rdoData.Item("cFieldCaption")) Then
						Session("gs_Employee_CusLabels_2") = rdoData.Item("cFieldCaption")
					End If
                    Session("ProOther2Type") = rdoData.Item("cFieldType") & ""
                ElseIf sFieldName = "OTHER3" Then
                    If Not IsDBNull(rdoData.Item("cFieldCaption")) Then
						Session("gs_Employee_CusLabels_3") = rdoData.Item("cFieldCaption")
					End If
                    Session("ProOther3Type") = rdoData.Item("cFieldType") & ""
                ElseIf sFieldName = "OTHER4" Then
                    If Not IsDBNull(rdoData.Item("cFieldCaption")) Then
						Session("gs_Employee_CusLabels_4") = rdoData.Item("cFieldCaption")
					End If
                    Session("ProOther4Type") = rdoData.Item("cFieldType") & ""
                ElseIf sFieldName = "OTHER5" Then
                    If Not IsDBNull(rdoData.Item("cFieldCaption")) Then
						Session("gs_Employee_CusLabels_5") = rdoData.Item("cFieldCaption")
					End If
                    Session("ProOther5Type") = rdoData.Item("cFieldType") & ""
                ElseIf sFieldName = "DEDUCT1AMT" Then
                    If Not IsDBNull(rdoData.Item("cFieldCaption")) Then
                        Session("gs_Employee_CusLabels_6") = rdoData.Item("cFieldCaption")
                    End If
                ElseIf sFieldName = "DEDUCT2AMT" Then
                    If Not IsDBNull(rdoData.Item("cFieldCaption")) Then
                        Session("gs_Employee_CusLabels_7") = rdoData.Item("cFieldCaption")
                    End If
                ElseIf sFieldName = "OTHERHRS1" Then
                    If Not IsDBNull(rdoData.Item("cFieldCaption")) Then
                        Session("gs_Employee_CusLabels_8") = rdoData.Item("cFieldCaption")
                    End If
                ElseIf sFieldName = "OTHERHRS2" Then
                    If Not IsDBNull(rdoData.Item("cFieldCaption")) Then
                        Session("gs_Employee_CusLabels_9") = rdoData.Item("cFieldCaption")
                    End If
                ElseIf sFieldName = "STATE LABEL" Then
                    If Not IsDBNull(rdoData.Item("cFieldCaption")) Then
                        Session("gs_Employee_CusLabels_10") = rdoData.Item("cFieldCaption")
                    End If
                ElseIf sFieldName = "ZIP LABEL" Then
                    If Not IsDBNull(rdoData.Item("cFieldCaption")) Then
                        Session("gs_Employee_CusLabels_11") = rdoData.Item("cFieldCaption")
                    End If
                ElseIf sFieldName = "PENSIONPERC" Then
                    If Not IsDBNull(rdoData.Item("cFieldCaption")) Then
                        Session("gs_Employee_CusLabels_12") = rdoData.Item("cFieldCaption")
                    End If
                ElseIf sFieldName = "SSN LABEL" Then
                    If Not IsDBNull(rdoData.Item("cFieldCaption")) Then
                        Session("gs_Employee_CusLabels_13") = rdoData.Item("cFieldCaption")
                    End If
                End If


            Loop

			gp_CloseReader(rdoData)

		Catch ex As Exception

			' Errors are handled without rethrowing, so execution continues to the label
			' assignments using defaults or whatever rows were read before the failure.
			gp_ExceptionHandler(ex, False, "")

		Finally
			' Finally closes the reader on the error path as well as after a normal read.
			gp_CloseReader(rdoData)
			sSql = Nothing

		End Try

		' Key _0 is never set here, so this label changes only if that session value was filled
		' elsewhere. For example, "Badge" gives "Badge ID:". Appending "" turns a missing key into
		' an empty string, which skips the assignment.
		If Session("gs_Employee_CusLabels_0") & "" <> "" Then
			lblEmpID.Text = Session("gs_Employee_CusLabels_0") & " ID:"
		End If
		' Each caption gets a colon appended, so the default "Custom 1" displays as "Custom 1:".
		If Session("gs_Employee_CusLabels_1") & "" <> "" Then
			lblEmpOther1.Text = Session("gs_Employee_CusLabels_1") & ":"
		End If
		If Session("gs_Employee_CusLabels_2") & "" <> "" Then
			lblEmpOther2.Text = Session("gs_Employee_CusLabels_2") & ":"
		End If
		If Session("gs_Employee_CusLabels_3") & "" <> "" Then
			lblEmpOther3.Text = Session("gs_Employee_CusLabels_3") & ":"
		End If
		If Session("gs_Employee_CusLabels_4") & "" <> "" Then
			lblEmpOther4.Text = Session("gs_Employee_CusLabels_4") & ":"
		End If
		If Session("gs_Employee_CusLabels_5") & "" <> "" Then
			lblEmpOther5.Text = Session("gs_Employee_CusLabels_5") & ":"
		End If
        If Session("gs_Employee_CusLabels_6") & "" <> "" Then
            lblEmpDedAmt1.Text = Session("gs_Employee_CusLabels_6") & ":"
        End If
        If Session("gs_Employee_CusLabels_7") & "" <> "" Then
            lblEmpDedAmt2.Text = Session("gs_Employee_CusLabels_7") & ":"
        End If
        If Session("gs_Employee_CusLabels_8") & "" <> "" Then
            lblEmpOtherHour1.Text = Session("gs_Employee_CusLabels_8") & ":"
        End If
        If Session("gs_Employee_CusLabels_9") & "" <> "" Then
            lblEmpOtherHour2.Text = Session("gs_Employee_CusLabels_9") & ":"
        End If
        If Session("gs_Employee_CusLabels_10") & "" <> "" Then
            lblEmpState.Text = Session("gs_Employee_CusLabels_10") & ":"
        End If
        If Session("gs_Employee_CusLabels_11") & "" <> "" Then
            lblEmpZip.Text = Session("gs_Employee_CusLabels_11") & ":"
        End If
        If Session("gs_Employee_CusLabels_12") & "" <> "" Then
            lblEmpPension.Text = Session("gs_Employee_CusLabels_12") & ":"
        End If
        ' Because caption 13 starts as "SSN", this block runs unless the database supplied an
        ' empty caption. In that case the two currency labels below are also left unchanged.
        If Session("gs_Employee_CusLabels_13") & "" <> "" Then
            lblEmpSS.Text = Session("gs_Employee_CusLabels_13") & ":"

            ' The configured currency symbol is appended to the column captions, so a symbol "$"
            ' gives "Amount $".
            Label54.Text = "Amount " & gs_decCurrSym
            Label58.Text = "Margin " & gs_decCurrSym

        End If

	End Sub

	Private Sub fp_HideShowControls()
		' Only the exact mode "Edit" shows the attach, next and previous links. Any other value,
		' or a missing one, hides them.
		If Session("EmpMode") = "Edit" Then
			lnkAttachFiles.Visible = True
			lnkNext.Visible = True
			lnkPrevious.Visible = True
		Else
			lnkAttachFiles.Visible = False
			lnkNext.Visible = False
			lnkPrevious.Visible = False
		End If

		' The session value is implicitly converted to Boolean to decide whether cloning is
		' allowed.
		lnkClone.Enabled = Session("AllowAddNew_Emp")

		' UCase makes the comparison case-insensitive, so only the user ID "supervisor" in any
		' casing may change the web-user checkbox.
		If UCase(Session("gs_UserID")) = "SUPERVISOR" Then
			chkWebUser.Enabled = True
		Else
			chkWebUser.Enabled = False
		End If

    End Sub

 End Class
