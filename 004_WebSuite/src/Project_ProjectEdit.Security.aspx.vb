#Region " Imports "

Imports System
Imports System.Data.OleDb
Imports System.Math
Imports System.Web
Imports Microsoft.VisualBasic
Imports TalroRiaTechnologies

#End Region

Partial Class Project_ProjectEdit
	Inherits BasePage

#Region " Web Form Designer Generated Code "

#End Region

#Region " Security Procedures "

	'-------------------------------------------------------------------------------------------------
	'   Get the security settings, and populate Session variables which will be checked so as to
	'   enable or disable activity.
	'-------------------------------------------------------------------------------------------------
	Private Sub fp_GetProjectSecurity(ByVal UID As String)		'--- Set program security into variables
		Dim liCount, liIndex As Int16
		Dim sSecurity As String
        Dim aiSecurity(18) As Byte

        For liCount = 0 To aiSecurity.Length - 1
            aiSecurity(liCount) = "1"
        Next liCount

        Session("AllowToUse_Proj") = True			'Security Item 1: Has access to Projects program
        Session("AllowUpdate_Proj") = True			'Security Item 2: Can update projects
        Session("AllowDelete_Proj") = True			'Security Item 3: Can Delete projects
        Session("AllowAddNew_Proj") = True			'Security item 4: Can add new projects
		Session("AllowReadUpdateDeleteAll_Proj") = True   'Security item 5: Has access to all projects
		Session("AllowGroupToUse_Proj") = True		'Security Item 6: Can group projects
		Session("AllowGroupUpdate_Proj") = True	'Security item 7: Can update group
		Session("AllowGroupDelete_Proj") = True	'Security item 8: Can delete the group
		'-	(-)	Can see employee plan (4.1)	Moved to Security Item 13 (Cost Related Info)
		'-	(-)	See employee date completed,
		'		% Complete, & Cost (4.1)	Removed b/c deemed unnecessary
        Session("AccessToAccTab_Proj") = True         'Security Item 10
        Session("AllowSetBillingInfo_Proj") = True    'Security Item 11
        Session("AccessToDetailTab_Proj") = True      'Security Item 12
        Session("Show_Proj_History") = True			'Security Item 14: See Project History.
        Session("giProject_SkipEmployeeControl") = True	'Security Item 15: See employee data in Project Edit screen.
        Session("Show_ContractAmount") = True
        Session("Show_CostRelatedInfo") = True
        Session("AllowEditAccounts_Proj") = True
        Session("AllowEditClass_Proj") = True

        Try
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                sSecurity = mdlGProc.gf_GetSecuritySettings(16, UID, Session("cnGlobal"), True, False)
                sSecurity = sSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                If Left(sSecurity, 1) = "|" Then
                    sSecurity = Mid(sSecurity, 2, sSecurity.Length - 2)
                End If
                For liCount = 0 To CInt(Len(Trim(sSecurity))) - 1 Step 2
                    Try
                        aiSecurity(liIndex) = CByte("1")
                    Catch
                    End Try
                    Try
                        aiSecurity(liIndex) = CByte(sSecurity.Substring(liCount, 1))
                    Catch
                    End Try
                    liIndex = liIndex + 1
                Next liCount

                If aiSecurity(0) = 0 Then Session("AllowToUse_Proj") = False
                If Session("AllowToUse_Proj") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                    Response.End()
                End If
                If aiSecurity(1) = 0 Then Session("AllowUpdate_Proj") = False
                If aiSecurity(2) = 0 Then Session("AllowDelete_Proj") = False
                If aiSecurity(3) = 0 Then Session("AllowAddNew_Proj") = False
                If aiSecurity(4) = 0 Then Session("AllowReadUpdateDeleteAll_Proj") = False
                If aiSecurity(5) = 0 Then Session("AllowGroupToUse_Proj") = False
                If aiSecurity(6) = 0 Then Session("AllowGroupUpdate_Proj") = False
                If aiSecurity(7) = 0 Then Session("AllowGroupDelete_Proj") = False
                If aiSecurity(9) = 0 Then
                    Session("AccessToAccTab_Proj") = False
                End If
                If aiSecurity(10) = 0 Then
                    Session("AllowSetBillingInfo_Proj") = False	 'Security Item 11: Can set billing info
                End If
                If aiSecurity(11) = 0 Then
                    Session("AccessToDetailTab_Proj") = False
                End If
                If aiSecurity(13) = 0 Then
                    Session("Show_Proj_History") = False
                End If

                'Skip Employee label and entry controls
                'Show Employee, but as presentation only, no entry controls
                'Show Employee variable info - % Completed, Planned Completion Dates, 
                If TimeLockRegLic.gs_ProdFlavor = "BAS" Or TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                    Session("giProject_SkipEmployeeControl") = True
                Else
                    Session("giProject_SkipEmployeeControl") = aiSecurity(14) <> 0
                End If

                If aiSecurity(15) = 0 Then
                    Session("Show_ContractAmount") = False
                End If
                If aiSecurity(16) = 0 Then
                    Session("Show_CostRelatedInfo") = False
                End If

                '--Check security settings

                If aiSecurity(17) = 0 Then
                    Session("AllowEditAccounts_Proj") = False
                End If
                If aiSecurity(18) = 0 Then
                    Session("AllowEditClass_Proj") = False
                End If

            End If	'-------------------------------------------------------------- use security

            Session("AllowRead_Class") = gf_GetSingleSecuritySetting(SecurityModuleID.Classes, ModuleFuncParameter.ReadSelf)

        Catch ex As Exception
            If Session("gb_SecurityOn") = True Then Throw
        End Try

	End Sub


	'-------------------------------------------------------------------------------------------------
	'   Reviews the status of the Session variables and updates what is displayed accordingly
	'-------------------------------------------------------------------------------------------------
    Private Sub fp_ImplementProjectSecurity()

        lnkNew.Enabled = CBool(Session("AllowAddNew_Proj"))

        btnCreatePhase.Enabled = CBool(Session("AllowAddNew_Proj"))
        If Session("AllowAddNew_Proj") = False Then
            btnCreatePhase.Attributes.Remove("onclick")
		End If

        If Request.Params("ProjectID") <> Nothing Then
            lnkSave.Enabled = CBool(Session("AllowUpdate_Proj"))
		Else
			lnkSave.Enabled = CBool(Session("AllowAddNew_Proj"))
		End If
        lnkClone.Enabled = CBool(Session("AllowAddNew_Proj"))
        btnBilling.Enabled = CBool(Session("AllowSetBillingInfo_Proj"))
        btnOptions.Enabled = CBool(Session("AccessToDetailTab_Proj"))
        If Session("AllowAddNew_ClientProjScreen") = True Then
            cmdAddNewClient.Enabled = CBool(Session("AllowAddNew_ClientProjScreen"))
        Else
            cmdAddNewClient.Enabled = False
        End If

        If Session("Show_ContractAmount") = True Then
            txtContractAmt.Visible = True
            txtContAmtHide.Visible = False
        ElseIf Session("Show_ContractAmount") = False Then
            txtContractAmt.Visible = False
            txtContAmtHide.Visible = True
            txtContAmtHide.Enabled = False
            txtContAmtHide.Text = 0

        End If

        If Session("Show_CostRelatedInfo") = False Then
            lblNetLaborCost.Text = "-"
            lblExtraLaborCost.Text = "-"
            lblTotLbrCostAmt.Text = "-"
            lblNonReimbExpCost.Text = "-"
            lblReimbExpCost.Text = "-"
            lblTotExpCostAmt.Text = "-"
            lblTotalCost.Text = "-"
        End If

	End Sub

#End Region


End Class
