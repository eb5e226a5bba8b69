' Builds the tab strip and record paging for a project details page. fp_ProcessControlData loads
' one Project row by ID into labels, the memo, the hidden project ID and session keys. The
' Previous and Next handlers move a ViewState row index through a DataTable of project IDs kept in
' session and load that row's project. They then refresh totals, tab scripts, the chart and the
' child-project check boxes. The onclick scripts from fp_ControlAttributes and Page_PreRender
' embed hdnprojid, so it must hold the current project before they run.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls



Partial Public Class ProjectCenter_frmProjectCenterDetailsView
	Inherits BasePage

	Private dt As DataTable
	''' <summary>
	''' Gets the loaded project's FSID when that column is not null, and is emptied on every reset.
	''' </summary>
	Private FSChildNodes As New ArrayList

	Protected WithEvents lbl_id As Label
	Protected WithEvents lbl_name As Label
	Protected WithEvents btnOverview As Panel
	Protected WithEvents btnTimeexpense As Panel
	Protected WithEvents btnJournal As Panel
	Protected WithEvents btndocs_files As Panel
	Protected WithEvents Lnk_assign As LinkButton
	Protected WithEvents lnkAllocate As LinkButton
	Protected WithEvents btnAccount As Panel
	Protected WithEvents lnkProjHistory As LinkButton
	Protected WithEvents lnkPrevious As LinkButton
	Protected WithEvents lnkNext As LinkButton
	Protected WithEvents pnlAccountTab As Panel
	Protected WithEvents lblNetLaborCost As TextBox
	Protected WithEvents lblExtraLaborCost As TextBox
	Protected WithEvents lblTotLbrCostAmt As TextBox
	Protected WithEvents lblNonReimbExpCost As TextBox
	Protected WithEvents lblReimbExpCost As TextBox
	Protected WithEvents lblTotExpCostAmt As TextBox
	Protected WithEvents lblTotalCost As TextBox
	Protected WithEvents chkCumulativeData As CheckBox

	''' <summary>
	''' The hidden ID is trimmed and escaped because every caller places it inside a single-quoted
	''' script literal, where a bare quote would end the string.
	''' </summary>
	Private Function fp_ProjIDForScript() As String
		Return HttpUtility.JavaScriptStringEncode(hdnprojid.Value.Trim())
	End Function

	' This method adds the various tabs to the Project details page.
	Private Sub fp_ControlAttributes()
		' Each tab script returns false so the click does not post back. Each passes setTextValue
		' its own number: 1 here, 2 time and expense, 4 journal, 3 account, 5 documents.
		btnOverview.Attributes.Add("onclick", "javascript: showPanel('pnlGeneralTab','btnOverview');setTextValue('1');return false;")
		btnTimeexpense.Attributes.Add("onclick", "javascript:openProjectcenter('frmProjCenterTimeExpense.aspx?projID=" & fp_ProjIDForScript() & "','btnTimeexpense');setTextValue('2');return false;")
		btnJournal.Attributes.Add("onclick", "javascript:openProjectcenter('frmProjCenterJournal.aspx?projID=" & fp_ProjIDForScript() & "','btnJournal');setTextValue('4');return false;")
		' The account tab gets a handler only when the session flag is True; otherwise its onclick
		' is removed, so clicking it does nothing.
		If (Session("AccessToAccTab_Proj") = True) Then
			btnAccount.Attributes.Add("onclick", "javascript: showPanel('pnlAccountTab','btnAccount');setTextValue('3'); document.getElementById('Advancedmemo').style.display = 'block'; return false;")
		Else
			btnAccount.Attributes.Remove("onclick")
		End If
		btndocs_files.Attributes.Add("onclick", "javascript:openProjectcenter('frmprojcenterdocs_files.aspx?projID=" & fp_ProjIDForScript() & "','btndocs_files');setTextValue('5');return false;")
		memoTimeStamp.Attributes.Add("onclick", "javascript:insertTimeStamp('txtMemo','" & Session("ShortDateTimePattern") & "');")
		' The cost boxes show "-" only when security is on, the user ID is not SUPERVISOR in any
		' letter case, and project setting 16 is not granted.
		If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString().ToUpper = "SUPERVISOR" AndAlso Not mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.Project, 16) Then
			lblNetLaborCost.Text = "-"
			lblExtraLaborCost.Text = "-"
			lblTotLbrCostAmt.Text = "-"
			lblNonReimbExpCost.Text = "-"
			lblReimbExpCost.Text = "-"
			lblTotExpCostAmt.Text = "-"
			lblTotalCost.Text = "-"
		End If
		txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
	End Sub

	' This method navigates to the Home page
	Private Sub fp_NavigateToHome()
		' Errors are ignored so the logout script is still registered if an earlier step fails.
		On Error Resume Next
		dt = Nothing
		MaintainScrollPositionOnPostBack = False 'on postback, stop the browser from maintaining the scroll position, so the projects list is scrolled to top when the page loads
		Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmProjectCenterDetailsView), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
	End Sub

	'-----------------------------------------------------------------------------------------------
	' Procedure:	fp_ProcessControlData
	' Purpose:	Read all data into the form.
	'-----------------------------------------------------------------------------------------------
	Private Sub fp_ProcessControlData(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")

		Dim RowID As String
		Dim dDate As Date
		Dim sMemo As String
		Dim rsTemp As IDataReader = Nothing

		' Initialise reset key fields
		If pDoReset Then
			' The new ID is stored before anything is loaded, so later tab scripts point at it
			' even when no row is found.
			hdnprojid.Value = pID

			Try
				FSChildNodes.Clear()
				Session("ProjectMode") = ""
				Session("ProjectID") = ""
				Session("pClientID") = ""
				txtMemo.Text = ""
			Catch ex As Exception
				' nothing to do

			End Try
		End If

		'----------------------------------------
		'  EXTRACT DATA
		'----------------------------------------
		If pDoFlood Then
			RowID = String.Empty
			sMemo = String.Empty

			If pID <> "" Then
				' Single quotes are doubled to keep the ID inside the SQL literal; for example,
				' A'1 becomes A''1.
				RowID = "SELECT * FROM Project WHERE ProjectID = '" & pID.Replace("'", "''") & "';"

				Try
					rsTemp = gf_ExecuteReader(RowID, Session("cnGlobal"))

					' Only the first matching row is read; when none matches, the fields keep
					' their earlier or reset values.
					If rsTemp.Read() Then

						Session("ProjectMode") = "Edit"
						Session("ProjectID_projcenter") = pID
						Session("ProjectName_projcenter") = rsTemp("ProjectName")
						lbl_id.Text = (Session("gs_Project_CusLabels_0") & " " & "ID:" & HttpUtility.HtmlEncode(pID & ""))
						lbl_name.Text = (Session("gs_Project_CusLabels_0") & " " & "Name:" & HttpUtility.HtmlEncode(Session("ProjectName_projcenter") & ""))

						txtClientAjax.Value = rsTemp("ClientID") & ""

						' The cumulative box is ticked only when ProjectStatus is exactly "Main".
						If rsTemp("ProjectStatus") = "Main" Then
							chkCumulativeData.Checked = True
						Else
							chkCumulativeData.Checked = False
						End If

						If Not IsDBNull((rsTemp("ProjectStartDate"))) Then
							dDate = rsTemp("ProjectStartDate")
						End If

						If Not IsDBNull(rsTemp("DueDate")) Then
							dDate = rsTemp("DueDate")
						End If

						sMemo = rsTemp("ProjectMemo") & ""
						If sMemo.Length > 0 Then
							' An empty memo leaves txtMemo unchanged, which after a reset means
							' blank.
							txtMemo.Text = CRTF2Text(sMemo)
						End If

						sMemo = rsTemp("MessageOnInvoice") & ""

						If Not IsDBNull(rsTemp("FSID")) Then
							FSChildNodes.Add(rsTemp("FSID"))
						End If

					End If

					gp_CloseReader(rsTemp)

				Catch ex As Exception
					gp_ExceptionHandler(ex, False, "")

				Finally
					' Closes the reader on the error path as well, where the close inside the Try
					' is skipped.
					gp_CloseReader(rsTemp) ' Just incase called from next outside try block...
					RowID = Nothing
					dDate = Nothing
					sMemo = Nothing
				End Try
			End If
		End If

	End Sub
	''' <summary>
	''' Steps one row back in the session ID list; for example, rowIndex 1 becomes 0, loads the
	''' first row and disables Previous. A negative index is clamped to 0 without loading.
	''' RowIndexForSelection drops by one unless an exception is raised first.
	''' </summary>
	Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As EventArgs)
		lnkNext.Enabled = True
		ViewState("rowIndex") = ViewState("rowIndex") - 1

		Try
			If Not Session("TempTableProjectID") Is Nothing Then
				If ViewState("rowIndex") >= 0 Then
					fp_ProcessControlData(True, True, (CType(Session("TempTableProjectID"), DataTable)).Rows(CType(ViewState("rowIndex"), Integer))(0).ToString())
					If ViewState("rowIndex") = 0 Then
						lnkPrevious.Enabled = False
					End If
				Else
					lnkPrevious.Enabled = False
					ViewState("rowIndex") = 0
				End If
			End If
			ViewState("RowIndexForSelection") = CInt(ViewState("RowIndexForSelection")) - 1

		Catch ex As Exception

		End Try

		' Runs even after a failed load, because the empty Catch swallows errors. It rebuilds
		' totals and tab scripts for the ID now in hdnprojid. The cumulative boxes are shown only
		' when fp_GetchildProjects reports child projects.
		fp_RefreshProjectTotals()
		fp_ControlAttributes()

		fp_OverviewComparionChart(False)
		Dim bHasChlidrenProjects As Boolean
		bHasChlidrenProjects = fp_GetchildProjects()
		chkCumulateOverView.Visible = bHasChlidrenProjects
		chkCumulativeData.Visible = bHasChlidrenProjects
	End Sub
	''' <summary>
	''' Steps one row forward; with five rows, rowIndex 3 becomes 4, loads the last row and disables
	''' Next because 4 &gt;= 5 - 1. Past the end, the index is moved back and Next is disabled.
	''' </summary>
	Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As EventArgs)
		lnkPrevious.Enabled = True
		ViewState("rowIndex") = ViewState("rowIndex") + 1

		Try
			If Not Session("TempTableProjectID") Is Nothing Then
				If ViewState("rowIndex") < (CType(Session("TempTableProjectID"), DataTable)).Rows.Count Then
					' In New mode the user is sent to the edit page for that project instead of
					' loading it here.
					If Session("ProjectMode") = "New" Then
						Response.Redirect("ProjectEdit.aspx?ProjectID=" + (CType(Session("TempTableProjectID"), DataTable)).Rows(CType(ViewState("rowIndex"), Integer))(0).ToString() + "&ProjectLevel=1 ")
						Return
					Else

						fp_ProcessControlData(True, True, (CType(Session("TempTableProjectID"), DataTable)).Rows(CType(ViewState("rowIndex"), Integer))(0).ToString())
						If ViewState("rowIndex") >= (CType(Session("TempTableProjectID"), DataTable)).Rows.Count - 1 Then
							lnkNext.Enabled = False
						End If
					End If
				Else
					lnkNext.Enabled = False
					ViewState("rowIndex") = ViewState("rowIndex") - 1
				End If
			End If
			ViewState("RowIndexForSelection") = CInt(ViewState("RowIndexForSelection")) + 1
		Catch ex As Exception
		End Try

		fp_RefreshProjectTotals()
		fp_ControlAttributes()

		fp_OverviewComparionChart(False)
		Dim bHasChlidrenProjects As Boolean
		bHasChlidrenProjects = fp_GetchildProjects()
		chkCumulateOverView.Visible = bHasChlidrenProjects
		chkCumulativeData.Visible = bHasChlidrenProjects
	End Sub


	''' <summary>
	''' Runs after the click handlers, so these links use the ID set by Previous or Next. When the
	''' assign flag is off, the link loses its handler and is also hidden; the history link is only
	''' disabled.
	''' </summary>
	Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs)

		If Session("lnk_assign") Then
			Lnk_assign.Attributes.Add("onclick", "Javascript:openProjectcenter('frmProjCenterProjectControl.aspx?projID=" & fp_ProjIDForScript() & "','Lnk_assign'); setTextValue('8'); return false")
		Else
			Lnk_assign.Attributes.Remove("onclick")
			Lnk_assign.Visible = False
		End If

		If (Session("Show_Proj_History") = True) Then
			lnkProjHistory.Enabled = True
			lnkProjHistory.Attributes.Add("onclick", "javascript:openProjectcenter('frmProjCenterHistory.aspx','lnkProjHistory'); setTextValue('6'); return false;")
		Else
			lnkProjHistory.Enabled = False
			lnkProjHistory.Attributes.Remove("onclick")
		End If

		lnkAllocate.Attributes.Add("onclick", "Javascript:openProjectcenter('frmProjCenterAllocateHrsUnits.aspx?projID=" & fp_ProjIDForScript() & "','lnkAllocate'); setTextValue('7'); return false")

		fp_OverviewComparionChart(False)
	End Sub

End Class
