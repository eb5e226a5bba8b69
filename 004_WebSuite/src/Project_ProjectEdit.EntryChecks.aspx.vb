' Validates and normalizes the project edit form before it is saved, checks whether a project ID
' is already taken, and copies a client's address, terms and currency onto the form.
' ff_IsPartialEntry runs its checks in a fixed order and stops at the first failure, registering a
' modal alert script under the key "Alert Message" and returning True, so True means reject.
' Amount boxes are rewritten as formatted currency along the way, so later checks and the save see
' normalized text. The queries built here run on the connection held in Session("cnGlobal"), and
' user-entered IDs placed in SQL have single quotes doubled.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI.WebControls

Partial Public Class Project_ProjectEdit
    Inherits BasePage

#Region " Web Form Designer Generated Code "

#End Region

    ''' <summary>
    ''' Returns True when the entry must be rejected, after showing the alert. If every check
    ''' passes, execution falls off the end and returns the Boolean default False, meaning the entry
    ''' may be saved. Besides checking, it rewrites the amount boxes, so it also fills blank amounts
    ''' with a formatted zero.
    ''' </summary>
    Private Function ff_IsPartialEntry() As Boolean

        Dim mAmt As String = ""

        'See if the contract amount is empty, if so set it to zero
        If (Trim(txtContractAmt.Text) = "") Then
            txtContractAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
        End If

        ' The amount is converted from the US format to the decimal format in use before the
        ' numeric test. Non-numeric text, such as "abc", is replaced by a formatted zero and then
        ' treated as 0.
        mAmt = gf_ConvertUSNumToGlobalDecimal(txtContractAmt.Text)
        If IsNumeric(mAmt) = True Then
            ' Assigning the decimal back to a String keeps mAmt as text, and it is parsed again
            ' with CDec in the negative check below.
            mAmt = CDec(mAmt)
            txtContractAmt.Text = FormatCurrency(mAmt, gs_DecimalPlacesForAmounts)
        Else
            txtContractAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
            mAmt = "0"
        End If

        '****************************************
        'Check to see if the entry should be rejected for contract less than zero
        '****************************************

        If CDec(mAmt) < 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','You need to specify a contract amount greater than zero.'); </script>")
            ' Only negative amounts stop here. Zero passes this step and is checked per contract
            ' type further down.
            Return True
        End If

        '****************************************
        'Set empty secondary amount fields to zero
        '****************************************
        ' - Since FormatCurrency converts the empty field to 0.00,
        '   the 0.00 value is passed by default so that no EMPTY values are saved to DB.
        If (Trim(txtProjectSettelementAmt.Text) = "") Then
            txtProjectSettelementAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
        End If

        If (Trim(txtLaborAmt.Text) = "") Then
            txtLaborAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
        End If

        If (Trim(txtExpAmt.Text) = "") Then
            txtExpAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
        End If

        '********************
        'Reject entry if major fields are blank.
        '********************

        If Trim(txtCode.Text) = "" Or Trim(txtName.Text) = "" Or Trim(txtClientAjax.Text) = "" Or Trim(txtMangr.Text).ToString = "" Then
            'Trap for cus labels
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','The following fields are required when entering or modifying a " & Session("gs_Project_CusLabels_0") & ":\n" & Session("gs_Project_CusLabels_0") & " Code, " & Session("gs_Project_CusLabels_0") & " Name, Client, Contract Type, " & Session("gs_Project_CusLabels_0") & " Manager, and " & Session("gs_Project_CusLabels_0") & " Status.'); </script>")
            Return True
        End If

        '*********************
        ' Reject entry if no contract type is selected
        '*********************

        If Trim(cmbContractType.SelectedItem.Text) <> "Recurring" And Trim(cmbContractType.SelectedItem.Text) <> "Hourly" And Trim(cmbContractType.SelectedItem.Text) <> "Marketing" And Trim(cmbContractType.SelectedItem.Text) <> "Overhead" And (Trim(cmbContractType.SelectedItem.Text) = "" Or Trim(cmbContractType.SelectedItem.Text) = "0") Then
            'Trap for cus labels
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','You need to specify a contract amount greater than zero.'); </script>")
            ' This is reached only when the selected contract type text is blank or "0". The four
            ' named types are excluded only together with that test, so any other non-blank type
            ' passes.
            Return True
        End If

        '***************************************************
        'Reject if status is archived for Project - because projects cannot have archived status manually
        'but have to move projects to archive through archive restore
        '***************************************************


        If Trim(cmbContractType.SelectedItem.Text) = "Fixed" And CDec(txtContractAmt.Text) <= 0 Then
            'Trap for cus labels
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','You need to specify a contract amount greater than zero.'); </script>")
            ' Fixed contracts need a positive amount. CDec parses the currency-formatted text
            ' written into the box at the start, so an amount left blank arrives here as the
            ' formatted zero and is rejected.
            Return True
        End If

        ' Archived status is tested first in this If/ElseIf chain. A project with Archived status
        ' therefore gets only this message, even if its amount is also invalid for its contract
        ' type.
        If (Trim(cmbStatus.SelectedItem.Text) = "Archived") Then
            'Trap for cus labels
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','You cannot assign the Archive status to a " & Session("gs_Project_CusLabels_0") & ". In order to archive project, run Archive Restore in WebSuite application.'); </script>")
            Return True
        ElseIf (Trim(cmbContractType.SelectedItem.Text) = "Percentage" Or Trim(cmbContractType.SelectedItem.Text) = "Recurring With Cap" Or Trim(cmbContractType.SelectedItem.Text) = "Hourly Not to Exceed") AndAlso CDec(txtContractAmt.Text) <= 0 Then
            'Trap for cus labels
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','You need to specify a contract amount greater than zero.'); </script>")
            ' Unlike the other contract type checks, this one compares SelectedValue, not the item
            ' text. Val reads the leading number of the fee text, so a blank fee gives 0 and is
            ' rejected, as is a contract amount of zero or less.
            Return True
        ElseIf ((Trim(cmbContractType.SelectedValue) = "Cost + Fixed Fee") AndAlso ((CDec(txtContractAmt.Text) <= 0) Or (Val(txtFixedFee.Text) <= 0))) Then
            'Trap for cus labels
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','The contract type selected is Cost + Fixed Fee. You need to specify a contract and Fixed Fee amount greater than zero.' ); </script>")
            Return True
        End If

        'Check the phase setup of the project
        If (Not (fp_CheckPhasedProject())) Then
            ' When the phase check fails, the entry is rejected before the client and manager lookups.
            Return True
        End If

        '*    Validate Client and Manager 
        If txtClientAjax.Text.Trim() <> String.Empty Then

            ' The client and manager are looked up in the database only after all the form checks
            ' above pass, so form errors are reported before any lookup runs.
            If Not (gf_IsClientExists(txtClientAjax.Text.Trim())) Then
                'Trap for cus labels
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','" & Session("Client_CustomLabel") & " ID you have entered does not exist in the database.' ); </script>")
                Return True
            End If

        End If

        If (txtMangr.Text <> String.Empty) Then
            ' The manager text is trimmed only for the lookup; the box keeps whatever spacing was
            ' typed.
            If Not (gf_IsEmployeeExists(txtMangr.Text.Trim())) Then
                'Trap for cus labels
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','The manager you have entered does not exist in the database.' ); </script>")
                Return True
            End If
        End If

    End Function

    Private Sub fp_defaultValues()
        If chkProjectIsPhase.Checked = Nothing Then
            chkProjectIsPhase.Checked = False
        End If
    End Sub

    'Checks for a duplicate code and phase combination.
    Private Function ff_IsDuplicateProjectID(ByVal ProjID As String, Optional ByVal pShowMessage As Boolean = True) As Boolean
        Dim vSQLStmt As String = ""
        Dim vCount As Double

        ' The ID is trimmed and each single quote is doubled, so an ID of A'1 becomes 'A''1' in
        ' the query.
        vSQLStmt = "SELECT COUNT(*) FROM Project WHERE ProjectID='" + Replace(Trim(ProjID), "'", "''") + "'"
        ' The count is requested as a Double. Any count above zero means the ID exists; with
        ' pShowMessage False the caller gets only the Boolean and no alert.
        vCount = gf_ExecuteQueryScalar(vSQLStmt, Session("cnGlobal"), "Double")

        Try

            If vCount > 0 Then
                If pShowMessage Then
                    'Trap for cus labels
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','You have entered a duplicate " & Session("gs_Project_CusLabels_0") & " ID. Code and phase combination must be unique.'); </script>")
                End If
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Copies address fields from the Client row whose ID is in the client box, then selects the
    ''' matching term and currency in their drop-downs. Only the first returned row is used, and a
    ''' null column leaves the current box text unchanged.
    ''' </summary>
    Private Sub fp_UseClientAddress()

        Dim mSQL As String
        Dim ds As New DataTable
        Dim mStr As String
        Dim mCriteria As String


        mSQL = "SELECT ClientStreet, ClientStreet2, ClientCity, ClientState, ClientZip, ClientCountry,ClientOther1,ClientOther2, TermID, CurrencyID "
        mSQL = mSQL & "FROM Client WHERE ClientID = '" & Replace(Trim(txtClientAjax.Text), "'", "''") & "';"

        ds = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), mSQL, 1, 10, 10, True)

        'fill controls on each row
        If Not ds Is Nothing Then
            If ds.Rows.Count > 0 Then

                If IsDBNull(ds.Rows(0).Item("ClientStreet")) = False Then txtStreet.Text = ds.Rows(0).Item("ClientStreet")
                If IsDBNull(ds.Rows(0).Item("ClientStreet2")) = False Then txtStreet2.Text = ds.Rows(0).Item("ClientStreet2")
                If IsDBNull(ds.Rows(0).Item("ClientCity")) = False Then txtCity.Text = ds.Rows(0).Item("ClientCity")
                If IsDBNull(ds.Rows(0).Item("ClientState")) = False Then txtState.Text = ds.Rows(0).Item("ClientState")
                If IsDBNull(ds.Rows(0).Item("ClientZip")) = False Then txtZip.Text = ds.Rows(0).Item("ClientZip")
                If IsDBNull(ds.Rows(0).Item("ClientCountry")) = False Then txtCountry.Text = ds.Rows(0).Item("ClientCountry")
                ' Other1 is filled from the client only when the box is blank, so a value already
                ' typed is kept. The other address boxes are overwritten by any non-null client
                ' value.
                If Trim(txtOther1.Text) = "" And IsDBNull(ds.Rows(0).Item("ClientOther1")) = False Then txtOther1.Text = ds.Rows(0).Item("ClientOther1")
                If IsDBNull(ds.Rows(0).Item("ClientOther2")) = False Then txtOther2.Text = ds.Rows(0).Item("ClientOther2")

                mCriteria = String.Empty
                mStr = String.Empty


                ' The lookup returns the term Name, and that Name is then set as the drop-down's
                ' SelectedValue, so the term list must use names as its values.
                If IsDBNull(ds.Rows(0).Item("TermID")) = False Then

                    ' SQL providers get the ID inside braces as a quoted '{...}' string; other
                    ' providers get the braces unquoted.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        mCriteria = "Select Name from TermsTable where TermID = '{" + ds.Rows(0).Item("TermID").ToString + "}'"
                    Else
                        mCriteria = "Select Name from TermsTable where TermID = {" + ds.Rows(0).Item("TermID").ToString + "}"
                    End If

                    mStr = gf_ExecuteQueryScalar(mCriteria, Session("cnGlobal"))
                    ddProjectTerm.SelectedValue = mStr.ToString

                End If

                If IsDBNull(ds.Rows(0).Item("CurrencyID")) = False Then
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        mCriteria = "Select Country  from CurrencyMultiplier  where CurrencyID= '{" + ds.Rows(0).Item("CurrencyID").ToString + "}'"
                    Else
                        ' Non-SQL providers use the {guid {...}} literal form here, unlike the
                        ' plain braces in the term query above.
                        mCriteria = "Select Country  from CurrencyMultiplier  where CurrencyID = {guid {" + ds.Rows(0).Item("CurrencyID").ToString + "}}"
                    End If


                    mStr = gf_ExecuteQueryScalar(mCriteria, Session("cnGlobal"))
                    ' The currency drop-down is selected by the Country value of the matching
                    ' CurrencyMultiplier row, so its list must use country values.
                    ddProjectCurrency.SelectedValue = mStr.ToString

                End If

            End If
        End If

    End Sub

End Class
