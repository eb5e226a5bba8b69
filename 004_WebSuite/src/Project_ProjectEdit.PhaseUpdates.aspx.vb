Imports System.Data.OleDb

Partial Public Class Project_ProjectEdit
    Inherits BasePage

    'NEW CODE for the new Phases with Amounts and Percentage

#Region "Local Procedures/Functions"
    ''' <summary>
    ''' When HiddenField1 is "1", this moves every purchase order that has a detail line on the
    ''' session's project to the client typed in txtClientAjax, then sets the flag back to "0".
    ''' fp_UpdateProjectPhases tests the same flag before it updates the project's client, so
    ''' calling this method first would stop that update.
    ''' </summary>
    Private Sub fpUpdateClientPO()
        Dim pSQL As String = ""

        If HiddenField1.Text = "1" Then

            ' The SQL provider gets the UPDATE ... FROM join form. Other providers get the form
            ' that puts INNER JOIN before SET. Both set the same column from the same join.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                pSQL = "UPDATE PurchaseOrder SET PurchaseOrder.ClientID='" + txtClientAjax.Text.Replace("'", "''") + "' from PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID=PurchaseOrderDetail.POID WHERE PurchaseOrderDetail.ProjectID='" + Session("ProjectID") + "';"
            Else
                pSQL = "UPDATE PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID=PurchaseOrderDetail.POID SET PurchaseOrder.ClientID='" + txtClientAjax.Text.Replace("'", "''") + "' WHERE PurchaseOrderDetail.ProjectID='" + Session("ProjectID") + "';"
            End If
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), pSQL)
            HiddenField1.Text = "0"
        End If


    End Sub
    ''' <summary>
    ''' Pushes header edits down to the project and its descendants. Each block runs only when its
    ''' hidden-field flag is set. The blocks cover status, custom invoice number, phase amounts,
    ''' client, invoice layouts, contact, and the main address and amount.
    ''' </summary>
    Private Sub fp_UpdateProjectPhases(ByVal pHierarchyData As String)
        Dim pSQL, pSQL2 As String
        pSQL = String.Empty
        pSQL2 = String.Empty

        ' The argument is overwritten here, so the caller's value is ignored. The result is placed
        ' straight inside IN (...) lists below, so it must already be a comma-separated list of
        ' quoted project IDs.
        pHierarchyData = ff_GetAllChildNodes(Session("ProjectID").ToString) 'Bug 304
        
        If hdnPrjPhasesStatusChange.Value = "True" Then
            fp_UpdatetProjectPhasesStatus(pHierarchyData)
        End If

        ' CBool needs this field to hold True, False or a number. Any other text, including an
        ' empty value, raises an exception, unlike the string comparisons used for the other
        ' flags.
        If CBool(hdnPrjPhasesCustomInvoicenoChange.Value) Then
            fp_UpdatetProjectPhasesCustInvNo(pHierarchyData)
        End If

        ' Only direct children are resized, those whose ParentProjectID equals lblID and whose
        ' PhasePercent is not null. Each one is passed the raw contract amount text and its own
        ' percent.
        If hdnContAmtChangeForPhases.Value = "True" Then
            Dim dt As DataTable
            Dim da As OleDbDataAdapter
            Dim pCnt As Integer
            ' Both providers get the same query text.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                pSQL2 = "SELECT * FROM Project WHERE ParentProjectID = '" & lblID.Text.Trim.Replace("'", "''") & "' AND PhasePercent IS NOT NULL" 'Bug 231
            Else
                pSQL2 = "SELECT * FROM Project WHERE ParentProjectID = '" & lblID.Text.Trim.Replace("'", "''") & "' AND PhasePercent IS NOT NULL" 'Bug 231
            End If

            dt = New DataTable
            da = New OleDbDataAdapter(pSQL2, CType(Session("cnGlobal"), OleDbConnection))
            da.Fill(dt)

            If dt.Rows.Count > 0 Then
                For pCnt = 0 To dt.Rows.Count - 1
                    fp_ChangeContAmtForPhases(dt.Rows(pCnt)("ProjectID"), txtContractAmt.Text, dt.Rows(pCnt)("PhasePercent"))
                Next
            End If
            da.Dispose()
            dt.Dispose()
        End If

        If HiddenField1.Text = "1" Then

            ' A phase cannot take a new client. The alert is shown, the old client is put back
            ' from hdnOldClient, and Return skips every block below. That includes the invoice,
            ' contact, address and amount updates for this call.
            If fp_IsPhase() Then
                pSQL = "You cannot associate a new " & Session("Client_CustomLabel") & " for " & Session("gs_Project_CusLabels_0") & "s that have a Parent " & Session("gs_Project_CusLabels_0") & "."
                pSQL += " You can however change the " & Session("Client_CustomLabel") & " for the top level " & Session("gs_Project_CusLabels_0") & "."
                'Bug 201
                Alert.Show(pSQL, "", , , Me.Page.Title)

                txtClientAjax.Text = hdnOldClient.Value ' Need to reset the client it was changed him this is not being processed 
                Return
            Else

                ' Every project in the hierarchy gets the new client. An exception here is caught
                ' and ignored, so the later updates still run.
                pSQL = "UPDATE Project SET "
                pSQL = pSQL & "ClientID = '" & txtClientAjax.Text.Trim.Replace("'", "''") & "'"
                pSQL = pSQL & " WHERE ProjectID IN (" & pHierarchyData & ");"

                Try
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), pSQL)
                Catch ex As Exception

                End Try

            End If
        End If
        If hdnInvoiceChange.Value = "True" Then ' change for Invoice Terms changes on October 303 2007 
            fp_InvoiceChangeToPhases(pHierarchyData)
        End If


        ' The contact is written to the whole hierarchy here. When the address flag is also set,
        ' the main project's contact is written again inside the SET list below.
        If hdnIsContactChange.Value = "1" Then
            ' update contact
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), "UPDATE Project SET CliConID ='" + cmbContact2.SelectedValue + "' WHERE ProjectID IN (" + pHierarchyData + ");")
        End If

        ' The main update runs when either the phase flag or the address flag is "True". Its SET
        ' list is built in pieces, and the contract amount clause completes it.
        If hiddenProjPhase.Value = "True" Or hdnMainProjAddress.Value = "True" Then

            ' Setting the session ID from lblID puts the main project into the WHERE clause next
            ' to its hierarchy.
            Session("ProjectID") = lblID.Text

            pSQL = "UPDATE Project SET "

            ' Each address clause ends in a comma. This leaves the ProjectConAmt clause below to
            ' close the list.
            If hdnMainProjAddress.Value = "True" Then

                pSQL = pSQL & "ProjectStreet = '" & gf_CleanString(Me.txtStreet.Text) & "', "
                pSQL = pSQL & "ProjectStreet2 = '" & gf_CleanString(Me.txtStreet2.Text) & "', "
                pSQL = pSQL & "ProjectCity = '" & gf_CleanString(Me.txtCity.Text) & "', "
                pSQL = pSQL & "ProjectState = '" & gf_CleanString(Me.txtState.Text) & "', "
                pSQL = pSQL & "ProjectZip = '" & gf_CleanPhoneNumber(Me.txtZip.Text) & "', "
                pSQL = pSQL & "ProjectCountry = '" & gf_CleanString(Me.txtCountry.Text) & "', "
                ' CInt of a Boolean gives -1 for True and 0 for False, so these flags are stored
                ' as '-1' or '0'.
                pSQL = pSQL & "MSTNoItemTax = '" & CInt(chkMSTExcServiceTax.Checked) & "', "
                pSQL = pSQL & "METNoItemTax = '" & CInt(chkMETExcExpenseTax.Checked) & "', "
                pSQL = pSQL & "SendInvToContact = '" & CInt(SendInvoiceToContacts.Checked) & "', "
                pSQL = pSQL & "Joint_Invoice = '" & CInt(chkJoint_Invoice.Checked) & "', "
                pSQL = pSQL & "Email_Invoice = '" & CInt(chkEmail_Invoice.Checked) & "', "
                pSQL = pSQL & "FSID = '" & cmbFS2.SelectedValue & "', "
                pSQL = pSQL & "FSExpID = '" & cmbFSExp2.SelectedValue & "', "
                pSQL = pSQL & "FSID2 = '" & cmbDFS2.SelectedValue & "', "
                ' The text is parsed under the current culture and written with the invariant
                ' culture, so the decimal separator is always a dot. For example, "1,5" under a
                ' comma-decimal culture is written as 1.5.
                pSQL = pSQL & "ProjectIRateDays = " & CDec(Me.txtInterestDays.Text).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "

                pSQL = pSQL & "ProjectIRate = " & gf_ConvertNumToUSDecimal(gf_ConvertUSNumToGlobalDecimal(txtInterestMonthly.Text)) & ", "
                pSQL = pSQL & "MainServiceTax = " & gf_ConvertNumToUSDecimal(MainServiceTax.Text) & ", "
                pSQL = pSQL & "MainExpenseTax = " & gf_ConvertNumToUSDecimal(MainExpenseTax.Text) & ", "
                If hdnIsContactChange.Value = "1" Then
                    pSQL = pSQL & "CliConID = " & cmbContact2.SelectedValue & ", "
                End If

            End If
            'End Update Billing Address Info .......

            If txtContractAmt.Text <> "" AndAlso Not CDbl(Me.txtContractAmt.Text) = 0.0 And Not txtContractAmt.Text = "Infinity" Then
                If IsNumeric(CDec(txtContractAmt.Text)) Then
                    ' The amount is written with gs_DecimalPlacesForAmounts decimals. With 2
                    ' places, 1234.5 becomes 1234.50.
                    pSQL = pSQL & "ProjectConAmt = " & CDec(txtContractAmt.Text).ToString("F" & gs_DecimalPlacesForAmounts, System.Globalization.CultureInfo.InvariantCulture) & " "

                End If
            ElseIf txtContractAmt.Text = "" OrElse CDbl(txtContractAmt.Text) = 0.0 Then
                ' An empty or zero amount is stored as 0.
                pSQL = pSQL & "ProjectConAmt = 0  "
            End If

            'Update the Status 		
            If hiddenProjPhase.Value = "True" AndAlso cmbStatus.SelectedValue = "Inactive" Then
                pSQL = pSQL & ", ProjectStatus = '" & cmbStatus.SelectedValue & "' "
            End If
            ' The main project ID is quoted here and listed ahead of the already-quoted hierarchy
            ' IDs.
            pSQL = pSQL & " WHERE ProjectID IN ('" & Session("ProjectID") & "'," & pHierarchyData & ");"

            Try
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), pSQL)
            Catch ex As Exception
                ' On failure the method returns before logging and before the flags are reset, so
                ' hiddenProjPhase and hdnMainProjAddress keep their values.
                gp_ExceptionHandler(ex, False, "")
                Return
            End Try
            'Write to log file
            Try
                ' A failure to write the log is ignored, and the resets below still run.
                WriteToEventLogFile(Session("gs_UserID").ToString, "Project", "Modify", lblID.Text.Trim & " ")
            Catch ex As Exception

            End Try

            ' Reset Main 
            hdnOldClient.Value = Me.txtClientAjax.Text.Trim
            ' Removing these handlers and clearing both flags means a later call does not repeat
            ' this update unless the flags are set again.
            txtContractAmt.Attributes.Remove("onchange")
            cmbStatus.Attributes.Remove("onchange")

            hiddenProjPhase.Value = ""
            hdnMainProjAddress.Value = ""

            FSChildNodes.Clear()
        ElseIf hiddenProjPhase.Value = "False" Or hdnMainProjAddress.Value = "False" Then
            ' Both remaining branches only reset the session ID. Appending "" turns the label text
            ' into a string.
            Session("ProjectID") = lblID.Text & ""

        Else
            Session("ProjectID") = lblID.Text & ""

        End If


    End Sub
    ''' <summary>
    ''' Writes all four invoice layout pairs (type and file) to every project in the list. The list
    ''' is placed inside IN (...), so it must be comma-separated quoted IDs.
    ''' </summary>
    Private Sub fp_InvoiceChangeToPhases(ByVal pHierarchyData As String)
        ' ***********************************************************************************
        ' Description: This will update inovoice setting for customers goign into phases manually and changing the phases inovice 
        '
        ' Parameters: pHierarchyData - It containes the project ids que as numbers from the main project, it shoudl be delimited by ; (semi-coumin)
        '
        '
        ' Returns: 
        '
        ' Created: 10/26/07
        ' Modified: 
        ' ***********************************************************************************

        Dim pSQL As String
        Try
            pSQL = "UPDATE Project SET "

            'Bug 527
            If ddInvType.Checked Then
                ' A checked box stores 'Custom'. An unchecked box stores whatever
                ' gf_ValidateConstraints returns for an empty string.
                pSQL = pSQL & "ProjectInvoiceType = 'Custom',"
            Else
                pSQL = pSQL & "ProjectInvoiceType = '" & gf_ValidateConstraints("", "String") & "',"
            End If
            pSQL = pSQL & "ProjectInvoiceFile = '" & gf_ValidateConstraints(gf_CleanString(Me.txtInvFile.Text), "String") & "', "

            If ddJointType.Checked Then
                pSQL = pSQL & "ProjectJointInvType = 'Custom',"
            Else
                pSQL = pSQL & "ProjectJointInvType = '" & gf_ValidateConstraints("", "String") & "',"
            End If
            pSQL = pSQL & "ProjectJointInvFile = '" & gf_ValidateConstraints(gf_CleanString(Me.txtJointFile.Text), "String") & "', "

            If ddStatType.Checked Then
                pSQL = pSQL & "ProjectStatementType = 'Custom',"
            Else
                pSQL = pSQL & "ProjectStatementType = '" & gf_ValidateConstraints("", "String") & "',"
            End If
            pSQL = pSQL & "ProjectStatementFile = '" & gf_ValidateConstraints(gf_CleanString(Me.txtStatFile.Text), "String") & "', "

            If ddMIType.Checked Then
                pSQL = pSQL & "ProjectMIType = 'Custom',"
            Else
                pSQL = pSQL & "ProjectMIType = '" & gf_ValidateConstraints("", "String") & "',"
            End If
            ' The last pair has no trailing comma because the WHERE clause follows directly.
            pSQL = pSQL & "ProjectMIFile = '" & gf_ValidateConstraints(gf_CleanString(Me.txtMIFile.Text), "String") & "'"

            pSQL = pSQL & " WHERE ProjectID IN (" & pHierarchyData & ");"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), pSQL)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub


    ''' <summary>
    ''' Adds the change in this phase's contract amount to its parent, then recomputes PhasePercent
    ''' across the parent's subtree. For example, an old amount of 1000 and a new one of 1500 add
    ''' 500 to the parent's ProjectConAmt and ContractLaborAmount.
    ''' </summary>
    Private Sub fp_RecalcContractAmountsAndPercentages()

        Dim pSql As String

        Dim ldDbl_CntAmtNew As Double
        Dim ldDbl_ParentConAmount As Double
        Dim ldDbl_OldConAmt As Double

        Dim pDt As DataTable
        Dim pDa As OleDbDataAdapter

        Dim pDr As DataRow
        Dim pHArr() As String
        Dim pDTSubPrj As DataTable
        Dim pIntPrjCnt As Integer
        Dim pIntCntPercent As Double

        Try
            pSql = "SELECT * FROM Project WHERE ProjectID = '" & Session("ProjectID").ToString & "'"

            pDt = New DataTable
            pDa = New OleDbDataAdapter(pSql, CType(Session("cnGlobal"), OleDbConnection))
            pDa.Fill(pDt)

            ' The first row is taken without a count check. A missing project raises an exception,
            ' which the handler at the end of the method catches.
            pDr = pDt.AsEnumerable()(0)

            ' With no stored previous amount, the whole new amount counts as the change.
            If ContractAmountValue.Value <> "" Then
                ldDbl_OldConAmt = CDbl(ContractAmountValue.Value)
            Else
                ldDbl_OldConAmt = 0
            End If

            ldDbl_CntAmtNew = CDbl(txtContractAmt.Text) - ldDbl_OldConAmt

            pSql = "UPDATE Project SET ProjectConAmt=ProjectConAmt +" & gf_CleanNumber(ldDbl_CntAmtNew) & ",ContractLaborAmount=ContractLaborAmount + " & gf_CleanNumber(ldDbl_CntAmtNew) & " WHERE ProjectID ='" & pDr("ParentProjectID") & "';"

            gf_ExecuteQuery(Session("cnGlobal"), pSql)

            ' The list begins with the parent itself, so the parent's own row also goes through
            ' the percentage test below.
            Dim pHarray As String = fp_GetAllSubProjects(pDr("ParentProjectID")).ToString()

            pHArr = pHarray.Split(Chr(254))

            pSql = "SELECT ProjectConAmt FROM Project WHERE ProjectID='" & pDr("ParentProjectID") & "';"
            ldDbl_ParentConAmount = gf_ExecuteQueryScalar(pSql, Session("cnGlobal"))

            ' A parent amount of zero skips the recalculation, which avoids dividing by zero.
            If ldDbl_ParentConAmount <> 0 Then

                For pIntPrjCnt = 0 To (pHArr.Length() - 1)
                    pDTSubPrj = New DataTable()

                    pSql = "SELECT * FROM Project WHERE ProjectID='" & pHArr(pIntPrjCnt) & "';"
                    pDTSubPrj = gf_GetDataTable2(Session("cnGlobal"), pSql, True)

                    ' Rows are skipped when ProjectIsPhase or PhasePercent reads "0", or when the
                    ' contract type is Hourly or Hourly Not to Exceed. A null field reads "" after
                    ' concatenation, so it passes the "0" tests.
                    If (pDTSubPrj.Rows(0)("ProjectIsPhase") & "") <> "0" AndAlso (pDTSubPrj.Rows(0)("PhasePercent") & "") <> "0" AndAlso (pDTSubPrj.Rows(0)("ProjectConType") & "") <> "Hourly" AndAlso (pDTSubPrj.Rows(0)("ProjectConType") & "") <> "Hourly Not to Exceed" Then
                        ' A phase worth 1500 under a parent worth 10000 gets 15.
                        pIntCntPercent = (pDTSubPrj.Rows(0)("ProjectConAmt") / ldDbl_ParentConAmount) * 100

                        pSql = "UPDATE Project SET " & _
                                "PhasePercent=" & gf_CleanNumber(pIntCntPercent) & _
                                " WHERE ProjectID ='" & pHArr(pIntPrjCnt) & "';"

                        gf_ExecuteQuery(Session("cnGlobal"), pSql)
                    End If

                Next

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub
    ''' <summary>
    ''' Walks the tree depth-first, listing each project before its children. A root A with children
    ''' B and C, where B has child D, gives A, B, D, C joined by Chr(254).
    ''' </summary>
    Private Function fp_GetAllSubProjects(ByVal strRootProject As String)
        ' ***********************************************************************************
        ' Description: This function gets all the subProjects of the specified project.
        '
        ' Parameters: strRootProject - the project whose subprojects are listed
        '
        ' Returns: the project ids, delimited by Chr(254)
        '
        ' Created: 10/26/07
        ' Modified: 
        ' ***********************************************************************************


        Dim pSQL As String
        Dim pDt As DataTable
        Dim pSubProjectsList As String 'full list of subprojects to be returned
        Dim pCnt As Integer
        Dim pChildCount As Integer

        'Initialize the list.
        pSubProjectsList = strRootProject

        pSQL = "SELECT ProjectID FROM Project WHERE ParentProjectID = '" & strRootProject & "'"

        pDt = New DataTable
        pDt = gf_GetDataTable2(Session("cnGlobal"), pSQL, True)
        pChildCount = pDt.Rows.Count
        If pChildCount > 0 Then
            For pCnt = 0 To pChildCount - 1
                ' Each child adds its own whole subtree, so the recursion stops only at projects
                ' that have no children.
                pSubProjectsList = pSubProjectsList & Chr(254) & fp_GetAllSubProjects(pDt.Rows(pCnt)("ProjectID")) 'Bug 304
            Next

        End If


        Return pSubProjectsList


    End Function

#End Region

    'Bug # 948

End Class
