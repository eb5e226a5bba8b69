' Resets the client edit form to defaults, loads one client record into it, or does both in that
' order. The reset step clears the entry boxes, fills defaults from settings, session and the
' Company table, rebuilds the term and currency lists, and leaves term and currency IDs in
' session. The load step reads the Client row for the given ID into the controls, keeping the term
' and currency IDs in session. Once the reader is closed, it applies those IDs to the term and
' currency lists. Because reset runs first, columns the load skips when null keep their reset
' defaults.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.DateInterval
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports BQTimeLock2015Netx64
Imports MeldaZa
Partial Public Class Client_Edit
    Inherits BasePage

#Region "Form Processing"

    Private Sub fp_ProcessSessionVariables(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")

        ' ----------------------------------------------------------------------------
        ' Procedure 	:	fp_ProcessSessionVariables
        ' Description 	:	Loads the session variable (if it exists) into the 
        '                   form controls. This procedures plays an important role
        '                   in the Cancel button code.
        ' Parameters 	:	pDoReset = indicates that the form needs to be reset
        '                   pDoFlood = indicates that the form needs to be populated
        '                              usually when the form is loaded or when
        ' When changing "Datagrid's page"
        ' Returns 		: 	VOID
	    ' ----------------------------------------------------------------------------

        Dim lDataReader As IDataReader = Nothing
        Dim lQryStr As String = String.Empty
        Dim cDescription As String = String.Empty
        Dim cMemo As String = String.Empty
        ' Reset runs before the load block, so a call with both flags shows defaults only where
        ' the record gives nothing.
        If pDoReset = True Then
            txtCliID.Text = ""
            txtCliCo.Text = ""
            txtCliSt.Text = ""
            txtStreet2.Text = ""
            txtCliCity.Text = ""
            txtCliState.Text = ""
            txtCliZip.Text = ""
            txtCliCountry.Text = ""
            txtCliPhone.Text = ""
            txtCliFax.Text = ""
            txtCliEmail.Text = ""
            txtCliWeb.Text = ""
            txtCliFedId.Text = ""
            txtOther1.Text = ""
            txtOther2.Text = ""
            ' With Option Strict Off the Date is turned into text implicitly, using the current
            ' culture's date format.
            txtClientSince.Text = Date.Today.Date
            cmbClientStatus.SelectedValue = "Active"
            txtCliMemo.Text = ""
            txtcClientManager.Text = ""
            ddClientSalute.SelectedValue = ""
            txtFName.Text = ""
            txtMI.Text = ""
            txtLastName.Text = ""
            txtPhone.Text = ""
            txtMobile.Text = ""
            txtFax.Text = ""
            txtExt.Text = ""
            fpgetMET_MST()
            ' A missing session key gives Nothing here, and ToString on it throws, which stops the
            ' reset.
            MainServiceTax.Text = Session("ClieMainServiceTax").ToString()
            MainExpenseTax.Text = Session("ClieMainExpenseTax").ToString()
            chkTaxExempted.Checked = False
            ' A failed settings lookup leaves both boxes unchecked instead of stopping the reset.
            Try
                ChckMetToExcludeExpnstax.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "METEXCLUDEEXPENSESTAX", False)
                ChckMstToExcludeSrvctax.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MSTEXCLUDESERVICETAX", False)
            Catch ex As Exception
                ChckMetToExcludeExpnstax.Checked = False
                ChckMstToExcludeSrvctax.Checked = False
            End Try
            txtOther3.Text = ""
            txtOther4.Text = ""
            txtOther5.Text = ""
            chkJointInvoice.Checked = False
            chkEmailInvoice.Checked = False
            Try
                txtMsgOnInvoice.Text = gf_ExecuteQueryScalar("Select MessageOnInvoice from Company", CType(Session("cnGlobal"), OleDbConnection))
            Catch ex As Exception
                txtMsgOnInvoice.Text = ""
            End Try

            ' Reset the Terms and Currency boxes
            gp_FillTermsCombo(ddClientTerm, True, True)
            gp_FillCurrencyCombo(ddClientCurrency)
            ddClientCurrency.SelectedValue = ""
            txtClientDefaultGroup.Text = "ALL"
            Dim generalTermid As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CLIENT_TERM", False)
            ' The setting lookup passes False as its fallback, so "False" is treated as "not set",
            ' like an empty string or an empty GUID. If no item reads "Net 30", FindByText gives
            ' Nothing and IndexOf gives -1. The selection is then cleared, SelectedValue is "" and
            ' the ID ends up empty.
            If generalTermid = Guid.Empty.ToString Or generalTermid = String.Empty Or generalTermid = "False" Then
                ddClientTerm.SelectedIndex = ddClientTerm.Items.IndexOf(ddClientTerm.Items.FindByText("Net 30"))
                generalTermid = ddClientTerm.SelectedValue
            Else
                gf_HandleMissingComboItem(ddClientTerm, generalTermid, False, False)
            End If
            Session("Clie_TermName") = gf_GetTermName(generalTermid)
            ' The session term ID is cleared only when no term was resolved; otherwise it keeps
            ' whatever value the session already held.
            If generalTermid = String.Empty Then
                Session("Clie_TermID") = DBNull.Value
            End If
            ' The currency is always cleared on reset, so a later load shows a currency only when
            ' the record has one.
            Session("Clie_CurrencyID") = DBNull.Value
        End If

        If pDoFlood = True Then
            lDataReader = Nothing
            lQryStr = String.Empty
            cDescription = String.Empty
            cMemo = String.Empty
            ' The Catch below passes any error on to the caller. Any error stops the load where it
            ' happened, and fields not yet reached keep their reset or earlier values.
            Try
                ' An empty ID skips the record read, but the additional contacts are still filled
                ' below.
                If pID <> "" Then
                    ' Single quotes are doubled so that an ID such as O'Neil becomes O''Neil and
                    ' stays inside the quoted SQL literal.
                    lQryStr = "SELECT * FROM Client WHERE ClientID = '" & pID.Replace("'", "''") & "';"

                    lDataReader = gf_ExecuteReader(lQryStr, CType(Session("cnGlobal"), OleDbConnection))
                    ' When no row matches, the mode is not set to Edit and the controls keep their
                    ' current values. If several rows matched, the last one read would win.
                    While lDataReader.Read
                        Session("ClientMode") = "Edit"
                        ' Concatenating with "" turns a DBNull column into an empty string, so
                        ' null text columns blank their boxes.
                        Session("cClientID") = lDataReader("ClientID") & ""
                        lblSelectedClient.Visible = True
                        ' Null name columns give empty parts, so a client with no names shows as
                        ' "C001 -  ".
                        lblSelectedClient.Text = lDataReader("ClientID") & " - " & lDataReader("ClientFName") & " " & lDataReader("ClientLName")
                        Session("cClientCompany") = lDataReader("ClientCompany") & ""
                        txtCliID.Text = lDataReader("ClientID") & ""
                        txtCliCo.Text = lDataReader("ClientCompany") & ""
                        txtCliSt.Text = lDataReader("ClientStreet") & ""
                        txtStreet2.Text = lDataReader("ClientStreet2") & ""
                        txtCliCity.Text = lDataReader("ClientCity") & ""
                        txtCliState.Text = lDataReader("ClientState") & ""
                        ' Zip, phone and fax values are each formatted with their own format
                        ' string from session, with a type hint of "Zip" or "Phone".
                        txtCliZip.Text = gf_FormatPhoneNumber2(lDataReader("ClientZip") & "", Session("ClientZipFrmt"), "Zip")
                        txtCliCountry.Text = lDataReader("ClientCountry") & ""
                        txtCliPhone.Text = gf_FormatPhoneNumber2(lDataReader("ClientPhone") & "", Session("ClientDetPhonFrmt"), "Phone")
                        txtCliFax.Text = gf_FormatPhoneNumber2(lDataReader("ClientFax") & "", Session("ClientMainFaxFrmt"), "Phone")
                        txtCliEmail.Text = lDataReader("ClientEmail") & ""
                        txtCliWeb.Text = lDataReader("ClientURL") & ""
                        ' A null federal ID leaves the box with its reset or earlier text.
                        If Not IsDBNull(lDataReader("ClientFedID")) Then
                            txtCliFedId.Text = gf_FormatPhoneNumber(lDataReader("ClientFedID")) & ""
                        End If
                        txtOther1.Text = lDataReader("ClientOther1") & ""
                        txtOther2.Text = lDataReader("ClientOther2") & ""
                        If Not IsDBNull(lDataReader("ClientSince")) Then
                            Dim tdate As Date = lDataReader("ClientSince")
                            txtClientSince.Text = tdate
                        End If
                        cmbClientStatus.SelectedValue = lDataReader("Status") & ""
                        cMemo = lDataReader("ClientMemo") & ""
                        ' The memo is converted only when it is non-empty, so an empty memo leaves
                        ' the box as it was.
                        If cMemo.Length > 0 Then
                            txtCliMemo.Text = CRTF2Text(cMemo)
                        End If
                        txtcClientManager.Text = lDataReader("EmployeeID") & ""
                        ' The missing-item handling runs only for a non-empty salutation. The
                        ' selection that follows then uses the cleaned value, or "" when the
                        ' column is empty.
                        If (lDataReader("ClientMainSalt") & "") <> "" Then
                            gf_HandleMissingComboItem(ddClientSalute, gf_CleanString(lDataReader("ClientMainSalt").ToString), False, True)
                        End If
                        ddClientSalute.SelectedValue = gf_CleanString(lDataReader("ClientMainSalt").ToString) & ""
                        txtFName.Text = lDataReader("ClientFName") & ""
                        txtMI.Text = lDataReader("ClientMI") & ""
                        txtLastName.Text = lDataReader("ClientLName") & ""
                        txtPhone.Text = gf_FormatPhoneNumber2(lDataReader("ClientMainPhone") & "", Session("ClientMainPhoneFrmt"), "Phone")
                        txtMobile.Text = gf_FormatPhoneNumber2(lDataReader("MobileNumber") & "", Session("ClientDetMobileFrmt"), "Phone")
                        txtFax.Text = gf_FormatPhoneNumber2(lDataReader("ClientMainFax") & "", Session("ClientDetFaxFrmt"), "Phone")
                        txtExt.Text = lDataReader("ClientMainExt") & ""
                        ' A null rate shows "0" rather than the session default set during reset.
                        If Not IsDBNull(lDataReader("MainServiceTax")) Then
                            MainServiceTax.Text = lDataReader("MainServiceTax")
                        Else
                            MainServiceTax.Text = "0"
                        End If
                        If Not IsDBNull(lDataReader("MainExpenseTax")) Then
                            MainExpenseTax.Text = lDataReader("MainExpenseTax")
                        Else
                            MainExpenseTax.Text = "0"
                        End If
                        If Not IsDBNull(lDataReader("NoTax")) Then
                            ' Under Option Strict Off the column value and the string "0" are
                            ' converted to Boolean, and "0" becomes False.
                            chkTaxExempted.Checked = lDataReader("NoTax")
                        Else
                            chkTaxExempted.Checked = "0"
                        End If
                        If Not IsDBNull(lDataReader("MSTNoItemTax")) Then
                            ChckMstToExcludeSrvctax.Checked = lDataReader("MSTNoItemTax")
                        Else
                            ChckMstToExcludeSrvctax.Checked = "0"
                        End If
                        If Not IsDBNull(lDataReader("METNoItemTax")) Then
                            ChckMetToExcludeExpnstax.Checked = lDataReader("METNoItemTax")
                        Else
                            ChckMetToExcludeExpnstax.Checked = "0"
                        End If
                        txtOther3.Text = lDataReader("ClientOther3") & ""
                        txtOther4.Text = lDataReader("ClientOther4") & ""
                        txtOther5.Text = lDataReader("ClientOther5") & ""
                        ' A null flag leaves the box unchecked.
                        If Not IsDBNull(lDataReader("Joint_Invoice")) Then
                            chkJointInvoice.Checked = lDataReader("Joint_Invoice")
                        Else
                            chkJointInvoice.Checked = False
                        End If
                        If Not IsDBNull(lDataReader("Email_Invoice")) Then
                            chkEmailInvoice.Checked = lDataReader("Email_Invoice")
                        Else
                            chkEmailInvoice.Checked = False
                        End If

                        ' The message is cleared first, so an empty column does not leave an
                        ' earlier client's message in the box.
                        txtMsgOnInvoice.Text = ""
                        cMemo = lDataReader("MessageOnInvoice") & ""
                        If cMemo.Length > 0 Then
                            txtMsgOnInvoice.Text = CRTF2Text(cMemo)
                        End If

                        ' Term and currency are only kept in session here. They are applied to the
                        ' lists after the reader is closed. A client without a term clears the one
                        ' an earlier client left in session.
                        If Not IsDBNull(lDataReader("TermID")) Then
                            Session("Clie_TermID") = lDataReader("TermID")
                        Else
                            Session("Clie_TermID") = DBNull.Value
                        End If
                        ' A null currency leaves the session value as it was, which is DBNull when
                        ' reset ran in the same call.
                        If Not IsDBNull(lDataReader("CurrencyID")) Then
                            Session("Clie_CurrencyID") = lDataReader("CurrencyID")
                        End If
                        If Not IsDBNull(lDataReader("FSID")) Then
                            ' These selections are set directly, so the stored ID must already be
                            ' an item in each list.
                            cmbsFS.SelectedValue = lDataReader("FSID")
                        End If
                        If Not IsDBNull(lDataReader("FSExpID")) Then
                            cmbFSExp.SelectedValue = lDataReader("FSExpID")
                        End If
                        If Not IsDBNull(lDataReader("DefaultGroupID")) Then
                            txtClientDefaultGroup.Text = lDataReader("DefaultGroupID") & ""
                        End If
                    End While
                    ' The currency lookup below uses the same connection, so the reader is closed
                    ' first. The Finally block closes it again in case the read failed part-way.
                    gp_CloseReader(lDataReader)
                    ' The checks run in order, so the Guid cast is reached only for a real value.
                    ' An empty GUID is treated like no term and selects the first item.
                    If Session("Clie_TermID") IsNot Nothing AndAlso Not IsDBNull(Session("Clie_TermID")) AndAlso CType(Session("Clie_TermID"), Guid) <> Guid.Empty Then
                        ddClientTerm.SelectedValue = Session("Clie_TermID").ToString()
                    Else
                        ddClientTerm.SelectedIndex = 0
                    End If
                    If Not IsDBNull(Session("Clie_CurrencyID")) Then
                        ' The GUID literal depends on the provider. For SQL an ID of abc becomes
                        ' '{abc}', and for any other provider it becomes {guid {abc}}.
                        Select Case UCase(Session("gs_DataProvider"))
                            Case Is = "SQL"
                                lQryStr = "SELECT Country FROM CurrencyMultiplier WHERE CurrencyID = '{" & Session("Clie_CurrencyID").ToString & "}'"
                            Case Else
                                lQryStr = "SELECT Country FROM CurrencyMultiplier WHERE CurrencyID = {guid {" & Session("Clie_CurrencyID").ToString & "}}"
                        End Select
                        Dim tempCurrencyCountry As String = (gf_ExecuteQueryScalar(lQryStr, CType(Session("cnGlobal"), OleDbConnection)))
                        ' The currency list is matched by country, so the currency's country picks
                        ' the item.
                        ddClientCurrency.SelectedValue = tempCurrencyCountry.ToString
                    End If
                End If
                ' Contacts are filled on every load, even when no ID was given.
                fp_fillAdditionalContacts()
            Catch ex As Exception
                ' A bare Throw passes the error to the caller with its original stack trace.
                Throw
            Finally
                gp_CloseReader(lDataReader)
                lQryStr = Nothing
                cDescription = Nothing
                cMemo = Nothing
            End Try
        End If
    End Sub


#End Region

End Class
