' Code-behind for the purchase order page, which gates access, fills the page on first load and
' shows the detail lines of the selected purchase order. Page_Load first checks the session and
' read permission, then on first load runs the setup steps in a fixed order: settings, combos,
' Ajax lookups, new mode, custom labels, and then any PO passed in the query string or session.
' fp_getUserSecurity_PurchaseOrder turns a pipe-delimited permission string into session flags
' that the rest of the page reads. fp_BindGrid loads one page of detail rows for Session("POID"),
' adds a computed Amount column and binds the grid. It also shows the PO total from a separate SUM
' query.
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Configuration
Imports Microsoft.Exchange.WebServices.Data
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.ScriptManager
Imports System.Web.Security
Imports System.Web.Services
Imports System.Web
Imports Microsoft.VisualBasic
Imports System.Web.Script.Serialization
Imports System.Data.OleDb

Partial Public Class PurchaseOrder_PurchaseOrder : Inherits BasePage

    ''' <summary>
    ''' Holds the detail rows last loaded by fp_BindGrid, with the computed Amount column added
    ''' there; it is emptied again once the grid is bound.
    ''' </summary>
    Private dtPoDet As DataTable

    'CODE TO TOGGLE SORT ORDER ON DATAGRIDS WHEN HEADER IS CLICKED
    Private Shared toggle As Boolean

    ''' <summary>
    ''' Reset to zero at the start of each grid bind.
    ''' </summary>
    Private f_totalAmount As Double

    ''' <summary>
    ''' Declared WithEvents so handlers in this partial class can attach with Handles clauses.
    ''' </summary>
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkUpdate As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV1 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV2 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV3 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkBtnRI As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents LnkBttnPOhistory As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LnkClone As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblVendorID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TxtAjxVendor As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmbPaymentTerm As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents TxtPONOAjx As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents LnkBtnViewPO As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents TxtBxAjxListPON As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Rewritten on every request, postbacks included, from Session("No_Decimals") so client script
    ''' can read the decimal places.
    ''' </summary>
    Protected WithEvents txtDecPlaces As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents lblTotAmt As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Holds the sentinel "3" when nothing is pending; any other value posted back is treated as a
    ''' POID to load.
    ''' </summary>
    Protected WithEvents HiddenFieldPOID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents lblProjID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkdServiceOrExp As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents FilterAct As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents FilterExp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents GridPODetail As Global.System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Carries the lowercased short date pattern to client script, set once on first load.
    ''' </summary>
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField

#Region " Page Load "
    ''' <summary>
    ''' Each request passes the session and permission gates first; either gate stops the response
    ''' at once. Later steps can return early, so the order of the blocks matters.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        '':::Following code restricts this page from running in a new tab.

        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        '' Restrict the web page non grant permission user to access it
        If Session("MainSecurity_PurchaseOrder") = False Then
            MaintainScrollPositionOnPostBack = False 'TMJ-1259
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        'TMJ-1125 to make the Aleady Set the Ship to Address when to Click on Submit from Datepicker
        Session("SetShipToAddrs_AjxAttribs") = False
        gp_AddGlobalClientVar(Me.Page) 'required for the Alert Message and Validation onClick events

        ' Setup below runs only on the first GET; postbacks rely on ViewState and session values
        ' set here.
        If Not IsPostBack Then
            ' Fills ddRows dropdown with Numbers.
            gp_FillNumofGridRowsDropdown(ddRows)
            ' Example: a "M/d/yyyy" pattern becomes "m/d/yyyy" and then "m/d/yy".
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            ' Cached in the session so the setting is read from the database only once per user
            ' session.
            If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper))

            ' In VB a null or empty parameter both compare equal to Nothing. Without FromSubmit,
            ' the previously selected PO id is dropped so the page opens blank.
            If Request.Params("FromSubmit") = Nothing Then
                If Request.Params("FromSubmit") <> "true" Then
                    Session("POID") = Nothing

                End If
            End If
            ' Concatenating with "" turns a missing session label into an empty title rather than
            ' Nothing.
            Page.Title = Session("PurchaseOrder_CustomLabel") & ""
            'RUN ONLY THE 1ST TIME THIS FORM IS DISPLAYED

            'Attach javascript to the Checkbox control
            chkdServiceOrExp.Attributes.Add("onclick", "javascript:return false;")

            'HANDLE SECURITY FOR THIS FORM
            fp_getUserSecurity_PurchaseOrder(Session("gs_UserID"))
            fp_GetPOSettings()
            ' Kept in ViewState so later postbacks can check duplicate PO numbers without reading
            ' the setting again.
            ViewState("fb_AllowDuplicatePONo") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PO_ALLOW_DUPLICATE_PO_NUMBER", "0", False, ""))
            gp_MessageAlert(8, Page, False)
            'Fill the dropdowns

            fp_fillCombos()
            'clear and set attributes
            fp_attribs()

            'Modified this code to fill terms comboBox from Static table.
            gp_FillTermsCombo(cmbPaymentTerm, True, True)


            'fill all the detail controls
            fp_FillActExpItems()
            ' The Ajax lookups are filled before fp_SetAjaxAttributes and fp_NewMode run against
            ' the same controls.
            fp_FillAjaxControls()
            fp_FillPOAjaxDD()

            'fill the controls on which the user clicked
            fp_FillProjectsForPoDetails("")

            fp_SetAjaxAttributes()

            ' Default sort column read by fp_BindGrid on later binds.
            Session("sortfield_PODetail") = "ProjectID"

            ' The page starts in new mode; the blocks below may switch it to viewing an existing
            ' PO.
            Session("OprsnMode") = "new"
            fp_NewMode()
            TxtAjxVendor.Focus()

            fp_SetCustomLabels()

            ' Three sources can name a PO to show, and they run in order, so a later one overrides
            ' an earlier one. Session("PrevPONO_AfterRecieveItems") wins over
            ' Session("FrmSubmitShowtheSubmitedOne"), which wins over the query string.
            If Request.QueryString("PONumberFrmVendorHistory") <> Nothing Then
                Session("NewPOCloneID") = Request.QueryString("PONumberFrmVendorHistory")
                ViewState("guidPOID") = Request.QueryString("POID")
                Session("POID") = Request.QueryString("POID")
            End If
            If Session("FrmSubmitShowtheSubmitedOne") <> Nothing Then
                Session("NewPOCloneID") = Session("FrmSubmitShowtheSubmitedOne")
                ' Cleared after use so the same PO is not reloaded on the next visit.
                Session("FrmSubmitShowtheSubmitedOne") = Nothing

            End If
            If Session("PrevPONO_AfterRecieveItems") <> Nothing Then
                Session("NewPOCloneID") = Session("PrevPONO_AfterRecieveItems")
                Session("PrevPONO_AfterRecieveItems") = Nothing
            End If
            fp_GetLinkFilesCount()
            'TMJ-1125 to Handel the Regs from PO and make the user View Coorrect Pos
            If Request.QueryString("RedirectedFrom") IsNot Nothing Then
                If Request.QueryString("RedirectedFrom").ToUpper = "VENDORBILL" Then
                    If Request.QueryString("PONumber") <> Nothing AndAlso Request.QueryString("PONumber") <> String.Empty AndAlso Request.QueryString("POID") <> Nothing AndAlso Request.QueryString("POID") <> String.Empty Then
                        Me.TxtPONOAjx.Text = Request.QueryString("PONumber")
                        Me.TxtBxAjxListPON.Text = Request.QueryString("PONumber")
                        Session("POID") = Request.QueryString("POID").Trim
                        lnkBtnView_Click(Nothing, Nothing)
                        TxtBxAjxPON_TextChanged(Nothing, Nothing)
                    End If
                ElseIf Request.QueryString("RedirectedFrom").ToUpper = "PURCHASEORDER" Then
                    If Not Request.QueryString("POID") Is Nothing AndAlso Request.QueryString("POID") <> String.Empty AndAlso Not Request.QueryString("PONumber") Is Nothing AndAlso Request.QueryString("PONumber") <> String.Empty Then
                        Session("POID") = Request.QueryString("POID")
                        Me.TxtPONOAjx.Text = Request.QueryString("PONumber")
                        Me.TxtBxAjxListPON.Text = Request.QueryString("PONumber")
                        lnkBtnView_Click(Nothing, Nothing)
                        TxtBxAjxPON_TextChanged(Nothing, Nothing)
                    End If
                End If
            End If
        End If
        ' Runs on every request, so a change to Session("No_Decimals") reaches the client on the
        ' next postback.
        txtDecPlaces.Value = Session("No_Decimals")
        'GetTheDetailsOfPreviousPONOMentiondInThePage
        If Session("NewPOCloneID") <> "" Then
            Dim Ispreviouspo As Boolean = ff_GetPreviousPONOs(Session("NewPOCloneID"), True)
            If Ispreviouspo = False Then 'it is not the PreviousPONumber it is Child or New Cloned so Make it as new Record to Adsorb the data and Grey out next or previous Buttons
                TxtPONOAjx.Enabled = True
                TxtPONOAjx.Visible = True
                Me.TxtBxAjxListPON.Visible = False
                Session("OprsnMode") = "new"
                fp_NewMode()
                Return
            Else
                fp_ToggleShipToLabelText()
                Session("OprsnMode") = ""
                lnkUpdate.Enabled = Session("giPurchaseOrder_AllowUpdate")
                LnkClone.Enabled = Session("giPurchaseOrder_AllowAddNew")
                ' Cleared so later postbacks do not repeat this lookup.
                Session("NewPOCloneID") = ""
            End If
        End If
        Try
            ' Applies the filters once after returning from the filter page, then puts focus on
            ' the control named in Session("Control_ID") through a startup script. Any exception
            ' here is ignored so the page load can go on.
            If Session("FromFilterPage") = True Then
                chkFilters_CheckedChanged(Nothing, Nothing)
                Session("FromFilterPage") = False
                If Session("Control_ID") <> "" Then
                    Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), _
                                                "Alert Message", "<script language=Javascript>document.getElementById('" & Session("Control_ID") & "').focus();</script>")
                    Session("Control_ID") = ""

                End If

            End If
        Catch ex As Exception

        End Try

        ' Client script posts hid_f = "1" to ask for deletion of the files attached to the PO
        ' number saved in ViewState. No other work is done on that postback.
        If Request.Form("hid_f") <> Nothing AndAlso Request.Form("hid_f") = "1" Then
            gp_DeleteAttachedFiles(ViewState("PONumberDeletd"), "Purchase Order", FileAttachmentEntryType.Purchase_Order)
            Return
        End If

        ' The history link shows only while the toggle link offers "Create New PO", that is, while
        ' previous POs are being viewed.
        If LnkBtnViewPO.Text = "View Previous POs" Then
            LnkBttnPOhistory.Visible = False
        ElseIf LnkBtnViewPO.Text = "Create New PO" Then
            LnkBttnPOhistory.Visible = True
        End If

        ' Braces are stripped before the id is put back into the query. For the SQL provider,
        ' quotes are doubled inside a string literal. For the other provider, the id is parsed as
        ' a Guid, which throws on malformed text. The field is reset to "3" before loading, so the
        ' same id is not processed twice.
        If HiddenFieldPOID.Value <> "3" Then
            Dim strSQLQueryString As String = ""
            Dim POID As String = HiddenFieldPOID.Value.Replace("{", "").Replace("}", "").Trim()
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQLQueryString = "SELECT PONumber FROM PurchaseOrder WHERE POID = '{" & POID.Replace("'", "''") & "}';"
            Else
                strSQLQueryString = "SELECT PONumber FROM PurchaseOrder WHERE POID = {guid {" & New System.Guid(POID).ToString("D") & "}};"
            End If
            TxtBxAjxListPON.Text = gf_ExecuteQueryScalar(strSQLQueryString, Session("cnGlobal")).ToString()
            Session("POID") = POID
            HiddenFieldPOID.Value = "3"
            TxtBxAjxPON_TextChanged(Nothing, Nothing)
        End If
        LinkBtnRI.ToolTip = "Receive Items"

    End Sub
#End Region

#Region " Set Custom Labels "

    ''' <summary>
    ''' Each label falls back to a fixed text when its session label is empty. Example: a vendor
    ''' label of "Supplier" gives "Supplier ID:".
    ''' </summary>
    Sub fp_SetCustomLabels()
        lblVendorID.Text = If(Session("VNDRCustonLabel") = "", "Vendor ID:", Session("VNDRCustonLabel") & " ID:")
        lblProjID.Text = If(Session("gs_Project_CusLabels_0") = "", "Project ID:", Session("gs_Project_CusLabels_0") & " ID:")
        ' The grid column at index 4 takes the project label. DataBind is called so the new header
        ' text renders.
        GridPODetail.Columns(4).HeaderText = If(Session("gs_Project_CusLabels_0") = "", "Project ID:", Session("gs_Project_CusLabels_0") & " ID:")
        GridPODetail.DataBind()

        fp_ToggleShipToLabelText()

        ' The two link texts together read as "Filters (activity label)/(expense label)".
        FilterAct.Text = "Filters (" & Session("Activity_CustomLabel") & ")/"
        FilterExp.Text = "(" & Session("EC_CustomLabel") & ")"

    End Sub
#End Region

    ''' <summary>
    ''' Every flag starts as allowed. Only when security is on and the user is not SUPERVISOR do
    ''' positions in the permission string turn flags off.
    ''' </summary>
    Private Function fp_getUserSecurity_PurchaseOrder(ByVal UID As String) As Boolean
        Dim innerLocationCntr As Int16
        Dim outerLocationCntr As Int16
        ' Fourteen slots, indexes 0 to 13. A one-character string such as "1" is converted to the
        ' byte 1 on assignment.
        Dim bytPermissions(13) As Byte
        Dim strSQL As String

        Session("giPurchaseOrder_AllowRead") = True
        Session("giPurchaseOrder_AllowUpdate") = True
        Session("giPurchaseOrder_AllowAddNew") = True
        Session("giPurchaseOrder_AllowDelete") = True
        Session("giPurchaseOrder_AllowPrint") = True
        Session("giPurchaseOrder_AllowRI") = True
        Session("giPurchaseOrder_AllowApprove") = True
        Session("giPurchaseOrder_AllowSubmit") = True
        Session("giPurchaseOrder_AllowEditApprovedPO") = True
        Session("giPO_SkipEmployeeControl") = True
        ViewState("giPO_AllowViewHistory") = True

        Try
            For innerLocationCntr = 0 To 12

                bytPermissions(innerLocationCntr) = "1"

            Next

            'Modify the system form rights to the user security
            '|0|1|2|3|4|5|6|7|8|9|10|11|12
            '0 is assigned for AllowRead 1 for the AllowUpdate
            '2 is assgined AllowAddNew 3 for the AllowDelete 4 for the AllowPrint 5 for the giPurchaseOrder_AllowRI
            '6 is assigned giPO_SkipEMployeeControl 7 for giPurchaseOrder_AllowApprove 8 for giPurchaseOrder_AllowEditApprovedPO
            '11 is assgined giPurchaseOrder_AllowSubmit 
            '12 is being assigned for giPO_AllowViewHistory

            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                strSQL = gf_GetSecuritySettings(44, UID, Session("cnGlobal"), True, False)
                ' Empty slots between pipes default to allowed. Example: "|0||1|" becomes
                ' "|0|1|1|".
                strSQL = strSQL.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                If Left(strSQL, 1) = "|" Then
                    ' Drops the leading and trailing pipe. Example: "|0|1|1|" becomes "0|1|1".
                    strSQL = Mid(strSQL, 2, strSQL.Length - 2)
                End If

                ' Reads every second character, so each position is expected to be one digit.
                ' Example: "0|1|1" gives slots 0, 1 and 1.
                For innerLocationCntr = 0 To Len(Trim(strSQL)) - 1 Step 2
                    Try
                        ' The slot is set to 1 first so it stays allowed if the character read
                        ' below fails. Writes past the last index are caught and ignored.
                        bytPermissions(outerLocationCntr) = "1"
                    Catch
                    End Try

                    Try
                        bytPermissions(outerLocationCntr) = strSQL.Substring(innerLocationCntr, 1)
                    Catch
                    End Try

                    outerLocationCntr = outerLocationCntr + 1
                Next

                If bytPermissions(0) = 0 Then
                    Session("giPurchaseOrder_AllowRead") = False
                End If
                ' Losing read permission ends the response here, before any other flag is applied.
                If Session("giPurchaseOrder_AllowRead") = False Then
                    MaintainScrollPositionOnPostBack = False 'TMJ-1259
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If
                If bytPermissions(1) = 0 Then
                    Session("giPurchaseOrder_AllowUpdate") = False
                End If
                If bytPermissions(2) = 0 Then
                    Session("giPurchaseOrder_AllowAddNew") = False
                End If
                If bytPermissions(3) = 0 Then
                    Session("giPurchaseOrder_AllowDelete") = False
                End If

                If bytPermissions(4) = 0 Then
                    Session("giPurchaseOrder_AllowPrint") = False
                End If
                If bytPermissions(5) = 0 Then
                    Session("giPurchaseOrder_AllowRI") = False
                End If
                If bytPermissions(7) = 0 Then
                    Session("giPurchaseOrder_AllowApprove") = False
                End If


                If bytPermissions(8) = 0 Then
                    Session("giPurchaseOrder_AllowEditApprovedPO") = False
                End If

                If bytPermissions(11) = 0 Then
                    Session("giPurchaseOrder_AllowSubmit") = False
                End If

                ' For the BAS and LITE product flavors, slot 6 is ignored.
                If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                    'We don't allow end user security to change this
                    'This is 100% software setting control

                    Session("giPO_SkipEmployeeControl") = True
                Else
                    If bytPermissions(6) = 0 Then
                        Session("giPO_SkipEmployeeControl") = False
                    Else
                        Session("giPO_SkipEmployeeControl") = True
                    End If
                End If
                ' The print links are disabled here; the other flags are left for other code to
                ' read from the session.
                If Session("giPurchaseOrder_AllowPrint") = False Then
                    lnkPrint.Enabled = False
                    lnkPrintSV1.Enabled = False
                    lnkPrintSV2.Enabled = False
                    lnkPrintSV3.Enabled = False
                End If


                ' Kept in ViewState rather than the session, unlike the other flags.
                If bytPermissions(12) = 0 Then
                    ViewState("giPO_AllowViewHistory") = False
                End If

            End If

        Catch ex As Exception

        End Try

    End Function


#Region " fp_BindGrid "
    ''' <summary>
    ''' PageNumber is the zero-based grid page to show. The row count, the page of rows and the
    ''' total each come from a separate query against the same POID.
    ''' </summary>
    Public Sub fp_BindGrid(Optional ByVal PageNumber As Integer = 0)
        f_totalAmount = 0
        ' Stores the POID being bound in ViewState alongside the session value.
        ViewState("guidPOID") = Session("POID")

        Dim strSQLQueryString As String
        Dim VirtualItemCount As Integer
        ' The value from gf_IsGuidMalformed is placed between braces in each query below. SQL uses
        ' a quoted string; the other provider uses a {guid {...}} literal.
        Dim lsPOId As String = gf_IsGuidMalformed(Session("POID"))
        strSQLQueryString = ""
        If UCase(Session("gs_DataProvider")) = ("SQL") Then
            strSQLQueryString = "SELECT PurchaseOrderDetail.* FROM PurchaseOrderDetail WHERE POID='{" + lsPOId + "}';"
        Else
            strSQLQueryString = "SELECT PurchaseOrderDetail.* FROM (PurchaseOrderDetail) WHERE POID={guid {" + lsPOId + "}};"
        End If

        Try

            If PageNumber = 0 Then
                GridPODetail.CurrentPageIndex = 0
            Else
                ' CurrentPageIndex follows the requested page so the pager shows the right page
                ' with custom paging.
                GridPODetail.CurrentPageIndex = PageNumber

            End If

            'Set the Page Size. You can play with this to accomodate your page
            GridPODetail.PageSize = 20


            If UCase(Session("gs_DataProvider")) = ("SQL") Then
                VirtualItemCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM PurchaseOrderDetail WHERE POID='{" + lsPOId + "}';", Session("cnGlobal"))

            Else
                VirtualItemCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM PurchaseOrderDetail WHERE POID={guid {" + lsPOId + "}};", Session("cnGlobal"))

            End If
            ' VirtualItemCount tells the DataGrid how many rows exist in total, because only one
            ' page of rows is bound.
            If IsNothing(VirtualItemCount) = False Or VirtualItemCount < 1 Then
                GridPODetail.VirtualItemCount = VirtualItemCount
            Else
                GridPODetail.VirtualItemCount = 1
            End If

            ' Asks for the requested page with 20 rows, matching PageSize above, with
            ' Session("MaximumRecords") passed through.
            dtPoDet = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLQueryString, PageNumber, 20, Session("MaximumRecords"), False)


            Dim formula As String = "Units*Rate"
            ' Computed column evaluated per row. Example: Units 3 and Rate 2.5 give Amount 7.5.
            Dim dc As New DataColumn("Amount", Type.GetType("System.Double"), formula)

            ' Adding a second column named Amount to the same table throws; that exception is
            ' caught and ignored.
            Try
                dtPoDet.Columns.Add(dc)
            Catch ex As Exception

            End Try
            ' Sums Amount over the rows returned by this load only, not over the whole PO.
            Session("TotAmtPO") = 0
            For iRowNumber As Integer = 0 To dtPoDet.Rows.Count - 1
                Session("TotAmtPO") = Session("TotAmtPO") + (dtPoDet.Rows(iRowNumber).Item("Amount"))
            Next

            Dim dvPODet As DataView = dtPoDet.DefaultView


            If Session("sortfield_PODetail") <> "" Then


                ' The shared toggle picks the direction: True sorts ascending and False sorts
                ' descending on the session sort field.
                If toggle = True Then
                    dvPODet.Sort = Session("sortfield_PODetail") & " ASC"
                Else
                    dvPODet.Sort = Session("sortfield_PODetail") & " DESC"
                End If
            End If


            'Set the ItemsGrid to the sorted DataView
            GridPODetail.SelectedIndex = -1
            ' The sorted view is bound rather than the table, so the sort above applies to the
            ' grid.
            GridPODetail.DataSource = dvPODet

            'Bind the DataGrid
            GridPODetail.DataBind()

            'garbage cleanup
            dtPoDet.Clear()

            ' The total is summed over all detail rows of the PO, so it covers every page, unlike
            ' Session("TotAmtPO").
            If UCase(Session("gs_DataProvider")) = ("SQL") Then
                strSQLQueryString = "SELECT SUM(Units*Rate) FROM PurchaseOrderDetail WHERE POID='{" + lsPOId + "}';"
            Else
                strSQLQueryString = "SELECT SUM(Units*Rate) FROM PurchaseOrderDetail WHERE POID={guid {" + lsPOId + "}};"

            End If

            ' Formatted as currency in the current culture. Example: 7.5 shows as "$7.50" under
            ' en-US.
            lblTotAmt.Text = "Total Amount: " & gf_ExecuteQueryScalar(strSQLQueryString, Session("cnGlobal"), "Double").ToString("C")

        Catch ex As Exception
            ' Any failure in loading, counting or summing goes to gp_ExceptionHandler, and the
            ' grid keeps whatever it last showed.
            gp_ExceptionHandler(ex, False, "")

        End Try
    End Sub

#End Region

End Class
