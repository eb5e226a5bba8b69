' Loads an existing purchase order into the page for viewing or editing and prepares the lookup
' lists its fields need. The view link handler switches between new mode and previous-PO mode; in
' previous-PO mode, ff_GetPreviousPONOs clears the form, loads the order, caches a PO lookup table
' and, for a client or contact ship-to, caches a project list for the detail panel. State is
' shared through Session keys: the connection, the data provider, security flags and the cached
' tables. fp_ToggleShipToLabelText relabels the ship-to field according to the selected ship-to
' type.
Imports System.Data.OleDb
Imports System.Data.SqlClient


Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits BasePage

    Protected WithEvents lblShipTo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DDPONo As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents PanelEditPOdetail As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents ImgListprojectForPoDet As Global.System.Web.UI.WebControls.Image

    ''' <summary>
    ''' Builds an active-project query, stores its result in
    ''' Session("cProjectTableAjaxForPoDetails") and wires the project list image to GetFullList
    ''' with matching flags. An empty or blank client ID lists projects for all clients; otherwise
    ''' only that client's projects are listed.
    ''' </summary>
    Private Sub fp_FillProjectsForPoDetails(ByVal sClientID As String)
        Dim lsValue As String = String.Empty
        Dim lsClientFilters As String = String.Empty
        If sClientID.Trim() = String.Empty Then
            ' SQL Server joins the strings with + and uses coalesce, so a null ProjectName does
            ' not null the whole ID. The other provider joins them with &.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsTemp = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
            Else
                lsTemp = "SELECT  ProjectID & "" |. "" & ProjectName  as ID "
            End If
            lsTemp = lsTemp & " FROM Project "
            ' Unless employee control is skipped, security is off or the user is SUPERVISOR (in
            ' any case), the inner join keeps only projects linked to the user in EmployeeControl
            ' with ControlType 1. Quotes in the user ID are doubled.
            If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                lsTemp += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
                lsTemp += " ON Project.ProjectID = EC.ControlID "
            End If

            lsTemp = lsTemp & " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "

            lsValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
            ' Drops one trailing comma so the setting fits inside IN(...), e.g. "A,B," becomes
            ' "A,B".
            If lsValue.EndsWith(",") Then lsValue = lsValue.Substring(0, lsValue.Length - 1)
            ' The saved filter applies only when the filters checkbox is ticked and the setting is
            ' non-empty.
            If chkFilters.Checked = True AndAlso lsValue <> "" Then
                lsTemp += "AND ProjectID IN(" + lsValue + ") "
            End If
            lsTemp = lsTemp & " ORDER BY ProjectID;"
            ' flts carries the checkbox state into the popup so the full list uses the same
            ' filtering as the cached table.
            If chkFilters.Checked = True Then
                ImgListprojectForPoDet.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtProjectIDajxForPoDet&flts=True&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','divFullList','txtProjectIDajxForPoDet');")
            Else
                ImgListprojectForPoDet.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtProjectIDajxForPoDet&flts=False&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','divFullList','txtProjectIDajxForPoDet');")
            End If
        Else
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsTemp = "SELECT ProjectID + ' |. ' + coalesce(ProjectName,'') as ID "
            Else
                lsTemp = "SELECT ProjectID & "" |. "" & ProjectName as ID "
            End If
            lsTemp = lsTemp & " FROM Project "
            If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                lsTemp += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
                lsTemp += " ON Project.ProjectID = EC.ControlID "
            End If
            ' The client branch adds a ClientID match on top of the same status filter. This
            ' branch appends no ORDER BY.
            lsTemp = lsTemp + " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') and ClientID='" + Replace(sClientID, "'", "''") + "' "


            lsValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
            If lsValue.EndsWith(",") Then lsValue = lsValue.Substring(0, lsValue.Length - 1)
            If chkFilters.Checked = True AndAlso lsValue <> "" Then
                lsTemp += "AND ProjectID IN(" + lsValue + "); "
            End If
            If chkFilters.Checked = True Then
                ' CLPS=True and ClntID pass the client to the popup list, and the ID is
                ' JavaScript-encoded because it sits inside a quoted script string.
                ImgListprojectForPoDet.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtProjectIDajxForPoDet&flts=True&CLPS=True&ClntID=" + System.Web.HttpUtility.JavaScriptStringEncode(sClientID) + " &SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','divFullList','txtProjectIDajxForPoDet');")
            Else
                ImgListprojectForPoDet.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtProjectIDajxForPoDet&flts=False&CLPS=True&ClntID=" + System.Web.HttpUtility.JavaScriptStringEncode(sClientID) + " &SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','divFullList','txtProjectIDajxForPoDet');")
            End If
        End If

        ' If the query fails, the cached table is set to Nothing rather than left holding an
        ' earlier list. The dt reference is released in either case.
        Try
            dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsTemp, 1, 10, CInt(Session("MaximumRecords")), True)
            Session("cProjectTableAjaxForPoDetails") = dt
        Catch ex As Exception
            Session("cProjectTableAjaxForPoDetails") = Nothing
        Finally
            dt = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Switching ship-to type clears the address fields and re-enables the lookup box before
    ''' relabelling. fp_ToggleShipToLabelText only disables the box (for a custom address) and never
    ''' re-enables it, so this order matters. The session flag and the details panel refresh follow.
    ''' </summary>
    Protected Sub cmbShipTo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbShipTo.SelectedIndexChanged
        txtShipAddress.Text = "" : TxtMemmo.Text = "" : txtShipToAjx.Text = "" : txtShipToAjx.Enabled = True : fp_ToggleShipToLabelText()
        Session("SetShipToAddrs_AjxAttribs") = True
        fp_SetDetailsPanel()
    End Sub
    ''' <summary>
    ''' Index 0 is client, 1 is client contact, 2 is project and 3 is custom address; the first
    ''' three take their labels from session custom labels. The list image is shown first and hidden
    ''' again only for a custom address.
    ''' </summary>
    Public Sub fp_ToggleShipToLabelText()
        ImgListShipToAddress.Visible = True
        If cmbShipTo.SelectedIndex = 0 Then
            lblShipTo.Text = Session("Client_CustomLabel") & ":"
        ElseIf cmbShipTo.SelectedIndex = 1 Then
            lblShipTo.Text = Session("ClientCon_CustomLabel") & ":"
        ElseIf cmbShipTo.SelectedIndex = 2 Then
            lblShipTo.Text = Session("gs_Project_CusLabels_0") & ":"
        ElseIf cmbShipTo.SelectedIndex = 3 Then
            lblShipTo.Text = "Custom Address"
            txtShipToAjx.Enabled = False : ImgListShipToAddress.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' The link text chooses the mode. For "View Previous POs", a failed or empty load falls back
    ''' to new mode. Otherwise the page enters view mode with update and clone gated by the
    ''' permission flags and the active checkbox locked. Any other text returns to new mode with the
    ''' grid hidden and line items disabled.
    ''' </summary>
    Protected Sub lnkBtnView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkBtnViewPO.Click
        If LnkBtnViewPO.Text = "View Previous POs" Then
            If Not ff_GetPreviousPONOs() Then
                TxtPONOAjx.Enabled = True
                TxtPONOAjx.Visible = True
                TxtBxAjxListPON.Visible = False
                Session("OprsnMode") = "new"
                Call fp_NewMode()
            Else
                fp_ToggleShipToLabelText()
                Session("OprsnMode") = ""
                lnkUpdate.Enabled = Session("giPurchaseOrder_AllowUpdate")
                LnkClone.Enabled = Session("giPurchaseOrder_AllowAddNew")
                ChkIsActive.Enabled = False
                fp_SetDetailsPanel()
            End If
        Else
            HideControls("Hide Grid")
            TxtPONOAjx.Enabled = True
            TxtPONOAjx.Visible = True
            TxtBxAjxListPON.Visible = False
            Session("OprsnMode") = "new"
            Call fp_NewMode()
            lnkAddLineItem.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns False when no number is given and DDPONo has no selection (outside a redirect), or
    ''' when any step throws; otherwise it returns True. oPONumber fills the PO text box, and
    ''' fp_FillPurchaseOrder receives that number only when showSubmittedPO is True.
    ''' </summary>
    Public Function ff_GetPreviousPONOs(Optional oPONumber As String = "", Optional ByVal showSubmittedPO As Boolean = False) As Boolean

        Try
            Me.ViewState("action") = ""
            Dim sPoID As String = ""
            Dim sSQL As String
            TxtAjxVendor.Text = "" : txtShipToAjx.Text = "" : txtShipAddress.Text = "" : TxtMemmo.Text = "" : TxtPONOAjx.Text = ""

            ' Binding an empty string as the data source clears the grid before the new order
            ' loads.
            GridPODetail.DataSource = "" : GridPODetail.DataBind()
            Call fp_isAddNewMode("D")

            TxtPONOAjx.Visible = False
            TxtBxAjxListPON.Visible = True
            Call fp_FillPONoDD()

            ' When the page was reached by redirect, the PO number text box is left as it is.
            If Request.QueryString("RedirectedFrom") Is Nothing Then
                If oPONumber <> "" Then
                    TxtBxAjxListPON.Text = oPONumber
                Else
                    If DDPONo.SelectedValue <> "" Then
                        sPoID = gf_ExecuteQueryScalar("SELECT TOP 1 POID FROM PurchaseOrder ", Session("cnGlobal")).ToString
                        Session("POID") = sPoID

                        ' GUID literals differ by provider: the {guid {...}} form for OleDb and a
                        ' quoted braced string for SQL Server.
                        sSQL = "SELECT PONumber FROM PurchaseOrder WHERE POID = {guid {" & Session("POID") & "}};"
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            sSQL = "SELECT PONumber FROM PurchaseOrder WHERE POID = '{" & Session("POID") & "}';"
                        End If
                        TxtBxAjxListPON.Text = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal")).ToString
                    Else
                        Return False
                    End If
                End If

            End If
            If showSubmittedPO = True Then
                Call fp_FillPurchaseOrder(oPONumber, True)
            Else
                Call fp_FillPurchaseOrder("", False)
            End If
            Call fp_FillPOAjaxDD()

            ' Projects are loaded only for a client ship-to (ID used directly) or a contact
            ' ship-to (resolved to its client through ClientContact). Project and custom ship-tos
            ' leave the cached list unchanged.
            If cmbShipTo.SelectedIndex = 0 And Not txtShipToAjx.Text.Trim = "" Then
                fp_FillProjectsForPoDetails(txtShipToAjx.Text.Trim)
            ElseIf cmbShipTo.SelectedIndex = 1 And Not txtShipToAjx.Text.Trim = "" Then
                fp_FillProjectsForPoDetails(gf_ExecuteQueryScalar("select clientid from ClientContact where CliConID='" + Replace(txtShipToAjx.Text.Trim, "'", "''") + "'", Session("cnGlobal")))
            End If
            ' The panel is enabled first and then hidden by HideControls, so it is ready when
            ' shown again.
            PanelEditPOdetail.Enabled = True
            HideControls("Hide Edit Panel")

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Caches PurchaseOrder rows in Session("POIDTableAjax") with an ID of the form POID |.
    ''' PONumber | VendorID. SQL Server needs the GUID cast to NVARCHAR(36) before concatenation.
    ''' Errors are swallowed, so a failure leaves any earlier cached table in place.
    ''' </summary>
    Public Sub fp_FillPOAjaxDD()
        Dim sSQL As String
        Dim dt As DataTable
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSQL = "SELECT POID, CAST(POID AS NVARCHAR(36)) + ' |. ' + PONumber + ' | ' + VendorID  as ID FROM PurchaseOrder order by PONumber "
            Else
                sSQL = "SELECT POID, POID & "" |. "" & PONumber & "" | "" & VendorID  as ID FROM PurchaseOrder order by PONumber "
            End If
            dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), sSQL, 1, 50, CInt(Session("MaximumRecords")), True)
            Session("POIDTableAjax") = dt

        Catch ex As Exception

        Finally

        End Try


    End Sub
    ''' <summary>
    ''' Resets the vendor and address fields and sets the ship-to type back to client without
    ''' relabelling, so the caller must call fp_ToggleShipToLabelText if the label should follow.
    ''' </summary>
    Public Sub fp_ClearPurchaseOrder()
        TxtAjxVendor.Text = "" : cmbShipTo.SelectedIndex = 0 : txtShipToAjx.Text = "" : txtShipAddress.Text = ""
    End Sub
End Class
