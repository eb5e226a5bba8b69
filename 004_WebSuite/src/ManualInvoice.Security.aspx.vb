' Works out the billing-review permissions for the manual invoice page and applies them to its
' controls, and fills the estimate drop-down. fp_GetBRSecurity must run before
' fp_ImplementSecurity. It reads pipe-delimited security strings and stores one Boolean per
' permission in Session under "_BR" keys. fp_ImplementSecurity then reads only those Session keys
' to lock fields, disable links and mask values. The estimate list is queried once per session and
' rebound from Session on later calls.
Imports System.Web
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Drawing.Color
Imports System.Web.UI.HtmlControls
Partial Public Class ManualInvoice
    Inherits BasePage

#Region "   DATAVIEW AND DATATABLE DECLARATIONS"

#End Region

#Region "   CONTROLS"

#End Region

#Region "   SECURITY CODE"

    ''' <summary>
    ''' Denies access by writing the permission message and ending the response. Otherwise it fills
    ''' the "_BR" Session flags and disables the time-detail and expense links when their own
    ''' modules deny use.
    ''' </summary>
    Private Sub fp_GetBRSecurity(ByVal UID As String)

        If Session("MainSecurity_BR") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        Dim sSecuritySet As String
        ' Holds 14 digit flags, indexes 0 to 13. It starts as all 1, so any position the security
        ' string does not supply stays allowed.
        Dim aSecuritySet(13) As Byte
        Dim iCount As Short
        Dim iPosition As Short

        ' These defaults stand when security is off. In that case every right is granted.
        Session("AllowToUse_BR") = True
        Session("AllowUpdate_BR") = True
        Session("AllowToBill_BR") = True
        Session("ViewTD_BR") = True
        Session("AllowBillOtherMgrs_BR") = True
        Session("ViewExpDetails_BR") = True
        Session("UpdateMemo_BR") = True
        Session("AllowPrintProc_BR") = True
        Session("AllowPrint_BR") = True
        Session("ApplyRetainer_BR") = True
        Session("ApplyDiscount_BR") = True
        Session("AllowCreateDraftInv_BR") = True

        Session("giBR_SkipEmployeeControl") = True
        For iCount = 0 To 13
            aSecuritySet(iCount) = "1"
        Next

        If Session("gb_SecurityOn") = True Then
            sSecuritySet = gf_GetSecuritySettings(4, UID, Session("cnGlobal"), True, False)
            ' Empty fields count as allowed. Replace does not overlap matches, so one pass turns
            ' "|||" into "|1||", and the second pass gives "|1|1|". That is why the call is
            ' repeated.
            sSecuritySet = sSecuritySet.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' Strips both the leading and the trailing pipe, for example "|1|0|1|" becomes
            ' "1|0|1".
            If Left(sSecuritySet, 1) = "|" Then sSecuritySet = Mid(sSecuritySet, 2, sSecuritySet.Length - 2)
            ' Reads every second character, so each field is taken as one character. In "1|0|1",
            ' positions 0, 2 and 4 give flags 1, 0 and 1.
            For iCount = 0 To (Len(Trim(sSecuritySet)) - 1) Step 2
                ' The first Try resets the slot to 1. If the character is not a digit, the second
                ' conversion fails silently and the slot stays allowed. Past index 13 both
                ' assignments fail and are ignored.
                Try
                    aSecuritySet(iPosition) = "1"
                Catch
                End Try
                Try
                    aSecuritySet(iPosition) = sSecuritySet.Substring(iCount, 1)
                Catch
                End Try
                iPosition = iPosition + 1
            Next
            ' Flag 0 is the module's use right. Without it the page ends here, before any other
            ' flag is read.
            If aSecuritySet(0) = 0 Then Session("AllowToUse_BR") = False
            If Session("AllowToUse_BR") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            If aSecuritySet(1) = 0 Then Session("AllowUpdate_BR") = False
            If aSecuritySet(2) = 0 Then Session("AllowToBill_BR") = False
            If aSecuritySet(3) = 0 Then Session("ViewTD_BR") = False
            If aSecuritySet(4) = 0 Then Session("AllowBillOtherMgrs_BR") = False
            If aSecuritySet(5) = 0 Then Session("ViewExpDetails_BR") = False
            If aSecuritySet(6) = 0 Then Session("UpdateMemo_BR") = False
            If aSecuritySet(7) = 0 Then Session("AllowPrintProc_BR") = False
            If aSecuritySet(8) = 0 Then Session("AllowPrint_BR") = False
            If aSecuritySet(9) = 0 Then Session("ApplyRetainer_BR") = False
            If aSecuritySet(10) = 0 Then Session("ApplyDiscount_BR") = False

            'Skip Employee Control
            If gs_ProdFlavor = "BAS" OrElse gs_ProdFlavor = "LITE" Then
                Session("giBR_SkipEmployeeControl") = True
            Else
                ' On the BAS and LITE product flavors employee control is always skipped. On
                ' others flag 12 decides.
                Session("giBR_SkipEmployeeControl") = (aSecuritySet(12) <> 0)
            End If

            Session("giAllowToUseTC") = True
            Dim sTCSecuritySetting As String = String.Empty
            sTCSecuritySetting = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True, False)
            ' The time module is denied only when its string has more than 14 fields and the first
            ' field is 0. Shorter strings leave it allowed.
            If sTCSecuritySetting.Split("|").Length > 14 AndAlso sTCSecuritySetting.Split("|")(0) = 0 Then
                Session("giAllowToUseTC") = False
            End If
            If Session("giAllowToUseTC") = False Then
                lnkTD.Enabled = False
            End If

            sTCSecuritySetting = ""
            Session("giAllowToUseEL") = True
            ' Applies the same rule to module 10 for the expense link.
            sTCSecuritySetting = gf_GetSecuritySettings(10, UID, Session("cnGlobal"), True, False)
            If sTCSecuritySetting.Split("|").Length > 14 AndAlso sTCSecuritySetting.Split("|")(0) = 0 Then
                Session("giAllowToUseEL") = False
            End If
            If Session("giAllowToUseEL") = False Then
                lnkExpDetails.Enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Does nothing when security is off. It relies on the Session flags that fp_GetBRSecurity has
    ''' already set.
    ''' </summary>
    Private Sub fp_ImplementSecurity()
        If Session("gb_SecurityOn") = False Then Exit Sub

        If Session("AllowUpdate_BR") = False Then
            txtInv.ReadOnly = True
            mskRetainer.ReadOnly = True
            mskDisc.ReadOnly = True
            ddInvNum.Enabled = False
            lnkProjJournal.Enabled = False
            pnlMemo.Enabled = False
            pnlMain.Enabled = False
        End If
        txtMemo.ReadOnly = Not (Session("UpdateMemo_BR"))

        lnkProcess.Enabled = Session("AllowToBill_BR")
        lnkNew.Enabled = Session("AllowToBill_BR")
        lnkTD.Enabled = Session("ViewTD_BR")
        lnkExpDetails.Enabled = Session("ViewExpDetails_BR")
        ' The print-and-process link needs billing rights plus both print rights.
        If lnkProcess.Enabled = False Then
            lnkPP.Enabled = lnkProcess.Enabled
        Else
            lnkPP.Enabled = Session("AllowPrint_BR") And Session("AllowPrintProc_BR")
        End If

        ' These lines run after the update block, so the retainer and discount flags decide these
        ' two boxes' final ReadOnly state.
        mskRetainer.ReadOnly = Not (Session("ApplyRetainer_BR"))
        mskDisc.ReadOnly = Not (Session("ApplyDiscount_BR"))
        If Session("AllowBillOtherMgrs_BR") = False Then
        End If

        ' Shows "-" in place of today's paid amount when setting 0 of the payment module is
        ' denied.
        If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.Payment, 0) = False Then
            mskPaidToday.Text = "-"
        End If
        ' Client setting 8 or setting 0 being denied hides the client name.
        If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.Client, 8) = False Then
            lblClient.Text = "-"
        End If
        If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.Client, 0) = False Then
            lblClient.Text = "-"
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Binds the estimate drop-down, using the table cached in Session when there is one.
    ''' </summary>
    Private Sub fp_PopulateComboEstimate()
        Dim bSuccess As Boolean
        Dim iReader As IDataReader = Nothing
        Dim sSQL As String
        Dim drNew As DataRow
        Dim ex As Exception
        If Session("MInvdtEstimate") Is Nothing Then
            Try
                ' Selects only active or status-less budgets marked as estimates, where -1 is the
                ' stored true value.
                sSQL = "SELECT BudgetID,BudgetGroupDesc FROM Budget " &
                              "WHERE ((status IS NULL OR status = 'Active') AND isEstimate = -1) ORDER BY BudgetID;"
                iReader = gf_ExecuteReader(sSQL, Session("cnGlobal"))
                dtEstimate.Clear()
                dtEstimate.Load(iReader)

                ' Adds a blank first row so the drop-down can show no estimate selected.
                drNew = dtEstimate.NewRow
                drNew.Item("BudgetID") = ""
                dtEstimate.Rows.InsertAt(drNew, 0)
                With ddEstimate
                    .DataSource = dtEstimate
                    .DataTextField = "BudgetID"
                    .DataValueField = "BudgetID"
                    .DataBind()
                End With
                bSuccess = True
                ' The table is cached only after a successful bind. Any exception is swallowed, so
                ' the next call queries again.
                Session("MInvdtEstimate") = dtEstimate
            Catch ex
            End Try
        Else
            ' Later calls rebind the cached table without touching the database.
            With ddEstimate
                .DataSource = CType(Session("MInvdtEstimate"), DataTable)
                .DataTextField = "BudgetID"
                .DataValueField = "BudgetID"
                .DataBind()
            End With
        End If
    End Sub
End Class
