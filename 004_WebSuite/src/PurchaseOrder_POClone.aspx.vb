Imports System.Data.OleDb
Partial Public Class PurchaseOrder_POClone
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Untyped, so each call can store a typed DataRow, string or Guid without conversion; the
    ''' column names used with it elsewhere decide what is valid.
    ''' </summary>
    Dim dtPoDet As DataTable
    ''' <summary>
    ''' Query buffer shared by fp_SetAjaxAttributes and fp_FillProjectsForPoDetails; each builds a
    ''' complete SQL string into it before passing it to gf_GetDataTable, so its value between calls
    ''' means nothing.
    ''' </summary>
    Dim lsTemp As String
    Dim dt As DataTable
    ''' <summary>
    ''' Declared without a type, so it holds an Object: first the settings text read by ff_getPONum,
    ''' then an Integer once the code adds to it.
    ''' </summary>
    Dim OldPNum
    Dim msg As String = ""


    ''' <summary>
    ''' Runs on every request in three stages: the session check, then first-load setup, then the
    ''' hidden-field POID handoff, which is checked on postbacks too.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A stored Session("ID") that no longer matches the current SessionID means the session
        ' was replaced, so the page shows only the timeout message.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            '29376 message inserted from Access
            Response.Write(gs_SessionExpireMessage)

            ' Ending the response here keeps the rest of the page, which reads many Session
            ' values, from running against an expired session.
            Response.End()
        End If
        ' First load only: builds the combos, lookup tables and default values that later
        ' postbacks rely on.
        If Not IsPostBack Then
            Page.Title = Session("PurchaseOrder_CustomLabel") & " Clone"

            ' Clears a POID left over from an earlier use of this page in the same session, so
            ' Save cannot clone a PO the user did not pick this time.
            Session("POIDToCloneFromAjxList") = Nothing
            ' The ship-to combo must be bound before fp_FillPOAjaxDD, fp_SetAjaxAttributes and
            ' fp_SetCustomLabels, because those branch on cmbShipTo.SelectedIndex.
            fp_fillCombos()
            funFillTerms()
            'enhnc#30805 - Create an explicit call to populate the AjaxTables, so if we want
            'to check what tables have been added we can look at the javascript which is returned for the table.
            fp_FillPOAjaxDD()
            'enhnc# 30805
            fp_SetAjaxAttributes()

            'enhnc# 33756 Allow users to retain Duplicate Po in File> Database Settings Form.
            ViewState("fb_AllowDuplicatePONo") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PO_ALLOW_DUPLICATE_PO_NUMBER", "0", False, ""))

            ' Proposes the next free PO number; the user may overwrite it before saving.
            TxtPONO.Text = ff_getPONum()

            ' Today's date is only a default; fp_FillPurchaseOrder replaces it with the source
            ' PO's date when one is loaded.
            txtPoCloneDate.Text = CStr((Today.Date()))
            fp_ControlAttributes()

            fp_SetCustomLabels()

            'enhnc#29392 - Populate the txtajx box with the correct PONUmber, and then fp_fillpurchaseorder off the POID provided
            If Not IsNothing(Request.QueryString("PONumberToBeCloned")) AndAlso Not IsNothing(Request.QueryString("POID")) Then
                ' Both query-string values are required; if either is missing the form opens with
                ' no source PO loaded.
                TxtBxAjxListPON.Text = Request.QueryString("PONumberToBeCloned")
                ' The POID is kept as a string in Session because fp_FillPurchaseOrder and
                ' fp_CreateClone both read it from there rather than from a control.
                Session("POIDToCloneFromAjxList") = Request.QueryString("POID").ToString
                fp_FillPurchaseOrder()
            End If
        End If
        ' HiddenFieldPOID is a handoff slot: any value other than "3" is taken as a POID chosen on
        ' the client, and the code writes "3" back once it has used it, so the same PO is not
        ' reloaded on the next postback.
        If Me.HiddenFieldPOID.Value <> "3" Then
            Dim strtmpPOID As String
            Dim strSelectQuery As String = ""
            ' Braces and spaces are removed because both query forms below add their own braces
            ' around the value.
            strtmpPOID = Me.HiddenFieldPOID.Value.Replace("{", "").Replace("}", "").Trim
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' SQL provider: the POID is compared as quoted text inside braces, with single
                ' quotes doubled.
                strSelectQuery = "SELECT PONumber FROM PurchaseOrder WHERE POID = '{" & strtmpPOID.Replace("'", "''") & "}';"
            Else
                ' Other providers use a guid literal; ff_GuidText turns the text into canonical
                ' GUID form, or into Guid.Empty's text if it cannot be parsed.
                strSelectQuery = "SELECT PONumber FROM PurchaseOrder WHERE POID = {guid {" & ff_GuidText(strtmpPOID) & "}};"
            End If

            ' Shows the source PO's number in the list textbox so the form matches the POID that
            ' was handed over.
            Me.TxtBxAjxListPON.Text = gf_ExecuteQueryScalar(strSelectQuery, DirectCast(Session("cnGlobal"), OleDbConnection)).ToString()
            Session("POIDToCloneFromAjxList") = strtmpPOID
            Me.HiddenFieldPOID.Value = "3"
            ' Loads the header fields only after Session holds the new POID, because
            ' fp_FillPurchaseOrder reads it from there.
            fp_FillPurchaseOrder()
        End If
    End Sub

    ''' <summary>
    ''' Normalises text to the hyphenated 36-character GUID form, so
    ''' "{0f8fad5b-d9cb-469f-a165-70867728950e}" becomes "0f8fad5b-d9cb-469f-a165-70867728950e";
    ''' text that does not parse, including a Nothing value converted by CStr, yields Guid.Empty's
    ''' text.
    ''' </summary>
    Private Function ff_GuidText(ByVal value As Object) As String
        Dim parsed As Guid
        If Guid.TryParse(CStr(value), parsed) Then
            Return parsed.ToString("D")
        End If
        Return Guid.Empty.ToString("D")
    End Function

    Public Sub fp_SetCustomLabels()

        ' Uses the session's vendor label plus " ID" when one is set, otherwise "Vendor ID"; a
        ' missing session value also compares equal to "" in VB.
        Label4.Text = IIf(Session("VNDRCustonLabel") = "", "Vendor ID", Session("VNDRCustonLabel") & " ID")
        ' Sets the ship-to label and lookup state for whatever ship-to type is selected when the
        ' page is built.
        ToggleLabelText()
    End Sub

    ''' <summary>
    ''' Wires client-side handlers; they are set once on first load.
    ''' </summary>
    Public Sub fp_ControlAttributes()
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
        ' Limits PO number keystrokes through the page's client AlphaNumericOnly function.
        TxtPONO.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        ' Opens the full PO list in divFullList; picking an entry fills TxtBxAjxListPON.
        ImgListPONOS.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=20&ReqObj=0&reqtextbxName=TxtBxAjxListPON&flts=false','divFullList','TxtBxAjxListPON');")

        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/purchase_order_clone.htm',false);")
    End Sub
    ''' <summary>
    ''' Returns True unless loading or binding the terms throws, in which case it returns False and
    ''' the combo is left as it was.
    ''' </summary>
    Public Function funFillTerms() As Boolean

        Dim lOleDbDataAdapter As OleDbDataAdapter
        funFillTerms = True

        Dim SQLQry As String
        Dim dtTable As New DataTable
        Dim drRow As DataRow

        Try
            SQLQry = "SELECT TermID, Name, GraceDays FROM TermsTable;"

            lOleDbDataAdapter = New OleDbDataAdapter(SQLQry, DirectCast(Session("cnGlobal"), OleDbConnection))
            If Not dtTable Is Nothing Then
                dtTable.Rows.Clear()
            End If

            ' Fills the terms table from TermsTable; each term's TermID becomes the list value,
            ' which fp_CreateClone stores as the new PO's TermID.
            lOleDbDataAdapter.Fill(dtTable)
            drRow = dtTable.NewRow
            drRow("TermID") = Guid.NewGuid
            With cmbPaymentTerm

                .DataTextField = "Name"
                .DataValueField = "TermID"
                .DataSource = Nothing
                .DataSource = dtTable
                .DataBind()
                .Enabled = True
            End With
            ' A blank first item lets the user choose no term; fp_CreateClone then keeps the
            ' source PO's TermID, and fp_FillPurchaseOrder selects this item when the source has
            ' no term.
            cmbPaymentTerm.Items.Insert(0, "")
        Catch ex As Exception
            funFillTerms = False
            ' Exit Function inside Try still runs the Finally block before the method returns
            ' False.
            Exit Function
        Finally
            lOleDbDataAdapter.Dispose()
        End Try


        Return funFillTerms

    End Function

    ''' <summary>
    ''' Clears the old ID and address, then enables the lookup before ToggleLabelText runs;
    ''' ToggleLabelText disables it again for types 0 and 3, so this order matters.
    ''' </summary>
    Protected Sub cmbShipTo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbShipTo.SelectedIndexChanged
        txtShipAddress.Text = ""
        txtShipToAjx.Text = ""
        txtShipToAjx.Enabled = True
        ImgListShipToAddress.Visible = True
        ToggleLabelText()
        ' Rebuilds the Session lookup table and onkeyup handler for the new type, so typing
        ' searches clients, contacts or projects to match.
        fp_SetAjaxAttributes()
        ' For type 0 the client ID saved by fp_FillPurchaseOrder is restored; the textbox stays
        ' disabled, so the clone keeps the source PO's client.
        If cmbShipTo.SelectedIndex = 0 Then
            txtShipToAjx.Text = ViewState("PreservedClient")
        End If
    End Sub

    ''' <summary>
    ''' Indexes follow the row order built in fp_fillCombos: 0 client, 1 client contact, 2 project,
    ''' 3 custom address; cases 1 and 2 never re-enable the lookup, so callers must enable it first.
    ''' </summary>
    Public Sub ToggleLabelText()
        Select Case cmbShipTo.SelectedIndex
            Case 0
                lblShipTo.Text = Session("Client_CustomLabel") & " :"
                ' Types 0 and 3 hide the list button and lock the textbox, so the user cannot pick
                ' a different ID for these types.
                txtShipToAjx.Enabled = False
                ImgListShipToAddress.Visible = False
            Case 1
                lblShipTo.Text = Session("ClientCon_CustomLabel") & " :"
            Case 2
                lblShipTo.Text = Session("gs_Project_CusLabels_0") & " :"
            Case 3
                lblShipTo.Text = "Custom Address :"
                txtShipToAjx.Enabled = False
                ImgListShipToAddress.Visible = False
        End Select
    End Sub

    Protected Sub txtShipToAjx_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtShipToAjx.TextChanged
        Dim useClientID As Boolean = (cmbShipTo.SelectedIndex = 1 And txtShipToAjx.Text.Trim <> "")
        ' Looks up the address for the ID just entered, then returns focus to the same box, since
        ' the postback moves it.
        fp_FillTxtShipToAddress()
        txtShipToAjx.Focus()
    End Sub

    ''' <summary>
    ''' Builds a one-value query that joins the address parts for the ID in txtShipToAjx, choosing
    ''' table and column set by ship-to type; type 3 or a blank ID leaves txtShipAddress unchanged.
    ''' </summary>
    Public Sub fp_FillTxtShipToAddress()

        Dim strSQLQuery As String = ""

        If cmbShipTo.SelectedIndex = 0 And txtShipToAjx.Text.Trim <> "" Then
            ' JET uses & with IIF(ISNULL()); the other branch guards every part with CASE because
            ' + yields NULL if any part is NULL. With street "1 Main", null street2, city "Town",
            ' null state and zip "12345", the CASE form returns "1 Main Town 12345 ".
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSQLQuery = "Select Client.ClientStreet & " & _
                            "IIF(ISNULL(Client.ClientStreet2),'',Client.ClientStreet2 & ' ') & " & _
                            "IIF(ISNULL(Client.ClientCity),'',Client.ClientCity & ' ')  & " & _
                            " IIF(ISNULL(Client.ClientState),'',Client.ClientState & ' ') & " & _
                            " IIF(ISNULL(Client.ClientZip),'',Client.ClientZip)"
                ' The ID is quoted with single quotes doubled, so an ID containing an apostrophe
                ' still forms valid SQL.
                strSQLQuery = strSQLQuery & " FROM Client WHERE Client.ClientID='" & txtShipToAjx.Text.Trim.Replace("'", "''") & "';"
            Else
                strSQLQuery = "SELECT CASE WHEN Client.ClientStreet IS NULL THEN '' ELSE Client.ClientStreet + ' ' END  "
                strSQLQuery += "+ CASE WHEN Client.ClientStreet2 IS NULL THEN '' ELSE Client.ClientStreet2 + ' ' END  "
                strSQLQuery += "+ CASE WHEN Client.ClientCity IS NULL THEN '' ELSE Client.ClientCity + ' ' END  "
                strSQLQuery += "+ CASE WHEN Client.ClientState IS NULL THEN '' ELSE Client.ClientState + ' ' END  "
                strSQLQuery += "+ CASE WHEN Client.ClientZip IS NULL THEN '' ELSE Client.ClientZip + ' ' END  "
                strSQLQuery = strSQLQuery & " FROM Client WHERE Client.ClientID='" & txtShipToAjx.Text.Trim.Replace("'", "''") & "';"
            End If


            ' The scalar result goes straight into the address box, replacing whatever the user
            ' had typed there.
            txtShipAddress.Text = gf_ExecuteQueryScalar(strSQLQuery, DirectCast(Session("cnGlobal"), OleDbConnection))

        End If

        ' Contact addresses start with the contact's company name before the street parts.
        If cmbShipTo.SelectedIndex = 1 And txtShipToAjx.Text.Trim <> "" Then


            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSQLQuery = "Select ClientContact.CliConCompany & " & _
                        "IIF(ISNULL(ClientContact.CliConStreet),'',ClientContact.CliConStreet & ' ') & " & _
                        "IIF(ISNULL(ClientContact.CliConStreet2),'',ClientContact.CliConStreet2 & ' ') & " & _
                        "IIF(ISNULL(ClientContact.CliConCity),'',ClientContact.CliConCity & ' ')  & " & _
                        " IIF(ISNULL(ClientContact.CliConState),'',ClientContact.CliConState & ' ') & " & _
                        " IIF(ISNULL(ClientContact.CliConZip),'',ClientContact.CliConZip)"
                strSQLQuery = strSQLQuery & " FROM ClientContact WHERE ClientContact.CliConID='" & txtShipToAjx.Text.Trim.Replace("'", "''") & "';"
            Else

                strSQLQuery = "SELECT CASE WHEN ClientContact.CliConCompany IS NULL THEN '' ELSE ClientContact.CliConCompany + ' ' END  "
                strSQLQuery += "+ CASE WHEN ClientContact.CliConStreet IS NULL THEN '' ELSE ClientContact.CliConStreet + ' ' END  "
                strSQLQuery += "+ CASE WHEN ClientContact.CliConStreet2 IS NULL THEN '' ELSE ClientContact.CliConStreet2 + ' ' END  "
                strSQLQuery += "+ CASE WHEN ClientContact.CliConCity IS NULL THEN '' ELSE ClientContact.CliConCity + ' ' END  "
                strSQLQuery += "+ CASE WHEN ClientContact.CliConState IS NULL THEN '' ELSE ClientContact.CliConState + ' ' END  "
                strSQLQuery += "+ CASE WHEN ClientContact.CliConZip IS NULL THEN '' ELSE ClientContact.CliConZip + ' ' END  "
                strSQLQuery = strSQLQuery & " FROM ClientContact WHERE ClientContact.CliConID='" & txtShipToAjx.Text.Trim.Replace("'", "''") & "';"

            End If

            txtShipAddress.Text = gf_ExecuteQueryScalar(strSQLQuery, DirectCast(Session("cnGlobal"), OleDbConnection))

        End If
        ' Project addresses come from the Project row whose ProjectID matches the typed ID.
        If cmbShipTo.SelectedIndex = 2 And txtShipToAjx.Text.Trim <> "" Then

            If UCase(Session("gs_DataProvider")) = "JET" Then

                strSQLQuery = "Select Project.ProjectStreet & " & _
                         "IIF(ISNULL(Project.ProjectStreet2),'',Project.ProjectStreet2 & ' ') & " & _
                         "IIF(ISNULL(Project.ProjectCity),'',Project.ProjectCity & ' ')  & " & _
                         " IIF(ISNULL(Project.ProjectState),'',Project.ProjectState & ' ') & " & _
                         " IIF(ISNULL(Project.ProjectZip),'',Project.ProjectZip)"
                strSQLQuery = strSQLQuery & " FROM Project WHERE Project.ProjectID='" & txtShipToAjx.Text.Trim.Replace("'", "''") & "';"
            Else
                strSQLQuery = "SELECT CASE WHEN Project.ProjectStreet IS NULL THEN '' ELSE Project.ProjectStreet + ' ' END  "
                strSQLQuery += "+ CASE WHEN Project.ProjectStreet2 IS NULL THEN '' ELSE Project.ProjectStreet2 + ' ' END  "
                strSQLQuery += "+ CASE WHEN Project.ProjectCity IS NULL THEN '' ELSE Project.ProjectCity + ' ' END  "
                strSQLQuery += "+ CASE WHEN Project.ProjectState IS NULL THEN '' ELSE Project.ProjectState + ' ' END  "
                strSQLQuery += "+ CASE WHEN Project.ProjectZip IS NULL THEN '' ELSE Project.ProjectZip + ' ' END  "
                strSQLQuery = strSQLQuery & " FROM Project WHERE Project.ProjectID='" & txtShipToAjx.Text.Trim.Replace("'", "''") & "';"
            End If

            txtShipAddress.Text = gf_ExecuteQueryScalar(strSQLQuery, DirectCast(Session("cnGlobal"), OleDbConnection))

        End If

    End Sub

    ''' <summary>
    ''' Builds the two lookup tables that client-side typing searches, storing them under Session
    ''' keys that Page_PreRender names in its onkeyup handlers: one for source POs and one for
    ''' vendors. All errors are swallowed, so a failed query leaves any earlier Session value in
    ''' place.
    ''' </summary>
    Public Sub fp_FillPOAjaxDD()
        Dim SQLQry As String
        Dim dt As DataTable


        Try
            ' Each PO row's ID column has the form "POID |. PONumber | VendorID"; the SQL branch
            ' casts the uniqueidentifier to NVARCHAR(36) so it can be joined to text with +.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                'ENHNC#32524 - Redirect the PODataTable from PODetails
                SQLQry = "SELECT POID, CAST(POID AS NVARCHAR(36)) + ' |. ' " & _
                                        "+ PONumber + ' | ' + VendorID  as ID " & _
                                        "FROM PurchaseOrder order by PONumber "

            Else
                'ENHNC#32524 - Redirect the PODataTable from PODetails
                SQLQry = "SELECT POID, POID & "" |. "" & PONumber & "" | "" & VendorID  as ID " & _
                                        "FROM PurchaseOrder order by PONumber "
            End If

            dt = gf_GetDataTable(DirectCast(Session("CnGlobal"), OleDbConnection), SQLQry, 1, 100, 1000, True)

            ' This key must match the name passed to GetItemsExistingPO for TxtBxAjxListPON in
            ' Page_PreRender.
            Session("POIDTableAjaxPOClone") = dt
            Dim dt1 As DataTable
            ' The vendor list has its own Try, so a failure here does not undo the PO table
            ' already stored in Session.
            Try
                ' Vendors are Employee rows; the SQL form wraps the name parts in coalesce so a
                ' missing first or last name does not blank the whole ID.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    SQLQry = "SELECT EmployeeID + ' |. ' + coalesce(EmpFName,'') + ' ' + " & _
                                                         "coalesce(EmpLName,'') as ID FROM Employee "
                Else
                    SQLQry = "SELECT EmployeeID & "" |. "" & EmpFName & ' ' & EmpLName as ID FROM Employee "
                End If

                ' The filter is appended after the provider-specific SELECT so both forms share
                ' it; IsSub=-1 uses the Access convention of -1 for true.
                SQLQry = SQLQry & "WHERE IsSub=-1 AND Status='Active'"
                SQLQry = SQLQry & " ORDER BY EmployeeID;"

                dt1 = gf_GetDataTable(DirectCast(Session("CnGlobal"), OleDbConnection), SQLQry, 1, 10, 1000, True)

                'this is the ajaxtable which contains the Subcontractors
                Session("VendorIDsTableAjaxPOClone") = dt1
            Catch ex As Exception
            Finally

            End Try
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the ship-to choices in memory; the Val order 0 to 3 fixes the indexes that
    ''' ToggleLabelText, fp_SetAjaxAttributes, Page_PreRender, fp_FillPurchaseOrder and
    ''' fp_CreateClone all test, and that fp_CreateClone saves as ShipToType.
    ''' </summary>
    Private Sub fp_fillCombos()

        Dim driRowArray(3) As String
        Dim drRow As DataRow
        Dim dt As DataTable = New DataTable

        ' Val is Int16 so each row's value equals its index in the bound list.
        dt.Columns.Add("ShipTo", Type.GetType("System.String"))
        dt.Columns.Add("Val", Type.GetType("System.Int16"))

        drRow = dt.NewRow
        drRow("Val") = 0
        ' The display text uses the session's custom label, so a label of "Customer" shows
        ' "Customer Address".
        drRow("ShipTo") = Session("Client_CustomLabel") & " Address"
        dt.Rows.Add(drRow)

        drRow = dt.NewRow
        drRow("Val") = 1
        drRow("ShipTo") = Session("ClientCon_CustomLabel") & " Address"
        dt.Rows.Add(drRow)

        drRow = dt.NewRow
        drRow("Val") = 2
        drRow("ShipTo") = Session("gs_Project_CusLabels_0") & " Address"
        dt.Rows.Add(drRow)

        drRow = dt.NewRow
        drRow("Val") = 3
        drRow("ShipTo") = "Custom Address"
        dt.Rows.Add(drRow)

        cmbShipTo.DataValueField = "Val"
        cmbShipTo.DataSource = dt
        cmbShipTo.DataBind()

    End Sub

    ''' <summary>
    ''' For ship-to types 0 to 2 it queries the matching ID list, stores it under a Session key and
    ''' points txtShipToAjx's onkeyup at that key; type 3 builds no list and only gets the onblur
    ''' and autocomplete attributes added at the end.
    ''' </summary>
    Public Sub fp_SetAjaxAttributes()
        'enhnc#30805 - Update the entire method to implement the new ajax field and table standards
        Select Case cmbShipTo.SelectedIndex
            Case 0
                ' The JET branch tests for "JET" and uses IIF(ISNULL()); any other provider gets
                ' the ISNULL(x,'') form.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    'ENHNC#32524 - Redirect to the PODataTable from the Base PoDetailsGriD
                    lsTemp = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client "
                    'IF sub is creating the po (GiPO_SkipEmployeeControl=false)
                    'and security on is true - only allowed to create po to clients assigned to them
                    If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                            And (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                        ' Added only when employee control is not skipped, security is on and the
                        ' user is not SUPERVISOR: clients are limited to those owning a project
                        ' the user has an EmployeeControl row for with ControlType 1.
                        lsTemp = lsTemp + "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                        lsTemp = lsTemp + "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                        lsTemp = lsTemp & "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                        lsTemp = lsTemp + "ON Project.ProjectID = EC2.ControlID) EC "
                        lsTemp = lsTemp + "ON Client.ClientID = EC.ClientID "
                    End If
                    ' Clients with Status 'InActive' never appear in the list.
                    lsTemp = lsTemp + " WHERE Status <> 'InActive' "
                    lsTemp = lsTemp + " ORDER BY Client.ClientID;"
                Else
                    'ENHNC#32524 - Redirect to the PODataTable from the Base PoDetailsGriD
                    lsTemp = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID FROM Client "
                    'IF sub is creating the po (GiPO_SkipEmployeeControl=false)
                    'and security on is true - only allowed to create po to clients assigned to them
                    If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                            And (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                        lsTemp = lsTemp + "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                        lsTemp = lsTemp + "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                        lsTemp = lsTemp & "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                        lsTemp = lsTemp + "ON Project.ProjectID = EC2.ControlID) EC "
                        lsTemp = lsTemp + "ON Client.ClientID = EC.ClientID "
                    End If
                    lsTemp = lsTemp + " WHERE Status <> 'InActive' "
                    lsTemp = lsTemp + " ORDER BY Client.ClientID;"
                End If

                ' Row limit comes from Session("MaximumRecords"); the resulting table replaces the
                ' previous client list in Session.
                dt = gf_GetDataTable(DirectCast(Session("cnGlobal"), OleDbConnection), lsTemp, 1, 10, CInt(Session("MaximumRecords")), True)
                Session("cClientTableAjaxPOClone") = dt

                ' The key in this handler must equal the Session key set just above, or typing
                ' finds nothing.
                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'cClientTableAjaxPOClone',true,PrevTextCli,'cmbPaymentTerm')")

            ' Client contacts get no status filter or ORDER BY, unlike clients and projects.
            Case 1
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    'ENHNC#32524 - Redirect to the PODataTable from the Base PoDetailsGriD
                    lsTemp = "SELECT  CliConID + ' |. ' + IIF(ISNULL(CliConCompany),'',CliConCompany) AS ID"
                Else
                    lsTemp = "SELECT  CliConID + ' |. ' + ISNULL(CliConCompany,'') as ID "
                End If
                lsTemp = lsTemp + " FROM ClientContact "

                ' Under the same restriction, contacts are limited to those whose client owns a
                ' project the user is assigned to.
                If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                                  And (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                    lsTemp = lsTemp + "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                    lsTemp = lsTemp & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 and EmployeeControl.EmployeeID = '" & _
                                      Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                    lsTemp = lsTemp + "ON Project.ProjectID = EC2.ControlID) EC "
                    lsTemp = lsTemp + "ON ClientContact.ClientID = EC.ClientID "
                End If
                dt = gf_GetDataTable(DirectCast(Session("cnGlobal"), OleDbConnection), lsTemp, 1, 10, CInt(Session("MaximumRecords")), True)
                Session("POcClientContactTableAjaxPOClone") = dt

                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'POcClientContactTableAjaxPOClone',true,PrevTextCli,'cmbPaymentTerm')")

            ' This case tests for "SQL" while cases 0 and 1 test for "JET", so a provider that is
            ' neither gets different syntax here than there.
            Case 2
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    'ENHNC#32524 - Redirect to the PODataTable from the Base PoDetailsGriD
                    lsTemp = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                Else
                    lsTemp = "SELECT  ProjectID & "" |. "" & ProjectName  as ID "
                End If
                lsTemp = lsTemp + " FROM Project "
                If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                    And (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                    ' Projects are joined directly to the user's EmployeeControl rows, since
                    ' ControlID holds the ProjectID itself.
                    lsTemp = lsTemp & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE " _
                              & " ControlType = 1 AND EmployeeControl.EmployeeID = '" &
                         Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                    lsTemp = lsTemp + " ON Project.ProjectID = EC.ControlID "
                End If
                ' Projects with no status count as active.
                lsTemp = lsTemp + " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "
                lsTemp = lsTemp + " ORDER BY ProjectID;"
                dt = gf_GetDataTable(DirectCast(Session("CnGlobal"), OleDbConnection), lsTemp, 1, 10, CInt(Session("MaximumRecords")), True)
                Session("cProjectTableAjaxPOClone") = dt

                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'cProjectTableAjaxPOClone',true,PrevTextCli,'cmbPaymentTerm')")


            ' Custom address builds no lookup list; the handlers set for earlier types are not
            ' removed here.
            Case 3 '"Skip It"
        End Select

        ' Hides the match list when focus leaves the textbox, and turns off browser autocomplete
        ' so it does not cover that list.
        txtShipToAjx.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtShipToAjx')")
        txtShipToAjx.Attributes.Add("autocomplete", "off")

    End Sub

    ''' <summary>
    ''' Builds a project lookup table, limited to one client when an ID is given, and stores it
    ''' under its own Session key; the two branches differ only in the ClientID filter added to the
    ''' WHERE clause.
    ''' </summary>
    Private Sub fp_FillProjectsForPoDetails(ByVal sClientID As String)

        Dim SQLQry As String = String.Empty

        ' A blank or all-space client ID selects projects of every client.
        If sClientID.Trim = String.Empty Then
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                'ENHNC#32524 - Redirect to the PODataTable from the Base PoDetailsGriD
                lsTemp = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
            Else
                lsTemp = "SELECT  ProjectID & "" |. "" & ProjectName  as ID "
            End If
            lsTemp = lsTemp + " FROM Project "
            If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                And (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                lsTemp = lsTemp & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE " _
                          & " ControlType = 1 AND EmployeeControl.EmployeeID = '" &
                     Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                lsTemp = lsTemp + " ON Project.ProjectID = EC.ControlID "
            End If
            lsTemp = lsTemp + " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "
        Else
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                'ENHNC#32524 - Redirect to the PODataTable from the Base PoDetailsGriD
                lsTemp = "SELECT ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
            Else
                lsTemp = "SELECT ProjectID & "" |. "" & ProjectName  as ID "
            End If
            lsTemp = lsTemp + " FROM Project "
            If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                And (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                lsTemp = lsTemp & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE " _
                          & " ControlType = 1 AND EmployeeControl.EmployeeID = '" &
                     Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                lsTemp = lsTemp + " ON Project.ProjectID = EC.ControlID "
            End If
            ' The client ID is quoted with apostrophes doubled and added after the status filter.
            lsTemp = lsTemp + " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') and ClientID='" & sClientID.Replace("'", "''") & "' "
        End If


        Try
            ' Row limit comes from Session("MaximumRecords"); errors are swallowed, so a failed
            ' query leaves the earlier Session table.
            dt = gf_GetDataTable(DirectCast(Session("CnGlobal"), OleDbConnection), lsTemp, 1, 10, CInt(Session("MaximumRecords")), True)
            Session("cProjectTableAjaxForPoDetailsPOClone") = dt

        Catch ex As Exception
        Finally
            ' Clears the page field; the Session entry still holds the table.
            dt = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs after all postback events, so the attributes set here reflect the final ship-to type,
    ''' including a change made in cmbShipTo_SelectedIndexChanged.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        'enhnc#30805 - remove unnecessary control populations 
        TxtAjxVendor.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorIDsTableAjaxPOClone',true,PrevTextVendor,'cmbShipTo')")
        TxtAjxVendor.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtAjxVendor')")
        TxtAjxVendor.Attributes.Add("autocomplete", "off")

        ' For types 0 to 2 the list button opens frmList with type-specific parameters, naming
        ' txtShipToAjx as target and passing the skip-employee-control flag; it then sets
        ' Hidden_DoPostBackTxtShipTo to 1 so the onfocus handler below posts back when focus
        ' returns.
        Select Case cmbShipTo.SelectedIndex
            Case 0
                ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=0&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & _
                                                        Session("giPO_SkipEmployeeControl") & _
                                                        "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden_DoPostBackTxtShipTo').value=1;")
            Case 1
                ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=12&ReqObj=0&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & _
                                                        Session("giPO_SkipEmployeeControl") & _
                                                        "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden_DoPostBackTxtShipTo').value=1;")
            Case 2
                ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & _
                                                            Session("giPO_SkipEmployeeControl") & _
                                                        "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden_DoPostBackTxtShipTo').value=1;")
            Case 3
        End Select

        'enhnc#30805 - write the list box call for the ajaxed vendor to ensure it is back to the ajax standards
        imgListVendorID.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=2&reqtextbxName=TxtAjxVendor&EmpMNGR=True&status=1&CRul=False&flts=false','divFullList','TxtAjxVendor');")
        ' Swaps the list button image on hover.
        ImgListShipToAddress.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../Theme/CustomImages/ListGlow.gif')")
        ImgListShipToAddress.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../Theme/CustomImages/list.gif')")

        ' Typing in the source PO box searches the table that fp_FillPOAjaxDD stored under
        ' POIDTableAjaxPOClone.
        TxtBxAjxListPON.Attributes.Add("onkeyup", "javascript:GetItemsExistingPO(this,event,'POIDTableAjaxPOClone',true,PrevTextPO,'TxtPONO')")

        TxtBxAjxListPON.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtBxAjxPON')")
        TxtBxAjxListPON.Attributes.Add("autocomplete", "off")

        'enhnc#30805 - fix errors from the removed PODataTable hidden field
        txtShipToAjx.Attributes.Add("onfocus", "if(document.getElementById('Hidden_DoPostBackTxtShipTo').value==1) __doPostBack('txtShipToAjx','');")
        ' Same pattern for the source PO box: with HiddnDoPostBkPONO at 1, focus triggers a
        ' postback that runs TxtBxAjxListPON_TextChanged.
        TxtBxAjxListPON.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkPONO').value==1) __doPostBack('TxtBxAjxListPON','');")

    End Sub

    ''' <summary>
    ''' Proposes the number after the LASTPONUM setting and then steps past numbers already used; it
    ''' only writes the setting in the seeding branch.
    ''' </summary>
    Private Function ff_getPONum() As String
        Dim strQuery As String, PONo As Object

        OldPNum = gf_GetSettings(DirectCast(Session("cnGlobal"), OleDbConnection), "LASTPONUM", " ", False, "")

        ' Is compares references, so this branch runs only when the returned value is the
        ' String.Empty instance; it seeds the setting with 1000 and proposes 1001.
        If OldPNum Is String.Empty Then
            OldPNum = 1000
            gf_WriteSettings(DirectCast(Session("cnGlobal"), OleDbConnection), "LASTPONUM", CStr(OldPNum), False, "")
            OldPNum = OldPNum + 1
        Else
            ' Any other value is converted with CInt and increased by 1, so a setting of "1005"
            ' proposes 1006 before the loop runs.
            OldPNum = CInt(OldPNum) + 1
        End If


        ' Steps up until no PurchaseOrder uses the number: with 1006 and 1007 taken, it checks
        ' 1006 (count 1), 1007 (count 1), then 1008 (count 0) and returns "1008".
        Do
            'selects a record where pono= oldnum
            strQuery = "Select Count(*) from PurchaseOrder where PONumber='" & OldPNum.ToString & "'"
            PONo = gf_ExecuteQueryScalar(strQuery, DirectCast(Session("cnGlobal"), OleDbConnection))

            ' An empty result or "0" means the number is free.
            If PONo.ToString <> "" And PONo.ToString <> "0" Then
                OldPNum = CInt(OldPNum) + 1
            Else
                Exit Do
            End If
        Loop

        Return OldPNum
    End Function
    ''' <summary>
    ''' Copies the source PO's header with a new POID and the form's values, copies its detail lines
    ''' (filtered by EmployeeControl when restricted), and inserts both only if at least one line
    ''' remains; any exception is swallowed, so a failure saves nothing and shows no message.
    ''' </summary>
    Private Sub fp_CreateClone()
        Dim SQLQry As String = String.Empty

        Dim dataAdapter As OleDbDataAdapter = Nothing
        Dim dataAdapterDetail As OleDbDataAdapter = Nothing
        Dim dataTable As DataTable = Nothing
        Dim dataTableDetail As DataTable = Nothing
        Dim cmdBuilder As OleDbCommandBuilder = Nothing
        Dim dataTableDetailCheck As DataTable = Nothing

        Try
            ' The ship-to box is locked and may be blank for a custom address, so a fixed
            ' non-blank text is passed to let the required-fields check pass.
            If cmbShipTo.SelectedIndex = 3 Then
                If ff_RequiredFieldsExists(TxtBxAjxListPON.Text, TxtPONO.Text, TxtAjxVendor.Text, "Skip It") = False Then Exit Sub
            Else
                If ff_RequiredFieldsExists(TxtBxAjxListPON.Text, TxtPONO.Text, TxtAjxVendor.Text, txtShipToAjx.Text) = False Then Exit Sub
            End If

            'enhnc# 33756 Allow users to retain Duplicate Po in File> Database Settings Form.
            If ViewState("fb_AllowDuplicatePONo") = False Then
                If ff_IsDuplicateTxtPONO(TxtPONO.Text.Trim) = True Then
                    ' ff_IsDuplicateTxtPONO has already queued the alert; clearing the box makes
                    ' the user enter a new number.
                    TxtPONO.Text = ""
                    TxtPONO.Focus()
                    Exit Sub
                End If
            End If

            ' Only a typed date is copied into Session("POCloneDate"), which the CDate below
            ' reads.
            If txtPoCloneDate.Text.Length < 1 Then
                txtPoCloneDate.Text = CStr(Today.Date())
            Else
                Session("POCloneDate") = txtPoCloneDate.Text
            End If

            Dim pocloneDate As Date = CDate(Session("POCloneDate"))

            ' A clone dated on or before the session's closing date is rejected with a startup
            ' alert, and nothing is read or written.
            If pocloneDate <= Session("gs_ClosingDate") Then
                Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_POClone), _
                                                    "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & _
                                                    Page.Title & _
                                                    "','" & Session("PurchaseOrder_CustomLabel") & " date cannot be older than the closing date.'); </script>")
                ' cancel any updates, exit
                Exit Sub
            End If
            ' Despite its name, this flag is True exactly when the restriction applies, that is,
            ' when detail lines must be checked against EmployeeControl below.
            Dim SkipEmployeeControl As Boolean = False
            If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                And (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                SkipEmployeeControl = True
            End If

            ' Reads the full source header row by the POID held in Session.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                SQLQry = "SELECT * FROM PurchaseOrder WHERE POID = '{" & _
                          Replace(CStr(Session("POIDToCloneFromAjxList")), "'", "''") & _
                         "}';"
            Else
                SQLQry = "SELECT * FROM PurchaseOrder WHERE POID = {guid {" & _
                        ff_GuidText(Session("POIDToCloneFromAjxList")) & _
                       "}};"
            End If

            dataAdapter = New OleDbDataAdapter(SQLQry, DirectCast(Session("cnGlobal"), OleDbConnection))
            ' The command builder derives the INSERT for dataAdapter from its SELECT *, so the
            ' Update call below writes the added row.
            cmdBuilder = New OleDbCommandBuilder(dataAdapter)

            dataTable = New DataTable
            dataAdapter.Fill(dataTable)
            Dim drNew As DataRow
            drNew = dataTable.NewRow
            ' Copies every column of the first source row; if the POID matched no row, Rows(0)
            ' throws, the empty Catch swallows it, and nothing is saved.
            drNew.ItemArray = dataTable.Rows(0).ItemArray
            ' One new POID is used for the header and for every detail row added below.
            Dim pId As Guid = Guid.NewGuid
            drNew.Item("POID") = pId
            drNew.Item("PONumber") = TxtPONO.Text
            drNew.Item("VendorID") = TxtAjxVendor.Text
            'update the PODate field in PurchaseOrder table with the custom POCloneDate in the PO_clone form
            drNew.Item("PODate") = pocloneDate

            'update the correct field in the PurchaseOrder table with the anticipated values from its respective selectedindexes
            If cmbShipTo.SelectedIndex = 0 Then
                ' Only the column for the chosen type gets the ID, and the other two are set to
                ' "", so no ID copied from the source survives; for type 3 all three keep the
                ' source values.
                drNew.Item("ClientID") = txtShipToAjx.Text
                drNew.Item("ProjectID") = ""
                drNew.Item("CliConID") = ""
            End If
            If cmbShipTo.SelectedIndex = 1 Then
                drNew.Item("ClientID") = ""
                drNew.Item("ProjectID") = ""
                drNew.Item("CliConID") = txtShipToAjx.Text.Trim
            End If
            If cmbShipTo.SelectedIndex = 2 Then
                drNew.Item("ClientID") = ""
                drNew.Item("ProjectID") = txtShipToAjx.Text
                drNew.Item("CliConID") = ""
            End If
            If cmbShipTo.SelectedIndex = 3 Then
            End If
            ' ShipToType stores the combo index, which fp_FillPurchaseOrder later assigns back to
            ' cmbShipTo.SelectedIndex.
            drNew.Item("ShipToType") = cmbShipTo.SelectedIndex
            drNew.Item("ShipToAddress") = gf_CleanString(txtShipAddress.Text)

            ' With the blank term selected, TermID keeps the source PO's value.
            If cmbPaymentTerm.SelectedValue.ToString <> "" Then
                drNew.Item("TermID") = cmbPaymentTerm.SelectedValue.ToString
            End If

            ' The clone always starts unapproved, whatever the source's approval state.
            drNew.Item("ApprovalStatus") = 0
            drNew.Item("ApprovedBy") = ""

            ' Checked stores 0 and unchecked stores -1 in IsInActive.
            drNew.Item("IsInActive") = IIf(ChkIsActive.Checked = True, 0, -1)
            'enhnc#30805 - Include the db fields populated by hidden controls
            drNew.Item("CreatedBy") = Session("gs_UserID")
            drNew.Item("CreatedOn") = Now()
            ' CreatedOn is local time while LastUpdated is converted to UTC.
            drNew.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)


            ' Only this added row is inserted by Update; the loaded source row is unchanged and is
            ' not written.
            dataTable.Rows.Add(drNew)

            dataTableDetail = New DataTable
            dataTableDetailCheck = New DataTable

            ' Source lines are found by a second query on the PO number typed in TxtBxAjxListPON,
            ' not by the POID in Session; when several POs share a number, the lines come from the
            ' POID the scalar query returns.
            SQLQry = "SELECT PurchaseOrderDetail.* FROM PurchaseOrderDetail WHERE POID='" & Replace(gf_ExecuteQueryScalar("SELECT POID FROM PurchaseOrder WHERE PONumber='" & TxtBxAjxListPON.Text.Trim.Replace("'", "''") & "'", DirectCast(Session("cnGlobal"), OleDbConnection)), "'", "''") & "';"

            dataAdapterDetail = New OleDbDataAdapter(SQLQry, DirectCast(Session("cnGlobal"), OleDbConnection))
            dataAdapterDetail.SelectCommand.CommandText = SQLQry

            'stores the results of the select statement so datatable can be updated after podetailstable is populated below.
            dataAdapterDetail.Fill(dataTableDetailCheck)

            'sets the sql statement to create new empty podetailstable
            SQLQry = "SELECT * FROM PurchaseOrderDetail WHERE 1=2;"
            ' WHERE 1=2 returns the column schema with no rows, so dataTableDetail starts empty
            ' and receives only the new lines.
            dataAdapterDetail.SelectCommand.CommandText = SQLQry


            ' Built on the detail adapter after its select text became the schema query, so it
            ' generates the insert for PurchaseOrderDetail.
            cmdBuilder = New OleDbCommandBuilder(dataAdapterDetail)
            dataAdapterDetail.Fill(dataTableDetail)

            'ENHNC#24206 Security was removing PO details that included projects not associated with (SUPERVISOR) user.
            Dim cmdins As OleDbCommand = cmdBuilder.GetInsertCommand
            Dim cmdupdt As OleDbCommand = cmdBuilder.GetUpdateCommand
            'creates PODetailsCheck which stores selected records from original PODetails where project IDs are within the users
            'prjController Table Records
            Dim SQLEmpSelect As String = Nothing
            ' Holds the base count query so each line's ControlID condition can be removed again
            ' after use.
            Dim SQLEmpSelecttmp As String = Nothing

            'create connection to EmployeeController for the project ID being retreived from ProjEstimateDetails
            If SkipEmployeeControl = True Then
                'selects records where EmployeeId=User
                SQLEmpSelect = "select count(*) from EmployeeControl where EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'"
            End If

            For i As Integer = 0 To (dataTableDetailCheck.Rows.Count - 1) 'sets datarows equal to add from detailcheck to detail table and tests whether project is connected to user.

                ' A source line is kept only if the count of the user's EmployeeControl rows
                ' matching its column 2 or column 5 value is exactly "2": with both assigned the
                ' count is 2 and the line is copied, with one it is 1 and the line is skipped.
                If SkipEmployeeControl = True Then
                    'creates SQLselect command to execute - need a temp SQLEmpSelect (to avoid stripping out the user each time through
                    'the loop
                    SQLEmpSelecttmp = SQLEmpSelect
                    'Adds conditions to the SQLEmpSelect string to look for the current ProjID
                    SQLEmpSelect = SQLEmpSelect + " AND ControlID in('" & Replace(dataTableDetailCheck.Rows.Item(i).Item(2) & "", "'", "''") & "','" & Replace(dataTableDetailCheck.Rows.Item(i).Item(5) & "", "'", "''") & "')"
                    'creates the counter from the SQL string created above.
                    If gf_ExecuteQueryScalar(SQLEmpSelect, DirectCast(Session("cnGlobal"), OleDbConnection)) = "2" Then
                        ' --do nothing; just Continue this selects both project id and client id. 
                    Else 'if the current Project ID is not in the employeecontrol table, doesn't appear in the podetail table at all.
                        ' Restores the base query before skipping, so conditions from this line do
                        ' not pile onto the next line's query.
                        SQLEmpSelect = SQLEmpSelecttmp 'returns the SQLEmp to it's original form.
                        'continues processing this SQLEmp statement
                        Continue For
                    End If
                    ' Same restore for a line that passed the check.
                    SQLEmpSelect = SQLEmpSelecttmp
                End If


                Dim drDetailNew As DataRow
                ' Only the columns set below are copied; every other detail column takes its
                ' default.
                drDetailNew = dataTableDetail.NewRow
                drDetailNew.Item("POID") = pId
                drDetailNew.Item("PODetailID") = System.Guid.NewGuid
                drDetailNew.Item("ItemID") = dataTableDetailCheck.Rows.Item(i).Item("ItemID")
                drDetailNew.Item("ItemType") = dataTableDetailCheck.Rows.Item(i).Item("ItemType")
                drDetailNew.Item("Description") = dataTableDetailCheck.Rows.Item(i).Item("Description")
                '21657
                If Not IsDBNull(dataTableDetailCheck.Rows.Item(i).Item("ProjectID")) Then
                    ' ProjectID is copied when present; otherwise ClientID is copied if the column
                    ' at position 6 is non-null, so a new line never carries both.
                    drDetailNew.Item("ProjectID") = dataTableDetailCheck.Rows.Item(i).Item("ProjectID")
                ElseIf Not IsDBNull(dataTableDetailCheck.Rows.Item(i).Item(6)) Then
                    drDetailNew.Item("ClientID") = dataTableDetailCheck.Rows.Item(i).Item("ClientID")

                End If
                drDetailNew.Item("Units") = dataTableDetailCheck.Rows.Item(i).Item("Units")
                drDetailNew.Item("Rate") = dataTableDetailCheck.Rows.Item(i).Item("Rate")

                ' With the skip box checked, memos are left out of the new lines.
                If ChkSkipCopyMemo.Checked = False Then
                    drDetailNew.Item("PODMemo") = gf_CleanString(dataTableDetailCheck.Rows.Item(i).Item("PODMemo") & "")
                End If


                ' Both stamps use UTC, unlike the header's local CreatedOn.
                drDetailNew.Item("CreatedOn") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                drDetailNew.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                dataTableDetail.Rows.Add(drDetailNew)
            Next
            'checks that at least one project lines exists  in the detail grid before inserting purchaseOrder
            If dataTableDetail.Rows.Count > 0 Then
                ' The header is written before the details, so its row exists before rows carrying
                ' its POID are inserted.
                dataAdapter.Update(dataTable)
                dataAdapterDetail.Update(dataTableDetail)
                ' Keeps the new PO number, not its POID, for the window that opened this page.
                Session("NewPOCloneID") = TxtPONO.Text.Trim()
                ' Closes the popup and asks the opener to refresh; if that call fails, the catch
                ' just closes the window.
                Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_POClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            Else
                ' When every line was filtered out, neither header nor details are written.
                Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_POClone), "MyWin", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Cannot Clone Purchase Order!, check EmployeeControl settings');</script>")
            End If

            ' Cleanup runs only when the method reaches this point; an exception or an early Exit
            ' Sub skips it.
            dataAdapter.Dispose()
            dataAdapter = Nothing
            dataTableDetailCheck.Dispose()
            dataTableDetailCheck = Nothing
            dataTable.Dispose()
            dataTable = Nothing
            cmdBuilder.Dispose()
            cmdBuilder = Nothing

        Catch ex As Exception
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Returns True and queues an alert when any PurchaseOrder already uses the trimmed number;
    ''' apostrophes are doubled before the lookup.
    ''' </summary>
    Private Function ff_IsDuplicateTxtPONO(ByVal NewTxtPONO As String) As Boolean
        Dim noOfRowsAffected As Integer

        noOfRowsAffected = gf_ExecuteQueryScalar("SELECT Count(*) FROM PurchaseOrder WHERE PONumber='" & Replace(Trim(NewTxtPONO), "'", "''") & "';", DirectCast(Session("cnGlobal"), OleDbConnection), "Double")

        ' The count is stored as an Integer, so any match, even when duplicates already exist,
        ' counts as a duplicate.
        If noOfRowsAffected > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_POClone), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','You have entered a duplicate PONumber,PONumber must be a unique value.'); </script>")
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Fills the form from the source header whose POID is in Session("POIDToCloneFromAjxList");
    ''' errors go to gp_ExceptionHandler instead of being swallowed.
    ''' </summary>
    Sub fp_FillPurchaseOrder()
        Dim lolddatareader As IDataReader = Nothing
        Dim SQLQry As String = String.Empty

        Dim poDate As Date

        Dim SQLQrypocp As String = String.Empty
        Dim powno As String = String.Empty
        Dim pequal As String = String.Empty

        Try

            ' this fills the po clone form.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                SQLQry = "SELECT * FROM PurchaseOrder WHERE POID = '{" & _
                          Replace(CStr(Session("POIDToCloneFromAjxList")), "'", "''") & _
                         "}';"
            Else
                SQLQry = "SELECT * FROM PurchaseOrder WHERE POID = {guid {" & _
                        ff_GuidText(Session("POIDToCloneFromAjxList")) & _
                       "}};"
            End If

            lolddatareader = gf_ExecuteReader(SQLQry, DirectCast(Session("cnGlobal"), OleDbConnection))

            ' When no row matches, every field keeps its current value.
            If lolddatareader.Read Then
                TxtAjxVendor.Text = lolddatareader("VendorID")
                ' The saved ShipToType becomes the combo index, so it must fall within the four
                ' rows built by fp_fillCombos.
                cmbShipTo.SelectedIndex = lolddatareader("ShipToType")
                txtShipAddress.Text = lolddatareader("ShipToAddress")
                ' A null TermID selects the blank item inserted by funFillTerms; otherwise the
                ' GUID text must match a term's list value.
                cmbPaymentTerm.SelectedValue = IIf(IsDBNull(lolddatareader("TermID")), "", lolddatareader("TermID").ToString)

                ' A stored PODate replaces the default of today set on first load.
                If Not IsDBNull(lolddatareader("PODate")) Then
                    poDate = CDate(lolddatareader("PODate"))
                    txtPoCloneDate.Text = CStr(poDate)
                End If

                ' The ID is read from the column that matches the ship-to type, mirroring how
                ' fp_CreateClone writes it.
                If cmbShipTo.SelectedIndex = 0 Then
                    txtShipToAjx.Text = lolddatareader("ClientID")
                    ' Saved so cmbShipTo_SelectedIndexChanged can restore this client when the
                    ' user switches back to type 0.
                    ViewState("PreservedClient") = txtShipToAjx.Text
                ElseIf cmbShipTo.SelectedIndex = 1 Then
                    txtShipToAjx.Text = lolddatareader("CliConID")
                ElseIf cmbShipTo.SelectedIndex = 2 Then
                    txtShipToAjx.Text = lolddatareader("ProjectID")
                ElseIf cmbShipTo.SelectedIndex = 4 Then
                End If

                ' Any non-null IsInActive, whether 0 or -1, checks the box; only a null value
                ' clears it.
                If Not IsDBNull(lolddatareader("IsInActive")) Then
                    ChkIsActive.Checked = True
                Else
                    ChkIsActive.Checked = False
                End If
            End If
            ' The reader is closed here and again in Finally, so it is also closed when an
            ' exception is handled.
            gp_CloseReader(lolddatareader)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(lolddatareader)
            SQLQry = Nothing
            SQLQrypocp = Nothing
            powno = Nothing
            pequal = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Reloads from the POID already in Session, not from the text typed, then gives focus back to
    ''' the box.
    ''' </summary>
    Protected Sub TxtBxAjxListPON_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtBxAjxListPON.TextChanged
        fp_FillPurchaseOrder()

        TxtBxAjxListPON.Focus()
    End Sub
    ''' <summary>
    ''' Returns True when all four values are non-blank after trimming; omitted arguments default to
    ''' "" and so count as blank. On failure it queues one alert and focuses the first blank field
    ''' in order, so with the new number and vendor both blank, TxtPONO gets focus.
    ''' </summary>
    Private Function ff_RequiredFieldsExists(Optional ByVal Fld1 As String = "", _
                                        Optional ByVal Fld2 As String = "", _
                                        Optional ByVal Fld3 As String = "", _
                                        Optional ByVal Fld4 As String = "") As Boolean
        'If any one field is blank then does not save
        ff_RequiredFieldsExists = True
        If Trim(Fld1) = "" Or Trim(Fld2) = "" Or Trim(Fld3) = "" Or Trim(Fld4) = "" Then
            Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_POClone), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Clone For P.O No.,(New P.O No.),VendorID and Ship To Address are required fields and cannot be left blank.'); </script>")
            If Trim(Fld1) = "" Then
                TxtBxAjxListPON.Focus()
            ElseIf Trim(Fld2) = "" Then
                TxtPONO.Focus()
            ElseIf Trim(Fld3) = "" Then
                TxtAjxVendor.Focus()
            ElseIf Trim(Fld4) = "" Then
                txtShipToAjx.Focus()
            End If
            Return False
        End If
    End Function

    ''' <summary>
    ''' Saving runs the full clone, including validation, duplicate and closing-date checks.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_CreateClone()
    End Sub
    Protected Sub TxtAjxVendor_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtAjxVendor.TextChanged

        ' The postback caused by typing a vendor moves focus, so this puts it back on the vendor
        ' box.
        TxtAjxVendor.Focus()
    End Sub
End Class
