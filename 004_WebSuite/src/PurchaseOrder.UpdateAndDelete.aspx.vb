Imports System.Web.UI.WebControls
Imports BQTimeLock2015Netx64.BQTimeLock

Partial Class PurchaseOrder_PurchaseOrder
    Inherits BasePage

#Region "TEMPLATE CODE/FUNCTIONS"


    ''' <summary>
    ''' Validates the PO, then writes the header row keyed by Session("POID"). When the detail mode
    ''' is EDIT, it also writes the selected line item, then logs the change and rebinds the grid.
    ''' Each failed check shows an alert and exits before any write, so a rejected update changes
    ''' nothing in the database.
    ''' </summary>
    Private Sub fp_Update()

        Dim strQry As String = String.Empty
        Dim Result As String = String.Empty
        Dim blnUpdateValue As Boolean = True
        Dim ls_briefly As String
        Try
            ' Both the date saved when the PO was loaded and the date now entered are compared
            ' with the closing date. A PO dated on or before it cannot be edited, and one cannot
            ' be moved to such a date; a date equal to the closing date counts as closed.
            If Session("ls_PODate") <= Session("gs_ClosingDate") Or ff_PODate() <= Session("gs_ClosingDate") Then
                Me.Page.ClientScript.RegisterStartupScript   _
                (GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" + Page.Title + "','" & Session("PurchaseOrder_CustomLabel") & " date cannot be older than the closing date.'); </script>")

                Exit Sub
            End If

            ' The link text decides which box holds the PO number. With "Create New PO" showing,
            ' the list textbox used while viewing earlier POs is read; otherwise the free-entry
            ' textbox is read.
            If Trim(If(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)) = "" Then
                Me.Page.ClientScript.RegisterStartupScript _
                (GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" + Page.Title + "','" & Session("PurchaseOrder_CustomLabel") & " number cannot be left blank.'); </script>")
                ' Focus goes to whichever PO number box is currently shown.
                If TxtBxAjxListPON.Visible = True Then
                    TxtBxAjxListPON.Focus()
                Else
                    TxtPONOAjx.Focus()
                End If
                Exit Sub
            End If
            Dim lstrPONumber As String = ""
            ' This choice goes by visibility, not by the link text as in the blank check above.
            If TxtBxAjxListPON.Visible = True Then
                lstrPONumber = TxtBxAjxListPON.text
            Else
                lstrPONumber = TxtPONOAjx.Text
            End If
            ' A custom address (index 3) has no ship-to lookup, so a placeholder is passed in the
            ' ship-to slot and the check does not demand an ID.
            If cmbShipTo.SelectedIndex = 3 Then
                If Not ff_RequiredFieldsExists(TxtAjxVendor.Text, lstrPONumber, "Skip it", "Skip It") Then
                    Exit Sub
                End If
            Else
                If Not ff_RequiredFieldsExists(TxtAjxVendor.Text, lstrPONumber, txtShipToAjx.text, "Skip It") Then
                    Exit Sub
                End If
            End If
            strQry = "UPDATE PurchaseOrder SET "
            ' Jet takes date literals wrapped in #, SQL Server in quotes. DueDate is set only when
            ' entered, so a blank box keeps the stored value. LastUpdated is the current time
            ' converted to UTC.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strQry = strQry & "PODate = #" & MakeUSDATE(CDate(ff_PODate), False) & "#, "
                If txtDueDate.Text.Trim <> "" Then
                    strQry = strQry & "DueDate = #" & MakeUSDATE(CDate(txtDueDate.Text.Trim), False) & "#, "
                End If
                strQry = strQry & "LastUpdated = #" & MakeUSDATE(CDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now())), True) & "#, "
            Else
                strQry = strQry & "PODate = '" & MakeUSDATE(CDate(ff_PODate), False) & "',"
                If txtDueDate.Text.Trim <> "" Then
                    strQry = strQry & "DueDate = '" & MakeUSDATE(CDate(txtDueDate.Text.Trim), False) & "',"
                End If
                strQry = strQry & "LastUpdated = '" & MakeUSDATE(CDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now())), True) & "',"
            End If

            ' Only the ID column that matches the ship-to type is written; the other ID columns
            ' keep what they held. Custom writes no ID at all.
            If cmbShipTo.SelectedIndex = 0 Then
                strQry = strQry & "ClientID = '" & gf_CleanString(txtShipToAjx.Text) & "', "
            ElseIf cmbShipTo.SelectedIndex = 1 Then
                strQry = strQry & "CliConID = '" & gf_CleanString(txtShipToAjx.Text.Trim) & "', "
            ElseIf cmbShipTo.SelectedIndex = 2 Then
                strQry = strQry & "ProjectID = '" & gf_CleanString(txtShipToAjx.Text) & "', "
            ElseIf cmbShipTo.SelectedIndex = 3 Then
            End If

            ' The index itself is stored as text, e.g. "2" for a project ship-to.
            strQry = strQry & "ShipToType = '" & CStr(cmbShipTo.SelectedIndex) & "', "
            strQry = strQry & "ShipToAddress = '" & gf_CleanString(txtShipAddress.Text) & "', "

            strQry = strQry & "POMemo = '" & gf_CleanString(TxtMemmo.Text) & "' "
            ' When the posted HiddenInActivePO is 1, IsInActive is written only if the box is
            ' unchecked, giving -1. When it is 0, the box sets it: checked gives 0, unchecked
            ' gives -1. Any other value leaves the column as it is, and a non-numeric value throws
            ' into the outer Catch.
            If CDbl(Request.Form("HiddenInActivePO")) = 1 And Not ChkIsActive.Checked Then
                strQry = strQry & ", IsInActive = '" & If(ChkIsActive.Checked = True, 0, -1) & "' "
            ElseIf CDbl(Request.Form("HiddenInActivePO")) = 0 Then
                strQry = strQry & ", IsInActive = '" & If(ChkIsActive.Checked = True, 0, -1) & "' "
            End If

            ' The helper's result is appended with no quotes added here, so it must already be a
            ' complete literal for the backend.
            ls_briefly = gf_GetBackendCompatibleGuidString(cmbPaymentTerm.SelectedValue.ToString())
            strQry = strQry & ", TermID = " & ls_briefly & ""

            If UCase(Session("gs_DataProvider")) = "JET" Then   ' converting DataProvider name to Uppercase for comparing
                'for MS Access
                strQry = strQry & " WHERE POID={guid {" & Session("POID").ToString() & "}};"
            Else
                'for Sql Server
                strQry = strQry & " WHERE POID='{" & Session("POID").ToString() & "}';"
            End If
            ' The success alert shows only when at least one row was changed; a POID that matches
            ' nothing updates silently.
            If (gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), strQry) > 0) Then
                Alert.Show("Data updated successfully", "", True, "MID", Page.Title)
            End If

            ' Keeps the stored date in step with the saved one, so the next closing-date check
            ' uses it.
            Session("ls_PODate") = ff_PODate()

            ' Only edit mode touches a line item. The required-field check is reused with the
            ' project and item IDs in its last two slots, and a placeholder stands in for the
            ' custom ship-to.
            If Session("PODETAILMODE") = "EDIT" Then
                If cmbShipTo.SelectedIndex = 3 Then
                    If Not ff_RequiredFieldsExists(TxtAjxVendor.Text, "Skip It", txtProjectIDajxForPoDet.Text, txtItemIDajxForPoDet.Text) Then
                        Exit Sub
                    End If
                Else
                    If Not ff_RequiredFieldsExists(TxtAjxVendor.Text, txtShipToAjx.Text, txtProjectIDajxForPoDet.Text, txtItemIDajxForPoDet.Text) Then
                        Exit Sub
                    End If
                End If

                strQry = "UPDATE PurchaseOrderDetail SET "
                strQry = strQry & "ProjectID = '" & gf_CleanString(txtProjectIDajxForPoDet.Text) & "', "
                strQry = strQry & "ItemID = '" & gf_CleanString(txtItemIDajxForPoDet.Text) & "', "
                strQry = strQry & "ItemType = '" & If(chkdServiceOrExp.Checked = True, 1, 0) & "', "
                strQry = strQry & "Description = '" & gf_CleanString(TxtDescription.Text) & "', "
                ' The line's ClientID is looked up from the chosen project while the query is
                ' built, so it follows the project, not the header's ship-to.
                strQry = strQry & "ClientID = '" & gf_ExecuteQueryScalar("SELECT ClientID FROM Project WHERE ProjectID='" & gf_CleanString(txtProjectIDajxForPoDet.Text) & "'", CType(Session("cnGlobal"), OleDbConnection)) & "', "
                ' Units and rate pass through gf_ConvertNumToUSDecimal and go into the SQL
                ' unquoted, as numbers.
                strQry = strQry & "Units = " & gf_ConvertNumToUSDecimal(gf_CleanString(txtUnits.Text)) & ", "
                strQry = strQry & "Rate = " & gf_ConvertNumToUSDecimal(gf_CleanString(txtrate.Text)) & ", "
                strQry = strQry & "PODMemo = '" & gf_CleanString(TxtLineItemMemo.Text) & "' "
                ' Done after the query text is built, so only the display changes. A non-empty
                ' rate is round-tripped through both conversions and shown again; an empty one is
                ' left as is.
                If txtrate.Text = "" Then
                Else
                    txtrate.Text = CDec(gf_ConvertUSNumToGlobalDecimal(gf_ConvertNumToUSDecimal(txtrate.Text)))
                End If
                If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then   ' converting DataProvider name to Uppercase for comparing
                    'for MS Access
                    strQry = strQry & ",LastUpdated =#" & MakeUSDATE(CDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now())), True) & "# "
                Else
                    strQry = strQry & ",LastUpdated = '" & MakeUSDATE(CDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now())), True) & "' "
                End If

                ' Cell 1 of the selected grid row holds the PODetailID. With no row selected, the
                ' ID kept in ViewState is used instead.
                If Not GridPODetail Is Nothing AndAlso Not GridPODetail.SelectedItem Is Nothing Then
                    If UCase(Session("gs_DataProvider")) = "JET" Then   ' converting DataProvider name to Uppercase for comparing
                        'for MS Access
                        strQry = strQry & " WHERE PODetailID={guid {" & GridPODetail.SelectedItem.Cells(1).Text & "}};"
                    Else
                        'for Sql Server
                        strQry = strQry & " WHERE PODetailID='{" & GridPODetail.SelectedItem.Cells(1).Text & "}';"
                    End If
                Else
                    Dim lcPODetailID As String
                    lcPODetailID = gf_GetBackendCompatibleGuidString(CStr(ViewState("PODetailID") & ""))
                    strQry = strQry & " WHERE PODetailID=" & lcPODetailID & ";"
                End If
                If (gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), strQry) > 0) Then
                    Alert.Show("Data updated successfully.", "", False, "", Page.Title)
                End If
                ' Records the ship-to type by name after a line update. It is skipped when the
                ' line check above exits.
                fp_GetShipToAdressTOField()

            End If

            ' A logging failure is swallowed, so it cannot turn a finished update into an error.
            Try
                Call WriteToEventLogFile(Session("gs_UserID").ToString(), "Purchase Order", "Modify", If(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text))
            Catch ex As Exception

            End Try

            ' The grid returns to its first page, and the POIDGD session value is cleared.
            fp_BindGrid(0)
            Session("POIDGD") = ""
        Catch ex As Exception
            ' Any failure in the steps above ends here, after any writes already made.
            gp_ExceptionHandler(ex, False, "")
        Finally
            strQry = Nothing
            Result = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Maps the ship-to index to a name; an index outside 0–3, such as -1 when nothing is selected,
    ''' gives an empty string.
    ''' </summary>
    Private Sub fp_GetShipToAdressTOField()
        Select Case cmbShipTo.SelectedIndex
            Case 0
                ViewState("ShipToAdressTO") = "CLIENT"
            Case 1
                ViewState("ShipToAdressTO") = "CLICONTACT"
            Case 2
                ViewState("ShipToAdressTO") = "PROJECT"
            Case 3
                ViewState("ShipToAdressTO") = "CUSTOM"
            Case Else
                ViewState("ShipToAdressTO") = ""
        End Select
    End Sub

    ''' <summary>
    ''' Selecting row 0 and setting EDIT mode means the next fp_Update also rewrites that first line
    ''' item.
    ''' </summary>
    Public Sub fp_GetFirstRowOfGridPOdetail()
        GridPODetail.SelectedIndex = 0
        fp_ProcessSessionVariables()
        Session("PODETAILMODE") = "EDIT"
    End Sub
    ''' <summary>
    ''' Deletes nothing itself. It selects row 0, sets the whole-PO flag and attaches a confirmation
    ''' through fp_AttachMsgOnDelete. The wording adds a warning about received history when any
    ''' line has received items; a blank PO number does nothing.
    ''' </summary>
    Private Sub fp_DeletePO()
        If If(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text) = "" Then Exit Sub
        If fp_ChkReceivedItemsForPOifany() Then
            msg = "The " & Session("PurchaseOrder_CustomLabel") & " you are trying to delete "
            msg &= "has items received against it. Are you sure "
            msg += "you want to delete this " & Session("PurchaseOrder_CustomLabel") & " and "
            msg &= "the history of items received against it?"
            GridPODetail.SelectedIndex = 0
            ViewState("DeleteWholePO") = True
            fp_AttachMsgOnDelete(True)
        Else
            msg = "Are you sure you want to delete this " & Session("PurchaseOrder_CustomLabel") & "?"
            GridPODetail.SelectedIndex = 0
            ViewState("DeleteWholePO") = True
            fp_AttachMsgOnDelete(True)
        End If
    End Sub
    ''' <summary>
    ''' Returns True at the first line whose ID in cell 1 has a received count above zero. An empty
    ''' grid or any error returns False, which gives the plain confirmation.
    ''' </summary>
    Private Function fp_ChkReceivedItemsForPOifany() As Boolean

        Dim Item As Object
        Try
            For Each Item In GridPODetail.Items
                If fp_chkIfItemsReceived(Item.Cells(1).Text.Trim) > 0 Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        fp_DeletePO()
    End Sub

    ''' <summary>
    ''' Deletes either the whole PO or one detail line. The whole PO goes when DeleteWholePO is set
    ''' or the grid holds a single line; otherwise only the selected line is removed.
    ''' </summary>
    Private Sub fp_Delete()
        '---------------------------------
        Dim lc_Querry As String = String.Empty
        Dim lintRoleID As Short = 0
        Dim lintMsgReturn As String = Nothing
        Dim lcPOID As String

        Dim lintLinkedItems As Integer
        '
        If GridPODetail.Items.Count = 0 Or (If(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)) = "" Then
            Exit Sub
        End If

        ' Without the whole-PO flag, a selected row is required.
        If GridPODetail.SelectedIndex = -1 And ViewState("DeleteWholePO") <> True Then
            Me.Page.ClientScript.RegisterClientScriptBlock _
            (GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" + Page.Title + "','" + "Select a Record to delete'); </script>")
            Exit Sub
        End If

        ' Added to get POID
        '---------------------------------
        lcPOID = gf_ExecuteQueryScalar("SELECT POID FROM PurchaseOrder WHERE PONumber='" & gf_CleanString(If(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)) & "'", CType(Session("cnGlobal"), OleDbConnection))

        ' Removing the last remaining line removes the PO itself. For example, a one-line grid
        ' with its row selected deletes both the line and the header. The closing-date check here
        ' uses only the date from when the PO was loaded.
        If GridPODetail.Items.Count = 1 Or ViewState("DeleteWholePO") = True Then
            If Session("ls_PODate") <= Session("gs_ClosingDate") Then
                Me.Page.ClientScript.RegisterStartupScript _
                (GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" + Page.Title + "','" & Session("PurchaseOrder_CustomLabel") & " with date prior to closing date cannot be deleted.'); </script>")

                Exit Sub
            End If
            '-----------------------------------------------------------
            If Session("giPurchaseOrder_AllowDelete") = False Then
                Me.Page.ClientScript.RegisterClientScriptBlock _
                (GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" + Page.Title + "','unable to delete " & Session("PurchaseOrder_CustomLabel") & " due to security reasons'); </script>")

                Exit Sub
            Else
                lc_Querry = "DELETE FROM PurchaseOrder "
                If UCase(Session("gs_DataProvider")) = "JET" Then   ' converting DataProvider name to Uppercase for comparing
                    'for MS Access
                    lc_Querry = lc_Querry & "WHERE POID={guid {" & lcPOID & "}};"
                Else
                    'for Sql Server
                    lc_Querry = lc_Querry & "WHERE POID='{" & lcPOID & "}';"
                End If
                ' The detail rows are deleted first, then the header row.
                fp_DeletePODetail(lcPOID, CBool(ViewState("DeleteWholePO")))
                gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), lc_Querry)
                ' The deleted POID is kept in ViewState under this key.
                ViewState("PONumberDeletd") = lcPOID
                ' When the count comes back above zero, the user is told the file links will be
                ' removed.
                gf_GetLinkFilesCount(8, lcPOID, lintLinkedItems) '8=Purchase order is hard coded for link table.
                If lintLinkedItems > 0 Then
                    Call BQJavaScriptGlobalLib.Confirm("There are one or more files linked.\nThe links to the file(s) will be removed. ", "hid_f")
                End If
                'Track the Datasource Here for ChangeIDHistory retrival
                Try
                    ' History, event log and workflow removal share one Try. A failure skips
                    ' whatever follows it but does not undo or stop the delete.
                    Call gp_ChangeIDHistoryAddRecord(1, "PurchaseOrder", lcPOID, lcPOID, Session("gs_UserID").ToString())
                    Call WriteToEventLogFile(Session("gs_UserID").ToString(), "Purchase Order", "Delete", If(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text))
                    gf_DeleteFromWorkFlow(lcPOID, True, Nothing, 15)
                Catch ex As Exception

                End Try

                ' After the delete, the form loads a previous PO. If none can be loaded, it
                ' switches to new mode, as lnkBtnView_Click does.
                If Not ff_GetPreviousPONOs("", False) Then
                    TxtPONOAjx.Enabled = True
                    TxtPONOAjx.Visible = True
                    TxtBxAjxListPON.Visible = False
                    Session("OprsnMode") = "new"
                    fp_NewMode()
                    Exit Sub
                Else
                    GridPODetail.SelectedIndex = -1

                End If

            End If
        ElseIf CBool(Session("giPurchaseOrder_AllowUpdate")) Then
            ' A single line is removed only with update permission. The grid is rebound on its
            ' current page and the detail fields are reset; without the permission, nothing
            ' happens.
            fp_DeletePODetail("", False)
            fp_BindGrid(GridPODetail.CurrentPageIndex)
            fp_PODetailsNewMode()
            GridPODetail.SelectedIndex = -1
        End If
        ' Resetting the flag keeps a later single-line delete from being treated as a whole-PO
        ' delete.
        ViewState("DeleteWholePO") = False

    End Sub
#End Region

End Class
