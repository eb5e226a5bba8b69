' Loads a purchase order header into the page's controls, fills the order-number dropdown, and
' saves either a new order header with its first detail line or a detail line for an order that
' already exists. Calls pass state to each other through Session keys (POID, ls_PODate, POMODE,
' PODETAILMODE, OprsnMode) and ViewState keys (ApprovalStatus, POClientManager, PONumFull and
' others), not through parameters. For example, fp_FillPurchaseOrder leaves PODETAILMODE at "NEW",
' and the save routine reads that value to choose its branch. The save click runs
' FP_SavePOWithDetails, which checks the closing date, the number and the required fields, writes
' through an OleDb adapter and command builder, and then rebinds the grid. ff_PODate turns the
' date box into the value that is stored and compared.
Imports BQAccounting
Imports BQTimeLock
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls


Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits BasePage

    ''' <summary>
    ''' Filled with "Created By:- " followed by the order's CreatedBy column when an order is
    ''' loaded.
    ''' </summary>
    Protected WithEvents LblCreatedBy As Label
    ''' <summary>
    ''' Read on a new-order save: "True" takes the number from ff_getLastPONum, "False" blanks the
    ''' number box, resets this field to "" and aborts the save.
    ''' </summary>
    Protected WithEvents hdnGetNewPONumber As HiddenField

#Region "Purchase Order"


    ''' <summary>
    ''' When showSubmittedPO is True, oPOID is treated as a PO number and resolved to its POID
    ''' first. Otherwise the POID already in Session is used. The mode flags and the grid are set
    ''' after the read whether or not a row was found.
    ''' </summary>
    Sub fp_FillPurchaseOrder(Optional ByVal oPOID As String = "", Optional ByVal showSubmittedPO As Boolean = False)
        fp_ClearPurchaseOrder()
        Dim dtrPurchaseOrder As IDataReader = Nothing
        Dim strSQLQuery As String = String.Empty
        Dim strISO As String = String.Empty
        Dim struName As String = String.Empty
        Dim dtPODate As DateTime
        Dim strCityState As String = String.Empty
        Dim ls_str As String = ""
        Dim lsGuidOnly As String

        Try
            If showSubmittedPO Then
                ' The looked-up POID goes into Session so the rest of the method reads the same
                ' key as the normal path.
                Dim lsPOID As String = gf_ExecuteQueryScalar("SELECT POID FROM PurchaseOrder WHERE PONumber = '" & oPOID.Replace("'", "''") & "';", CType(Session.Item("cnGlobal"), OleDbConnection))
                Session.Item("POID") = lsPOID
            End If

            ' The value returned here is used as the bare GUID text in the query, and an empty
            ' result stops the load right after the form was cleared.
            lsGuidOnly = gf_IsGuidMalformed(Session.Item("POID"))
            If lsGuidOnly = "" Then
                Exit Sub
            End If

            If Not String.IsNullOrEmpty(Convert.ToString(Session.Item("POID"))) Then
                ViewState.Item("guidPOID") = Session.Item("POID")
            Else
                Session.Item("POID") = ""
                ViewState.Item("guidPOID") = Session.Item("POID")
            End If

            ' The SQL provider compares against a braced string literal, '{guid}', while other
            ' providers get the ODBC-style {guid {...}} escape around the same text.
            If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                strSQLQuery = "SELECT * FROM PurchaseOrder WHERE POID = '{" & lsGuidOnly & "}';"
            Else
                strSQLQuery = "SELECT * FROM PurchaseOrder WHERE POID = {guid {" & lsGuidOnly & "}};"
            End If

            dtrPurchaseOrder = gf_ExecuteReader(strSQLQuery, CType(Session.Item("cnGlobal"), OleDbConnection))
            If dtrPurchaseOrder.Read Then
                ' Appending "" turns a DBNull column into an empty string before CStr. The vendor
                ' box is locked once an order is loaded.
                TxtAjxVendor.Text = CStr(dtrPurchaseOrder("VendorID") & "")
                TxtAjxVendor.ReadOnly = True
                ' The ShipToType index chosen here decides below which id column fills
                ' txtShipToAjx: 0 uses ClientID, 1 uses CliConID, 2 uses ProjectID.
                cmbShipTo.SelectedIndex = CInt(dtrPurchaseOrder("ShipToType") & "")
                txtShipAddress.Text = CStr(dtrPurchaseOrder("ShipToAddress") & "")
                ls_str = CStr(dtrPurchaseOrder("POMemo") & "")
                If ls_str <> "" Then
                    ' The memo is passed through CRTF2Text before display. Blank memos skip the
                    ' conversion.
                    ls_str = CRTF2Text(ls_str)
                End If
                TxtMemmo.Text = ls_str

                ' When PODate is null, ls_PODate takes the date that a blank box gives.
                If Not IsDBNull(dtrPurchaseOrder.Item("PODate")) Then
                    ' The date also goes to Session ls_PODate, which the save routine compares
                    ' with the closing date when the grid has rows.
                    dtPODate = CDate(dtrPurchaseOrder.Item("PODate"))
                    Session.Item("ls_PODate") = dtPODate
                    txtPODate.Text = CStr(dtPODate)
                Else
                    txtPODate.Text = ""
                    Session.Item("ls_PODate") = ff_PODate()
                End If

                txtDueDate.Text = CStr(dtrPurchaseOrder("DueDate") & "")

                ' Reset first so a value left from an earlier order does not stay. Only a client
                ' ship-to (index 0) sets it, to that client's EmployeeID.
                ViewState.Item("POClientManager") = ""
                If cmbShipTo.SelectedIndex = 0 Then
                    txtShipToAjx.Text = CStr(dtrPurchaseOrder("ClientID") & "")
                    ViewState.Item("POClientManager") = gf_ExecuteQueryScalar("SELECT EmployeeID from Client where ClientID='" & txtShipToAjx.Text.Trim().Replace("'", "''") & "'", CType(Session.Item("cnGlobal"), OleDbConnection)) & ""


                ElseIf cmbShipTo.SelectedIndex = 1 Then
                    txtShipToAjx.Text = CStr(dtrPurchaseOrder("CliConID") & "")
                ElseIf cmbShipTo.SelectedIndex = 2 Then
                    txtShipToAjx.Text = CStr(dtrPurchaseOrder("ProjectID") & "")
                ElseIf cmbShipTo.SelectedIndex = 4 Then
                End If

                If Not IsDBNull(dtrPurchaseOrder.Item("IsInActive")) Then
                    ' IsInActive is stored as -1 for inactive, so -1 unchecks the box and any
                    ' other value checks it. This is the inverse of the 0/-1 written on save.
                    ChkIsActive.Checked = If(dtrPurchaseOrder.Item("IsInActive") = -1, 0, 1)
                Else
                    ChkIsActive.Checked = False
                End If

                Try
                    ' Assigning a SelectedValue that is not in the list throws in ASP.NET list
                    ' controls. The empty catch lets the load go on with the term list unchanged.
                    cmbPaymentTerm.SelectedValue = If(IsDBNull(dtrPurchaseOrder.Item("TermID")), "", dtrPurchaseOrder.Item("TermID").ToString)
                Catch ex As Exception

                End Try

                ' Approval fields are kept in ViewState across postbacks. Status "2" without the
                ' AllowEditApprovedPO permission locks editing through
                ' fp_AllowApprovedEdit(False).
                ViewState.Item("ApprovalStatus") = dtrPurchaseOrder("ApprovalStatus") & ""
                ViewState.Item("ApprovedBy") = dtrPurchaseOrder("ApprovedBy") & ""
                ViewState.Item("SubmittedBy") = dtrPurchaseOrder("SubmittedBy") & ""
                ViewState.Item("pProjectID") = dtrPurchaseOrder("ProjectID") & ""
                ViewState.Item("pClientID") = dtrPurchaseOrder("ClientID") & ""
                ViewState.Item("ShipToAdres_ProjCliOrCliCon") = txtShipToAjx.Text
                ViewState.Item("POID") = Session.Item("POID")
                LblCreatedBy.Text = "Created By:- " & dtrPurchaseOrder.Item("CreatedBy") & ""
                ' Each action link is enabled from its session permission flag.
                lnkSubmit.Enabled = Session.Item("giPurchaseOrder_AllowSubmit")
                LinkBtnRI.Enabled = Session.Item("giPurchaseOrder_AllowRI")
                LnkSave.Enabled = Session.Item("giPurchaseOrder_AllowAddNew")
                lnkDelete.Enabled = Session.Item("giPurchaseOrder_AllowDelete")

                'Submit Images
                fp_BindSubmitImages(ViewState.Item("ApprovalStatus"))
                If Session.Item("giPurchaseOrder_AllowEditApprovedPO") = False And ViewState.Item("ApprovalStatus") = "2" Then
                    fp_AllowApprovedEdit(False)
                Else
                    fp_AllowApprovedEdit(True)
                End If
            End If

            ' The reader is closed before the follow-up calls run more queries on the shared
            ' connection. Finally repeats the call for the error path.
            gp_CloseReader(dtrPurchaseOrder)
            Session.Item("POMODE") = "EDIT"
            ' "NEW" here makes a later save take the branch that adds a detail line to this order.
            Session.Item("PODETAILMODE") = "NEW"
            fp_GetShipToAdressTOField()
            fp_BindGrid(0)

            fp_GetLinkFilesCount()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(dtrPurchaseOrder)
            strSQLQuery = Nothing
            strISO = Nothing
            struName = Nothing
            strCityState = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Status "1" to "4" shows the image named after it, e.g. "2" gives ~/Theme/CustomImages/2.png.
    ''' Any other value, including "0" or empty, hides the image.
    ''' </summary>
    Private Sub fp_BindSubmitImages(pApprovalStatus As String)

        Select Case CStr(pApprovalStatus & "")

            Case "1", "2", "3", "4"
                imgSubmit.ImageUrl = "~/Theme/CustomImages/" & pApprovalStatus & ".png"
                imgSubmit.Visible = True
            Case Else
                imgSubmit.Visible = False
        End Select

    End Sub
    ''' <summary>
    ''' Bind PONo dropdown
    ''' </summary>
    ''' <remarks></remarks>
    Sub fp_FillPONoDD()
        ' Loads every order sorted by number into DDPONo, with PONumber as the text and POID as
        ' the value.
        Dim Adapter As OleDbDataAdapter = Nothing
        Dim dtrow As DataRow = Nothing
        Dim dtblPOID As New DataTable
        Dim strSQLQueryBadge As String
        Try
            strSQLQueryBadge = "SELECT POID,PONumber FROM PurchaseOrder ORDER BY PONumber;"
            Adapter = New OleDbDataAdapter(strSQLQueryBadge, CType(Session.Item("cnGlobal"), OleDbConnection))
            If Not dtblPOID Is Nothing Then dtblPOID.Rows.Clear()
            Adapter.Fill(dtblPOID)
            With DDPONo
                .DataTextField = "PONumber"
                .DataValueField = "POID"
                .DataSource = Nothing
                .DataSource = dtblPOID
                .DataBind()
                .Enabled = True
            End With

        Catch ex As Exception
        Finally
            Adapter.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Save Button Click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub LnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkSave.Click
        ' The Add Line Item link is enabled whenever the save returns True. That also covers the
        ' detail branch's early returns on a missing update permission or failed required fields.
        If FP_SavePOWithDetails() = True Then
            lnkAddLineItem.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Function To Save PO With Detail
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FP_SavePOWithDetails() As Boolean
        ' Steps run in order: closing-date check, blank-number check, required fields (skipped in
        ' detail mode), then a branch. OprsnMode "new" inserts a header plus its first detail, and
        ' PODETAILMODE "NEW" adds a detail to an existing order. If neither applies or an
        ' exception is caught, the function ends with the Boolean default False.
        Dim strISO As String = String.Empty
        Dim Adapter As OleDbDataAdapter
        Dim dtblPOMaster As New DataTable
        Dim dtblPODetail As New DataTable
        Dim Command As OleDbCommandBuilder
        Dim dtrowPOMaster As DataRow
        Dim NewPOID As Guid
        Dim strSQLQueryVar As String

        Try
            'Checks for closing date
            If GridPODetail.Items.Count > 0 Then
                ' With rows in the grid, the stored date of the loaded order is tested. With none,
                ' the box's date from ff_PODate is tested. Because the test is <=, an order dated
                ' exactly on the closing date is also refused.
                If Session.Item("ls_PODate") <= Session.Item("gs_ClosingDate") Then
                    Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & Session.Item("PurchaseOrder_CustomLabel") & " date cannot be older than the closing date.'); </script>")
                    Return False
                End If
            ElseIf GridPODetail.Items.Count = 0 And ff_PODate() <= Session.Item("gs_ClosingDate") Then
                Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & Session.Item("PurchaseOrder_CustomLabel") & " date cannot be older than the closing date.'); </script>")
                Return False
            End If
            ' The number box depends on the link text: "Create New PO" means TxtBxAjxListPON,
            ' otherwise TxtPONOAjx. Whitespace-only counts as blank.
            If Trim(If(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)) = "" Then
                Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" + Page.Title + "','PONumber cannot be left blank.'); </script>")
                If TxtBxAjxListPON.Visible Then TxtBxAjxListPON.Focus() Else TxtPONOAjx.Focus()
                Return False
            End If

            If (Session.Item("PODETAILMODE") <> "NEW") Then
                ' Ship-to index 3 passes "Skip It" in place of the ship-to text, so no ship-to
                ' entry is demanded for that type.
                If (cmbShipTo.SelectedIndex = 3) Then
                    If ff_RequiredFieldsExists(TxtAjxVendor.Text, "Skip It", txtProjectIDajxForPoDet.Text, txtItemIDajxForPoDet.Text) = False Then Return False
                Else
                    If ff_RequiredFieldsExists(TxtAjxVendor.Text, txtShipToAjx.Text, txtProjectIDajxForPoDet.Text, txtItemIDajxForPoDet.Text) = False Then Return False
                End If
            End If

            If Session.Item("OprsnMode") = "new" Then
                If hdnGetNewPONumber.Value = "True" Then
                    TxtPONOAjx.Text = ff_getLastPONum(False)
                ElseIf hdnGetNewPONumber.Value = "False" Then
                    TxtPONOAjx.Text = ""
                    TxtPONOAjx.Focus()
                    hdnGetNewPONumber.Value = ""

                    Return False
                End If

                strSQLQueryVar = ""
                ' The 1 = 2 filter returns no rows but still gives the adapter the table schema.
                ' The command builder needs that schema to generate the INSERT.
                strSQLQueryVar = "SELECT * FROM PurchaseOrder WHERE 1 = 2 ;"

                Adapter = New OleDbDataAdapter(strSQLQueryVar, CType(Session.Item("cnGlobal"), OleDbConnection))
                Command = New OleDbCommandBuilder(Adapter)

                ' The same new GUID goes into the row and into Session, and SavePODeatils later
                ' receives it from Session.
                NewPOID = System.Guid.NewGuid()  'Create NEW Guid

                Adapter.Fill(dtblPOMaster)

                dtrowPOMaster = dtblPOMaster.NewRow
                dtrowPOMaster.Item("POID") = NewPOID
                Session.Item("POID") = NewPOID

                ' Single quotes are stripped from the stored number rather than escaped.
                dtrowPOMaster.Item("PONumber") = TxtPONOAjx.Text.Replace("'", "")
                dtrowPOMaster.Item("PODate") = ff_PODate()

                ' Keeps ls_PODate in step with the new order so the next save's closing-date check
                ' uses this date.
                Session.Item("ls_PODate") = dtrowPOMaster.Item("PODate")
                dtrowPOMaster.Item("VendorID") = TxtAjxVendor.Text

                ViewState.Item("POClientManager") = ""
                ' Only the column that matches the ship-to index receives the text, and the other
                ' two get "". Index 3 or above writes none of the three.
                If cmbShipTo.SelectedIndex = 0 Then
                    dtrowPOMaster.Item("ClientID") = txtShipToAjx.Text
                    ViewState.Item("POClientManager") = gf_ExecuteQueryScalar("select EmployeeID from Client where ClientID='" & txtShipToAjx.Text.Replace("'", "''") & "'", CType(Session.Item("cnGlobal"), OleDbConnection)) & ""
                    dtrowPOMaster.Item("ProjectID") = ""
                    dtrowPOMaster.Item("CliConID") = ""
                    ViewState.Item("pClientID") = txtShipToAjx.Text
                End If

                If cmbShipTo.SelectedIndex = 1 Then
                    dtrowPOMaster.Item("ClientID") = ""
                    dtrowPOMaster.Item("ProjectID") = ""
                    dtrowPOMaster.Item("CliConID") = txtShipToAjx.Text
                End If

                If cmbShipTo.SelectedIndex = 2 Then
                    dtrowPOMaster.Item("ClientID") = ""
                    dtrowPOMaster.Item("ProjectID") = txtShipToAjx.Text
                    dtrowPOMaster.Item("CliConID") = ""
                    ViewState.Item("pProjectID") = txtShipToAjx.Text
                End If

                dtrowPOMaster.Item("ShipToType") = cmbShipTo.SelectedIndex
                dtrowPOMaster.Item("ShipToAddress") = gf_CleanString(txtShipAddress.Text)
                dtrowPOMaster.Item("POMemo") = gf_CleanString(TxtMemmo.Text.Trim)
                If cmbPaymentTerm.SelectedValue IsNot Nothing Then
                    Dim lsValue As String = cmbPaymentTerm.SelectedValue.ToString
                    ' A selection equal to the text of Guid.Empty leaves TermID unset.
                    If lsValue <> Guid.Empty.ToString Then
                        dtrowPOMaster.Item("TermID") = cmbPaymentTerm.SelectedValue.ToString
                    End If
                End If
                ' Checked (active) is stored as 0, unchecked as -1.
                dtrowPOMaster.Item("IsInActive") = If(ChkIsActive.Checked, 0, -1)
                dtrowPOMaster.Item("CreatedBy") = Session.Item("gs_UserID")
                dtrowPOMaster.Item("CreatedOn") = Now
                ' CreatedOn holds server local time, while LastUpdated is converted to UTC.
                dtrowPOMaster.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                dtrowPOMaster.Item("DueDate") = txtDueDate.Text.Trim

                dtblPOMaster.Rows.Add(dtrowPOMaster)
                ' The added row is sent to the database as an INSERT through the command builder.
                Adapter.Update(dtblPOMaster)
                ' When the saved number equals PONumFull with its braces removed, PONumFull is
                ' written to the PO_LASTPONUM setting. A number typed by hand that differs leaves
                ' the setting as it was.
                If TxtPONOAjx.Text.Trim = ViewState.Item("PONumFull").ToString.Replace("{", "").Replace("}", "") Then
                    gf_WriteSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "PO_LASTPONUM", ViewState.Item("PONumFull"), False, "")
                End If

                fp_GetShipToAdressTOField()

                'Submit Status
                ViewState.Item("ApprovalStatus") = "0" 'Default=0
                ViewState.Item("ApprovedBy") = ""
                ViewState.Item("SubmittedBy") = ""
                ViewState.Item("ShipToAdres_ProjCliOrCliCon") = txtShipToAjx.Text
                ViewState.Item("POID") = NewPOID.ToString
                lnkSubmit.Enabled = Session.Item("giPurchaseOrder_AllowSubmit")
                LinkBtnRI.Enabled = Session.Item("giPurchaseOrder_AllowRI")
                lnkDelete.Enabled = Session.Item("giPurchaseOrder_AllowDelete")

                ' Clearing OprsnMode sends the next save down the detail branch instead of
                ' creating another header.
                Session.Item("OprsnMode") = ""
                SavePODeatils(Session.Item("POID"))
                fp_BindGrid(0)
                fp_PODetailsNewMode()
                Session.Item("POIDFromAjxList") = ""
                Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data saved successfully','MID'); </script>")

                WriteToEventLogFile(Session.Item("gs_UserID").ToString, "Purchase Order", "New", If(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text))
                HideControls("Hide Edit Panel")
                Return True
            ElseIf Session.Item("PODETAILMODE") = "NEW" Then
                ' Without update permission, nothing is saved: the save link is disabled, detail
                ' mode is cleared, the panel resets and True is returned.
                If Session.Item("giPurchaseOrder_AllowUpdate") = False Then
                    Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','You do not have the permission to Update Current " & Session.Item("PurchaseOrder_CustomLabel") & "'); </script>")
                    LnkSave.Enabled = False
                    Session.Item("PODETAILMODE") = ""
                    fp_PODetailsNewMode()
                    HideControls("Hide Edit Panel")
                    Return True
                End If

                If cmbShipTo.SelectedIndex = 3 Then
                    ' Unlike the earlier check, a failure here returns True.
                    If ff_RequiredFieldsExists(TxtAjxVendor.Text, "Skip It", txtProjectIDajxForPoDet.Text, txtItemIDajxForPoDet.Text) = False Then Return True
                Else
                    If ff_RequiredFieldsExists(TxtAjxVendor.Text, txtShipToAjx.Text, txtProjectIDajxForPoDet.Text, txtItemIDajxForPoDet.Text) = False Then Return True
                End If

                If IsNothing(Session.Item("POID")) = True Then Session.Item("POID") = ""
                ' The POID is read back from the database by the number in the same box chosen at
                ' the blank-number check, not taken from Session.
                SavePODeatils(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & If(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text).Replace("'", "''") & "'", CType(Session.Item("cnGlobal"), OleDbConnection)))
                Session.Item("PODETAILMODE") = ""
                fp_BindGrid(0)
                fp_PODetailsNewMode()
                HideControls("Hide Edit Panel")
                Return True
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Function

    ''' <summary>
    ''' Counts rows whose number equals the trimmed input. Any match shows an alert and returns
    ''' True.
    ''' </summary>
    Private Function ff_CheckDuplicatePONumber(NewPONumber As String) As Boolean
        Dim NoOfDoc As Integer
        NoOfDoc = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM PurchaseOrder WHERE PONumber='" & Trim(NewPONumber).Replace("'", "''") & "'", CType(Session.Item("cnGlobal"), OleDbConnection), "Double")
        If NoOfDoc > 0 Then
            Dim strPurchaseOrderLabel As String = HttpContext.Current.Session("PurchaseOrder_CustomLabel") & ""
            ' The label's last character is dropped for the message, e.g. a 15-character label
            ' keeps 14.
            strPurchaseOrderLabel = strPurchaseOrderLabel.Substring(0, strPurchaseOrderLabel.Length - 1)

            ' The user's number is JavaScript-encoded before it is placed in the alert script.
            Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','A " & strPurchaseOrderLabel & " Number:" & HttpUtility.JavaScriptStringEncode(NewPONumber.Trim) & " already exists in your company database,kindly specify a different " & strPurchaseOrderLabel & " Number.');</script>")
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Uses today's date when the box is blank and otherwise parses the box with CDate. Day, month
    ''' and year are stored in Session before gf_ConvertDateToString builds the result.
    ''' </summary>
    Function ff_PODate() As Date
        If txtPODate.Text.Trim = "" Then
            Session.Item("PODateDay") = Today.Day
            Session.Item("PODateMonth") = Today.Month
            Session.Item("PODateYear") = Today.Year
        Else
            Session.Item("PODateDay") = CDate(txtPODate.Text).Day
            Session.Item("PODateMonth") = CDate(txtPODate.Text).Month
            Session.Item("PODateYear") = CDate(txtPODate.Text).Year
        End If

        ff_PODate = gf_ConvertDateToString(CStr(Session.Item("PODateDay")), CStr(Session.Item("PODateMonth")), CStr(Session.Item("PODateYear")))
    End Function
#End Region

End Class
