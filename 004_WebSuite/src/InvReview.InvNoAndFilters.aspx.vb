#Region "Imports"

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO


#End Region

Imports BQSecurityEncryption = CSBQTimeLock2015NETx64.BQSecurityEncryption


Partial Public Class InvReview
    Inherits BasePage

#Region "    Functions                   "

    Private Sub fp_UpdateInvNo()
        Dim ldr() As DataRow, dt As DataTable
        Dim varTemp As String = ""
        Dim strTransactionID As String = ""

        ' The cached invoice table from session. It is written back at the rename step, and the
        ' Finally block disposes it on every path out of this method, including the early exits.
        dt = Session("dtIR")
        Dim strSQLString As String = ""
        Dim strExist As String
        Dim msg As String

        strExist = ""
        msg = ""

        Try
            Dim strPaymentMsg As String
            Dim strInvalid As String

            '---- if none of the grid rows selected
            If gridIR.SelectedIndex < 0 Then
                ' RegisterClientScriptBlock keeps only the first block for a given type and key,
                ' so only one "Alert Message" script is emitted per request.
                Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Invoice Review','Nothing selected.'); </script>")
                Exit Sub
            End If
            ' Cell 27 of the grid row holds the value of the DataTable's "Row" column, which links
            ' the selected grid row to its cached data row. If nothing matches, ldr(0) throws and
            ' the Catch below reports "Invoice update failed".
            ldr = dt.Select("Row=" & gridIR.Items(gridIR.SelectedIndex).Cells(27).Text)



            ' This is the edited invoice number, trimmed. It is empty if the row has no
            ' txtInvoiceNo control, and the blank check below then rejects it.
            varTemp = ff_GetTemplateCellValue(gridIR.SelectedIndex, "txtInvoiceNo").Trim()

            '--- check if template is selected... if yes, changed template if necessary 
            If Session("InvTemplatePath") IsNot Nothing AndAlso Session("InvTemplatePath") <> "" Then
                ' msg is still empty here, so any non-empty template path in session is applied
                ' through fp_changeTemplate, together with the row key, the grid item and the
                ' matching data rows.
                If msg <> Session("InvTemplatePath").ToString() Then
                    msg = Session("InvTemplatePath")
                    fp_changeTemplate(msg, gridIR.Items(gridIR.SelectedIndex).Cells(27).Text, gridIR.Items(gridIR.SelectedIndex), ldr)
                End If
            End If


            '--- check if invoice has been posted or not 
            If Session("AllowEditingOfPostedInvoice") = False And Not ldr(0)("TransactionInvSendBill").ToString = "Y" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Invoice Review','You can not change a posted invoice.'); </script>")
                ' Each rejection puts the stored Inv# back into the textbox, so the grid does not
                ' keep showing an invoice number that was never saved.
                fp_SetTemplateCellValue(gridIR.SelectedIndex, "txtInvoiceNo", ldr(0)("Inv#"))
                Exit Sub
            End If

            '--- dont change the invoice number 
            If varTemp = "" Then
                ' This check runs after the posted check, so a blank number on a blocked invoice
                ' reports the posted message instead.
                Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Invoice Review','Invoice number cannot be blank.'); </script>")
                fp_SetTemplateCellValue(gridIR.SelectedIndex, "txtInvoiceNo", ldr(0)("Inv#"))
                Exit Sub
            End If

            '---- if Last PrintedOn date has changed
            If ldr(0)("LastPrintedOn") <> DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtPrintedOn"), TextBox).Text.Trim Then

                ' The UPDATE only runs when the textbox holds a date after "&nbsp;" is stripped.
                ' Clearing the field therefore leaves the stored LastPrintedOn unchanged.
                strSQLString = "UPDATE TransactionTable "
                If DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtPrintedOn"), TextBox).Text.Replace("&nbsp;", "") <> "" Then
                    ' CDate parses the text with the current culture. MakeUSDATE and
                    ' gf_AppendSQLInsertString then format it as a DATE literal for the session's
                    ' data provider. Text that CDate cannot parse throws into the Catch.
                    strSQLString = strSQLString & " SET TransactionTable.LastPrintedOn = " _
                                    & gf_AppendSQLInsertString(MakeUSDATE(CDate(DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtPrintedOn"), TextBox).Text)), "DATE", Session("gs_DataProvider"))

                    ' The date change is keyed by this row's TransactionID, formatted as a GUID
                    ' literal, and not by the invoice number.
                    strSQLString = strSQLString & " WHERE TransactionTable.TransactionID = " _
                                  & gf_AppendSQLInsertString(ldr(0)("TransactionID").ToString(), "GUID", Session("gs_DataProvider")) & ";"
                    gf_ExecuteQuery(Session("cnGlobal"), strSQLString)
                End If
            End If

            ' save Emailed on Date info 
            If ldr(0)("LastEmailedOn") <> DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtEmailedOn"), TextBox).Text.Trim Then
                ' This follows the same pattern as the printed date: an emptied field is not
                ' written, and only a parsable date updates LastEmailedOn.
                If (DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtEmailedOn"), TextBox).Text.Replace("&nbsp;", "")) <> "" Then
                    strSQLString = "UPDATE TransactionTable "
                    strSQLString = strSQLString & " SET TransactionTable.LastEmailedOn = " _
                                     & gf_AppendSQLInsertString(MakeUSDATE(CDate(DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtEmailedOn"), TextBox).Text)), "DATE", Session("gs_DataProvider"))
                    strSQLString = strSQLString & " WHERE TransactionTable.TransactionID = " _
                                  & gf_AppendSQLInsertString(ldr(0)("TransactionID").ToString(), "GUID", Session("gs_DataProvider")) & ";"
                    gf_ExecuteQuery(Session("cnGlobal"), strSQLString)
                End If
            End If


            '---- Update ProjectPO and LateFee Amount if changed 
            fp_UpdateLateFeeAmountAndProjectPoNum(ldr)


            '---- unchanged inv #
            If ldr(0)("Inv#") = varTemp Then

                ' When the number is unchanged, the invoice date and batch change is applied here
                ' with the current rows. When it is changed, the same call runs after the rename
                ' instead.
                fp_DateBatchChange(CDate(DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceDate"), TextBox).Text),
                                   gridIR.Items(gridIR.SelectedIndex).Cells(27).Text, gridIR.Items(gridIR.SelectedIndex), ldr)
            End If

            ' Custom fields are saved under the old invoice number, before any rename, so the
            ' WHERE clause still matches the existing rows. The rename then moves those same rows
            ' to the new number.
            fp_UpdateCustomFields(ldr(0)("Inv#").ToString(), gridIR)

            ' With no rename to make, the method ends here. The rest of the method runs only for a
            ' new invoice number.
            If ldr(0)("Inv#") = varTemp Then
                ldr = Nothing
                dt.Dispose()
                Exit Sub
            End If
            strTransactionID = ldr(0)("TransactionID")


            '---- Allow to change in Inv no if not blank and have no payment. 
            strSQLString = "SELECT TransactionTable.TransactionID FROM TransactionTable "
            ' This looks for any transaction row that carries the old invoice number and has a
            ' PayID. An empty scalar result is treated as "no payments".
            strSQLString = strSQLString & " WHERE ((TransactionTable.PayID Is Not Null) "     '---check if payments exists for selected invoice
            strSQLString = strSQLString & " AND (TransactionTable.TransactionInvNum = '" & ldr(0)("Inv#").ToString().Replace("'", "''") & "'));"
            strExist = gf_ExecuteQueryScalar(strSQLString, Session("cnGlobal"))

            If Not (strExist = "") Then           '' Payment exists 
                strPaymentMsg = "Invoice #:" & ldr(0)("Inv#") & " can not be changed because there are payment(s) "
                strPaymentMsg = strPaymentMsg & "associated with this invoice."
                ' JavaScriptStringEncode escapes quotes in the message, so an invoice number
                ' containing an apostrophe cannot break the script string.
                Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Invoice Review','" + System.Web.HttpUtility.JavaScriptStringEncode(strPaymentMsg) + "'); </script>")

                fp_SetTemplateCellValue(gridIR.SelectedIndex, "txtInvoiceNo", ldr(0)("Inv#"))
                Exit Sub
            End If

            ' In draft mode the number is wrapped in angle brackets before the duplicate check, so
            ' the check uses the form that will be stored. For example "1045" becomes "<1045>",
            ' "<1045" becomes "<1045>", and "<1045>" stays as it is.
            If chkDraftInv.Checked = True Then
                If Not (Left(varTemp, 1) = "<") Then
                    varTemp = "<" & varTemp
                End If
                If Not (Right(varTemp, 1) = ">") Then
                    varTemp = varTemp & ">"
                End If
            End If

            '---- check if already exist. 
            strSQLString = "SELECT COUNT(*) FROM TransactionTable "
            ' This counts rows across the whole table that already use the new number. The method
            ' continues only if the count comes back as exactly "0".
            strSQLString = strSQLString & " WHERE (TransactionTable.TransactionInvNum = '" & varTemp.Replace("'", "''") & "');"

            strExist = gf_ExecuteQueryScalar(strSQLString, Session("cnGlobal"))
            If Not (strExist = "0") Then      ' Already exist
                strInvalid = "Invoice #:" & ldr(0)("Inv#") & " can not be changed because the new invoice number " & Trim(varTemp)
                strInvalid = strInvalid & " you are trying to assign is already in use."
                Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Invoice Review','" + System.Web.HttpUtility.JavaScriptStringEncode(strInvalid) + "'); </script>")

                fp_SetTemplateCellValue(gridIR.SelectedIndex, "txtInvoiceNo", ldr(0)("Inv#"))
                Exit Sub
            End If

            '----  update updateInvoicenumber
            strSQLString = "UPDATE TransactionTable "
            ' The rename changes every row with the old invoice number, not just this
            ' TransactionID. ReferenceNum and RFNumber are re-derived from the new number, and
            ' appending "" turns a Nothing result into an empty string.
            strSQLString = strSQLString & " SET TransactionTable.TransactionInvNum = '" & varTemp.Trim.Replace("'", "''") & "' "
            strSQLString += ", TransactionTable.ReferenceNum = '" & Replace(gf_GETReferenceNum(varTemp.Trim) & "", "'", "''") & "' "
            strSQLString += ", TransactionTable.RFNumber = '" & Replace(gf_GetRFNumber(varTemp.Trim) & "", "'", "''") & "' "
            strSQLString += " WHERE TransactionTable.TransactionInvNum = '" & ldr(0)("Inv#").ToString().Replace("'", "''") & "';"

            gf_ExecuteQuery(Session("cnGlobal"), strSQLString)

            '---- Updating link file attachment 
            fp_UpdateAttachmentToNewInv(CStr(ldr(0)("Inv#")), varTemp)

            ' The cached row is updated to match the database, and the table is stored back in
            ' session so later postbacks see the new Inv#. The attachment update above had to run
            ' first, because it still needs the old Inv# from this row.
            ldr(0).BeginEdit()
            ldr(0)("Inv#") = Trim(varTemp)
            ldr(0).EndEdit()
            Session("dtIR") = dt
            fp_DateBatchChange(CDate(DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceDate"), TextBox).Text),
                               gridIR.Items(gridIR.SelectedIndex).Cells(27).Text, gridIR.Items(gridIR.SelectedIndex), ldr)

            ' The invoice list is reloaded and the invoice combos are refilled for the current
            ' draft setting, so the filter lists include the new number.
            fp_RetrieveInvoices(False)

            fp_FillInvoiceCombos(chkDraftInv.Checked)

            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Invoice Review','Invoice number was changed successfully!'); </script>")
            Exit Sub

        Catch ex As Exception
            ' This catches any failure in the steps above, including errors rethrown by
            ' fp_UpdateLateFeeAmountAndProjectPoNum. It reports ex.Message and does not undo
            ' updates that already ran.
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Invoice Review','" + System.Web.HttpUtility.JavaScriptStringEncode("Invoice update failed: " & ex.Message) + "'); </script>")
            Exit Sub
        Finally
            If dt IsNot Nothing Then dt.Dispose()
            ldr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' This re-points file attachments from the old invoice to the new one. Both LinkedRecordID
    ''' values are built by gf_GetFileLinkedRecordIDFormat with the Invoice entry type, so they must
    ''' match the format used when the attachments were linked.
    ''' </summary>
    Private Sub fp_UpdateAttachmentToNewInv(oldInvNo As String, newInvNo As String)
        '----  update link file attachment record with new invoice number
        Dim strSQLString As String

        strSQLString = "UPDATE LinkedFiles "
        strSQLString &= " SET LinkedRecordID=" & gf_GetFileLinkedRecordIDFormat(FileAttachmentEntryType.Invoice, newInvNo) & " "
        strSQLString &= " WHERE LinkedRecordID=" & gf_GetFileLinkedRecordIDFormat(FileAttachmentEntryType.Invoice, oldInvNo) & ";"
        gf_ExecuteQuery(Session("cnGlobal"), strSQLString)
    End Sub

    Private Sub fp_UpdateCustomFields(ByVal pInvNo As String, pgrid As DataGrid)
        Dim strSQLString As String = ""

        ' The custom-field helper is created on first use and reused afterwards.
        If objCustomUIIR Is Nothing Then
            objCustomUIIR = New clsCustomFields
        End If

        ' If validation of the Other fields fails, the method exits without writing anything and
        ' without showing an alert of its own.
        If objCustomUIIR.ValidateOtherFieldsForTypes(Me.Page) = False Then Exit Sub

        strSQLString = "UPDATE TransactionTable "
        ' Other1 to Other5 are all read from the selected row of the grid that was passed in. Each
        ' value is trimmed, and its single quotes are doubled for the SQL literal.
        strSQLString = strSQLString & " SET TransactionTable.Other1 = '" & DirectCast(pgrid.Items(pgrid.SelectedIndex).FindControl("txtOther1"), TextBox).Text.Trim.Replace("'", "''") & "' "
        strSQLString = strSQLString & ", TransactionTable.Other2 = '" & DirectCast(pgrid.Items(pgrid.SelectedIndex).FindControl("txtOther2"), TextBox).Text.Trim.Replace("'", "''") & "' "
        strSQLString = strSQLString & ", TransactionTable.Other3 = '" & DirectCast(pgrid.Items(pgrid.SelectedIndex).FindControl("txtOther3"), TextBox).Text.Trim.Replace("'", "''") & "' "
        strSQLString = strSQLString & ", TransactionTable.Other4 = '" & DirectCast(pgrid.Items(pgrid.SelectedIndex).FindControl("txtOther4"), TextBox).Text.Trim.Replace("'", "''") & "' "
        strSQLString = strSQLString & ", TransactionTable.Other5 = '" & DirectCast(pgrid.Items(pgrid.SelectedIndex).FindControl("txtOther5"), TextBox).Text.Trim.Replace("'", "''") & "' "
        strSQLString = strSQLString & " WHERE TransactionTable.TransactionInvNum = '" & Replace(pInvNo, "'", "''") & "';"
        gf_ExecuteQueryScalar(strSQLString, Session("cnGlobal"))

    End Sub

    Private Sub fp_UpdateLateFeeAmountAndProjectPoNum(ByVal ldr() As DataRow)
        Try
            Dim strSQLString As String = ""
            Dim varTemp As String

            '---- Update ProjectPO if changed 
            If ldr(0)("ProjectPO") & "" <> DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtProjectPONumber"), TextBox).Text.Trim Then
                strSQLString = "UPDATE TransactionTable SET "

                If DirectCast(gridIR.Items(gridIR.SelectedIndex).Cells(1).FindControl("txtProjectPONumber"), TextBox).Text.Replace("&nbsp;", "") <> "" Then
                    strSQLString = strSQLString & "ProjectPO='" &
                        DirectCast(gridIR.Items(gridIR.SelectedIndex).Cells(1).FindControl("txtProjectPONumber"), TextBox).Text.Replace("&nbsp;", "").Replace("'", "''") & "' "
                Else
                    ' An emptied PO field is saved as an empty string rather than NULL.
                    strSQLString = strSQLString & "ProjectPO=''"
                End If

                strSQLString = strSQLString & " WHERE TransactionTable.TransactionID = " _
                                            & gf_AppendSQLInsertString(ldr(0)("TransactionID").ToString(), "GUID", Session("gs_DataProvider")) & ";"
                gf_ExecuteQueryScalar(strSQLString, Session("cnGlobal"))
            End If

            ' The net amount goes through gf_ConvertNumToUSDecimal first, so the value placed in
            ' the SQL uses the US decimal format.
            varTemp = gf_ConvertNumToUSDecimal(DirectCast(gridIR.Items(gridIR.SelectedIndex).Cells(1).FindControl("txtEditNetAmnt"), TextBox).Text.Replace("&nbsp;", ""))

            If IsNothing(varTemp) Or varTemp = "" Then
                varTemp = "0"
            End If

            ' Non-numeric or negative input becomes 0. For example, "-5" and "abc" both end up as
            ' "0", and "0" never passes the gate below, so no update is made.
            If Not IsNumeric(varTemp) OrElse Val(varTemp) < 0 Then
                varTemp = 0
            End If

            ' The statement is built every time but runs only when all four conditions below hold.
            ' Its WHERE clause also restricts it to late-fee rows.
            strSQLString = "UPDATE TransactionTable SET TransactionTable.TransactionInvBillAmt=" & varTemp & " "
            strSQLString = strSQLString & " WHERE TransactionTable.isLateFeeInvoice <> 0 and TransactionTable.TransactionID = " _
                                          & gf_AppendSQLInsertString(ldr(0)("TransactionID").ToString(), "GUID", Session("gs_DataProvider")) & ";"

            ' The amount is written only when the page allows editing late-fee amounts, the row is
            ' a late-fee invoice, the amount is not zero, and TransactionInvSendBill is not "B".
            If ViewState("AllowEditNetBillAmountOnLateFee_IR") = True Then
                If ldr(0)("isLateFeeInvoice") & "" <> "0" Then
                    If varTemp <> "0" Then
                        If ldr(0)("TransactionInvSendBill") & "" <> "B" Then
                            gf_ExecuteQueryScalar(strSQLString, Session("cnGlobal"))
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Throw rethrows the exception with its original stack, so the caller's Catch shows it
            ' as "Invoice update failed".
            Throw
        End Try
    End Sub

    Private Function ff_GetTemplateCellValue(ByVal rowID As Integer, ByVal controlName As String) As String

        Dim ctl As TextBox

        ' The row's own control, whatever the generated row names (see fp_SetTemplateCellValue).
        ctl = gridIR.Items(rowID).FindControl(controlName)

        If ctl IsNot Nothing Then
            ' The value is trimmed. A row without this control gives an empty string rather than
            ' an error.
            Return ctl.Text.Trim

        Else
            Return String.Empty

        End If

    End Function


    ''' <summary>
    ''' This restores one filter: it sets the checkbox, reselects the saved list indexes, and then
    ''' writes a summary into the textbox.
    ''' </summary>
    Sub gp_SetFilterSettings(ByRef chk As CheckBox, ByRef lstBox As ListBox, ByRef txtBox As TextBox,
                                ByVal chkVal As Boolean, ByVal lBoxSel As String, Optional ByVal SingleCol As Boolean = False)
        Dim i As Int16
        Dim iCount As Integer = 0
        Dim selID As Integer

        chk.Checked = chkVal
        fp_GridSelectSavedRows(lstBox, lBoxSel)  'search for saved selected Items and select them

        For i = 0 To lstBox.Items.Count - 1     'count selected items
            If lstBox.Items(i).Selected Then
                iCount += 1
                selID = i                           'remember last selected... only one if count is 1
            End If
        Next

        If iCount > 1 Then
            ' With several selections the textbox shows a count. For example, three selected items
            ' give "3 Items Selected".
            txtBox.Text = iCount & " Items Selected"
        ElseIf iCount = 1 And Not SingleCol Then
            ' In multi-column lists an item's text has the form "code|. description", and only the
            ' part before "|. " is shown. For example, "P100|. Main St" shows "P100". This
            ' requires the text to contain "|. ".
            txtBox.Text = lstBox.Items(selID).Text.Substring(0, lstBox.Items(selID).Text.IndexOf("|. "))
        ElseIf iCount = 1 And SingleCol Then
            txtBox.Text = lstBox.Items(selID).Text
        Else
            txtBox.Text = ""
        End If
    End Sub

    Friend Sub fp_GridSelectSavedRows(ByRef lstBox As ListBox, ByVal MyList As String)
        Dim i As Int16
        Dim intSelectedArray() As String

        ' retrieve the setting and search for Selected Itemed, 
        ' select them to match the saved settings
        If MyList = "" Then Exit Sub
        ' The saved string is a list of item indexes separated by "|". With errors resumed, an
        ' entry that is empty or out of range is skipped. For example, "3|7|" selects items 3 and
        ' 7 and ignores the empty last entry.
        On Error Resume Next

        '---- put saved value into an array.
        intSelectedArray = Split(MyList, "|")

        '------ now search for all selected column based on the saved values 
        For i = 0 To intSelectedArray.Length - 1
            ' Each string entry is converted implicitly to an integer index.
            lstBox.Items(intSelectedArray(i)).Selected = True
        Next i
    End Sub

    ''' <summary>
    ''' This loads the rows-per-page choice for the current user, whose ID is upper-cased, and uses
    ''' the current selection as the default.
    ''' </summary>
    Private Sub fp_GetIRSettings()
        '-- set up numberof rows in displaygrid 

        ddRows.SelectedIndex = gf_GetSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_IR", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)


    End Sub

    ''' <summary>
    ''' This saves every filter in one comma-separated string under IR_DisplaySettings, and the
    ''' reading code must parse it in this exact order. Each list pattern adds two comma fields.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim strTemp As String
        Dim strUser As String = Session("gs_UserID").ToUpper

        Try
            Dim strSetting As String

            strSetting = ff_GetSettingsPattern(chkInv, lbInvNo)
            strTemp = strSetting

            strSetting = ff_GetSettingsPattern(chkProj, lbProject)
            strTemp = strTemp & "," & strSetting

            strSetting = ff_GetSettingsPattern(chkClient, lbClient)
            strTemp = strTemp & "," & strSetting
            strSetting = ff_GetSettingsPattern(chkCG, lbCG)
            strTemp = strTemp & "," & strSetting

            strSetting = ff_GetSettingsPattern(chkPG, lbPG)
            strTemp = strTemp & "," & strSetting

            strSetting = ff_GetSettingsPattern(chkPM, lbPM)
            strTemp = strTemp & "," & strSetting


            strTemp = strTemp & "," & txtDateFrom.Text
            strTemp = strTemp & "," & txtDateTo.Text
            ' CInt of a Boolean gives -1 for True and 0 for False, so checkbox states are stored
            ' as -1 or 0.
            strTemp = strTemp & "," & CInt(chkISC.Checked)

            strTemp = strTemp & "," & CInt(chkISO.Checked)
            strTemp = strTemp & "," & CInt(chkUnprinted.Checked)
            strTemp = strTemp & "," & CInt(chkPrinted.Checked)

            strTemp = strTemp & "," & CInt(chkDraftInv.Checked)

            strTemp = strTemp & "," & txtLateFeeDate.Text
            strTemp = strTemp & "," & CInt(chkLateFee.Checked)

            strSetting = ff_GetSettingsPattern(chkPM, lbPM)
            strTemp = strTemp & "," & strSetting

            strTemp = strTemp & "," & CInt(chkFilters.Checked)
            strTemp = strTemp & "," & CInt(chkDated.Checked)

            strTemp = strTemp & "," & txtInvNo.Text
            strTemp = strTemp & "," & txtProj.Text
            strTemp = strTemp & "," & txtClient.Text
            strTemp = strTemp & "," & txtPM.Text
            strTemp = strTemp & "," & txtPG.Text
            strTemp = strTemp & "," & txtCG.Text

            ' Any exception is swallowed by the empty Catch, so when saving fails the settings are
            ' simply not stored and the user is not told.
            gf_WriteSettings(Session("cnGlobal"), "IR_DisplaySettings", strTemp, True, strUser)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This builds "check,indexes" for one filter. For example, a checked box with items 2 and 5
    ''' selected goes "-1", "-1,", "-1,2|", "-1,2|5|", and the trailing "|" is then cut off, leaving
    ''' "-1,2|5". That index form is what fp_GridSelectSavedRows reads.
    ''' </summary>
    Private Function ff_GetSettingsPattern(ByRef chk As CheckBox, ByRef lstBox As ListBox) As String
        Dim boolEmpty As Boolean = False
        Dim strSetting As String = CInt(chk.Checked)
        Dim i As Int16
        For i = 0 To lstBox.Items.Count - 1
            If lstBox.Items(i).Selected Then
                If boolEmpty = False Then
                    strSetting = strSetting & ","
                End If
                strSetting = strSetting & i.ToString & "|"
                boolEmpty = True
            End If
        Next i
        If boolEmpty = False Then
            ' With no list selection the result is "0,N", whatever the checkbox state is.
            ff_GetSettingsPattern = "0,N"
        Else
            ff_GetSettingsPattern = strSetting.Substring(0, strSetting.Length - 1)
        End If
    End Function

    ''' <summary>
    ''' This loads the per-user sort fields for the employee, project and client lists into session.
    ''' They default to EmployeeID, ProjectID and ClientID when nothing has been saved.
    ''' </summary>
    Private Sub fp_GetOtherSettings()

        Dim sTemp As String = UCase(Session("gs_UserID"))

        Session("IR_EmployeeListSortField") = gf_GetSettings(Session("cnGlobal"), "IR_EMP_SORTFLD", "EmployeeID", True, sTemp)
        Session("IR_ProjectListSortField") = gf_GetSettings(Session("cnGlobal"), "IR_PROJ_SORTFLD", "ProjectID", True, sTemp)
        Session("IR_ClientListSortField") = gf_GetSettings(Session("cnGlobal"), "IR_CLIENT_SORTFLD", "ClientID", True, sTemp)

    End Sub

#End Region

End Class
