Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Text.RegularExpressions
Imports BQTimeLock2015Netx64
Imports MeldaZa

Partial Public Class PurchaseOrder_RecieveItemsCreateVendorBill
    Inherits BasePage

    ''' <summary>
    ''' Lets a user pick a purchase order, list its detail lines that still have units outstanding,
    ''' and record received units. Units are recorded one row at a time through the grid's edit and
    ''' update commands, or in bulk through fp_Save. The chosen order's POID travels in
    ''' Session("POIDFromAjxListPORecieveItems"), filled from the query string, the hidden lookup
    ''' field, a typed number or a return from the submit page; fp_FillPurchaseOrder then loads the
    ''' header and fp_BindGrid lists the lines. When the create-bill box is checked,
    ''' fp_GenerateBills runs before any line is built: it prepares the VendorBill, ExpenseLog and
    ''' TimeEntry tables in dsVendorBill, makes VendorGuid and adds the bill row. Each received line
    ''' then becomes a TimeEntry (service) or ExpenseLog (expense) row tied to that bill, and the
    ''' bill, its lines, the accounts-payable posting and the receipt rows are written only after
    ''' all rows are built.
    ''' </summary>
    Dim dtPoDet As DataTable
    Dim lsTemp As String
    Dim dt As DataTable
    Dim OldPNum
    Dim msg As String = ""
    Dim sortfield As String = ""
    Shared toggle As Boolean

    'vendor bill related
    Dim dsVendorBill As New DataSet
    ''' <summary>
    ''' The adapters are created by fp_GenerateBills, fp_GetEL and fp_GetTE, and each gets an
    ''' OleDbCommandBuilder so the later Update calls can insert the new rows; the page object is
    ''' rebuilt on every request, so they and dsVendorBill last for one request only.
    ''' </summary>
    Dim daExpenseLog As OleDbDataAdapter
    Dim daTimeEntry As OleDbDataAdapter
    Dim daVendorBill As OleDbDataAdapter
    ''' <summary>
    ''' Key of the bill being built: set by fp_GenerateBills, copied as VendorBillID into the bill's
    ''' receipt, TimeEntry and ExpenseLog rows, and set back to an empty Guid (New Guid) when a save
    ''' or cancel ends, so a later save cannot reuse it.
    ''' </summary>
    Dim VendorGuid As Guid
    Dim OldVBNum

    ''' <summary>
    ''' Runs on every request: checks the session, on first load applies security, defaults, labels
    ''' and the starting order, and on every load takes in a fresh pick from the hidden lookup
    ''' field.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When Session("ID") does not match the current SessionID the session is treated as
        ' expired: the timeout message is written and Response.End stops the page before any
        ' control or query is touched.
        If (Session("ID") <> Session.SessionID) Then
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Me.Page)

        If Not IsPostBack Then
            ' Client scripts get the culture's short date pattern in lower case with a two-digit
            ' year, e.g. M/d/yyyy becomes m/d/yy; the same value is set again at the end of every
            ' load, so both places must change together.
            Me.currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            Me.currentDateString.Value = Me.currentDateString.Value.Replace("yyyy", "yy")

            ' CreateBill=True in the request pre-checks the create-bill box; any other value or
            ' none stores the text "False", and CBool below reads the stored text.
            If ((Request("CreateBill") IsNot Nothing) And (Request("CreateBill") = "True")) Then
                Session("CreateBill") = "True"
            Else
                Session("CreateBill") = "False"
            End If


            Me.ChkBxCreateVndrBill.Checked = CBool(Session("CreateBill"))

            ' Both security checks run before any data is loaded; fp_CheckSecurityRI can end the
            ' response, and fp_getUserSecurity_VBill may disable the create-bill box and sets the
            ' employee-control flag that fp_getBillableStatus2 reads later.
            fp_CheckSecurityRI(Session("gs_UserID").ToString())
            fp_getUserSecurity_VBill(Session("gs_UserID").ToString())   'rev 3.3.1.5

            ' Loads an order named by ParamPOID, or the one remembered when the user comes back
            ' from the submit page.
            fp_showFirstRecordOnlOad()

            'extra
            GridPODetail.EditItemIndex = -1
            fp_fillCombos()
            fp_attribs()
            fp_FillPOAjaxDD()
            ' txtVBDate is the receive and bill date read by ff_ReceiveDate, so an empty box is
            ' filled with today's date.
            If txtVBDate.Text = "" Then
                txtVBDate.Text = Date.Now.Date
            End If
            ' The grid starts sorted by ProjectID; the toggle key is not set yet, so CBool of the
            ' empty session value gives False and the first bind sorts descending.
            Session("sortfield_PODetailRecieveItems") = "ProjectID"
            Session("OprsnModePORecieveItems") = "new"

            fp_SetControlAttributes()


            ' When custom labels exist in session they rename the vendor caption, the create-bill
            ' box text and tooltip, and the ship-to caption.
            If Session("VNDRCustonLabel") & "" <> "" Then
                lblVendorID.Text = Session("VNDRCustonLabel") & " ID:"
                ChkBxCreateVndrBill.Text = "Create " & Session("VNDRCustonLabel") & " Bill On Save"
                ChkBxCreateVndrBill.ToolTip = "Create " & Session("VNDRCustonLabel") & " Bill On Save"
            End If
            If Session("Client_CustomLabel") & "" <> "" Then
                lblShipTo.Text = Session("Client_CustomLabel") & " ID:"
            End If
            ' Arriving with both ParamPONumber and POID loads that order through the same path a
            ' lookup pick uses.
            If Request.QueryString("ParamPONumber") IsNot Nothing AndAlso Request.QueryString("POID") IsNot Nothing Then
                fp_GetReceiveItemDetails(True)
            End If
        End If

        ' HiddenFieldPOID works as a one-shot signal: the client lookup writes the chosen POID
        ' into it, fp_GetReceiveItemDetails reads it and sets it back to "3", so the order is
        ' reloaded only on the postback that follows a new pick.
        If Me.HiddenFieldPOID.Value <> "3" Then    'do not call this when problems with lookup javascript function
            fp_GetReceiveItemDetails(False)
        End If

        Me.currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        Me.currentDateString.Value = Me.currentDateString.Value.Replace("yyyy", "yy")
        ' Marks that the user passed through this page; LnlClose_Click reads and clears it to
        ' choose where to redirect.
        Session("FROM_RecieveItems") = True

    End Sub

    ''' <summary>
    ''' Turns a POID from the query string (pFromPO True) or from the hidden lookup field into the
    ''' order number shown in TxtBxAjxListPON, keeps the POID in session and reloads the header and
    ''' grid through the text-changed handler.
    ''' </summary>
    Sub fp_GetReceiveItemDetails(ByVal pFromPO As Boolean)
        Dim Sql As String = ""
        Dim POID As String = ""

        If pFromPO Then
            POID = Request.QueryString("POID").ToString.Trim
        Else
            ' The lookup may send the GUID wrapped in braces; they are removed here and added back
            ' in the SQL text below.
            POID = HiddenFieldPOID.Value.Replace("{", "").Replace("}", "").Trim
            HiddenFieldPOID.Value = "3"
        End If
        ' Only hex digits and dashes are kept, so the text placed in the SQL holds nothing but
        ' GUID characters, e.g. {3F2A-9C'} becomes 3F2A-9C.
        POID = Regex.Replace(POID, "[^0-9A-Fa-f-]", "")
        ' SQL Server compares POID with a quoted braced string, while other providers take the Jet
        ' {guid {...}} literal.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            Sql = "SELECT PONumber FROM PurchaseOrder WHERE POID = '{" & POID & "}';"
        Else
            Sql = "SELECT PONumber FROM PurchaseOrder WHERE POID = {guid {" & POID & "}};"
        End If
        Me.TxtBxAjxListPON.Text = gf_ExecuteQueryScalar(Sql, Session("cnGlobal")).ToString
        Session("POIDFromAjxListPORecieveItems") = POID
        ' Passing Nothing as sender tells TxtBxAjxPON_TextChanged not to look the POID up by
        ' number, so it uses the POID just stored in session.
        TxtBxAjxPON_TextChanged(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Wires the client-side order list: the preserved show-all state and the approval setting go
    ''' into the script's query text, and focusing the number box posts back only when
    ''' HiddnDoPostBkPONO holds 1.
    ''' </summary>
    Sub fp_SetControlAttributes()
        ' Read as Boolean with a default of 0 and passed to the client list as
        ' pblnAllowApprovedPOSonly, the same setting that makes fp_FillPOAjaxDD list only orders
        ' with ApprovalStatus 2.
        Dim pAllowReceiveUnapprovedPO As Boolean = gf_GetSettings(Session("cnGlobal"), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False, "")
        ' The preserved show-all value is URL-encoded for the query text and then escaped for the
        ' JavaScript string literal it sits inside.
        ImgListPONOS.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=PONumbersWithID&ReqObj=0&reqtextbxName=TxtBxAjxListPON&flts=false&ReceivePOS=true&ReceivePOSAll=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(Session("Preserved_ChkAllState_RI") & "")) & "&pblnAllowApprovedPOSonly=" & pAllowReceiveUnapprovedPO & "','divFullList','TxtBxAjxListPON',true,'HiddenFieldPOID',1);")
        TxtBxAjxListPON.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkPONO').value==1) __doPostBack('TxtBxAjxListPON','');")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/receive_items_and_create_bill.htm',false);")
    End Sub

    ''' <summary>
    ''' Reads the user's receive-items permissions only when security is on and the user is not
    ''' SUPERVISOR: flag 5 at 0 ends the response with the permission message, and flag 4 at 0
    ''' disables printing.
    ''' </summary>
    Sub fp_CheckSecurityRI(ByVal UID As String)
        Dim pos As Short
        Dim pSecurity(7) As Byte

        If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR" Then
            Dim pSecuritySettings = gf_GetSecuritySettings(44, UID, Session("cnGlobal"), True, False)
            ' Empty slots between pipes are read as 1; Replace does not rescan what it inserted,
            ' so several passes are needed, e.g. |0|||1| becomes |0|1||1| after the first pass and
            ' |0|1|1|1| after the second.
            pSecuritySettings = pSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' A leading pipe is assumed to come with a trailing one: Mid drops the first and last
            ' characters, so |1|0|1| becomes 1|0|1.
            If Left(pSecuritySettings, 1) = "|" Then pSecuritySettings = Mid(pSecuritySettings, 2, pSecuritySettings.Length - 2)

            ' Every other character is one flag, so each flag must be a single digit; a slot that
            ' fails CByte keeps the 1 set just before it, and positions past the end of the
            ' eight-slot array fail both assignments silently.
            For i As Short = 0 To Len(Trim(pSecuritySettings)) - 1 Step 2
                Try
                    pSecurity(pos) = "1"
                Catch
                End Try
                Try
                    pSecurity(pos) = CByte(pSecuritySettings.Substring(i, 1))
                Catch
                End Try
                pos += 1
            Next

            ' pSecurity starts as zeros, so a settings string with fewer than six flags leaves
            ' slot 5 at 0 and denies the page.
            If pSecurity(5) = 0 Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            If pSecurity(4) = 0 Then lnkPrint.Enabled = False

        End If

    End Sub
    'rev 3.3.1.4
    Private Function fp_getUserSecurity_VBill(ByVal UID As String) As Boolean
        ' Reads the vendor-bill permissions; unlike fp_CheckSecurityRI every slot starts at 1, so
        ' absent flags allow, flag 2 at 0 disables the create-bill box, and flag 5 decides
        ' giVBRI_SkipEmployeeControl.
        Dim pos As Short
        Dim gNewSecurityArray() As Byte
        ReDim gNewSecurityArray(6)
        ' The default is to skip the employee-control billable override; it stays so when security
        ' is off, the user is SUPERVISOR, or anything below throws.
        Session.Item("giVBRI_SkipEmployeeControl") = True
        Try

            For sCount As Int16 = 0 To 6
                gNewSecurityArray(sCount) = "1"
            Next

            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR" Then
                Dim pSecuritySettings = gf_GetSecuritySettings(46, UID, Session("cnGlobal"), True, False)
                ' Same slot parsing as fp_CheckSecurityRI: empty slots read as 1, a leading pipe
                ' strips both ends, and every other character is one flag.
                pSecuritySettings = pSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                If Left(pSecuritySettings, 1) = "|" Then pSecuritySettings = Mid(pSecuritySettings, 2, pSecuritySettings.Length - 2)

                For i As Short = 0 To Len(Trim(pSecuritySettings)) - 1 Step 2
                    Try
                        gNewSecurityArray(pos) = "1"
                    Catch
                    End Try
                    Try
                        gNewSecurityArray(pos) = CByte(pSecuritySettings.Substring(i, 1))
                    Catch
                    End Try
                    pos += 1
                Next

                ' Flag 2 at 0 only stops bills from being created here; receiving items still
                ' works.
                If (gNewSecurityArray(2) = 0) Then
                    ChkBxCreateVndrBill.Enabled = False
                End If

                'Rev 3.3.1.5
                If (TimeLockRegLic.gs_ProdFlavor = "BAS") Or (TimeLockRegLic.gs_ProdFlavor = "LITE") Then
                    ' For the BAS and LITE values of gs_ProdFlavor the employee-control override
                    ' is skipped whatever flag 5 holds; otherwise flag 5 at 0 turns the override
                    ' on.
                    Session.Item("giVBRI_SkipEmployeeControl") = True
                Else
                    'set flag
                    Session.Item("giVBRI_SkipEmployeeControl") = Not (gNewSecurityArray(5) = 0)
                End If
                'Rev 3.3.1.5
            End If
        Catch ex As Exception


        End Try
    End Function
    ''' <summary>
    ''' Chooses the order shown on first load: with no ParamPOID it reloads the number saved by
    ''' cmdSubmit_Click and clears that key so it is used once; with ParamPOID it takes that POID,
    ''' reduced to hex digits and dashes, and an optional ParamPONUM.
    ''' </summary>
    Public Sub fp_showFirstRecordOnlOad()
        ' ParamchkShowAll is kept in session because fp_FillPOAjaxDD and the client list read it
        ' on later requests to decide whether fully received orders are listed.
        If Not (IsNothing(Request.QueryString("ParamchkShowAll"))) Then
            Session("Preserved_ChkAllState_RI") = Request.QueryString("ParamchkShowAll").ToString()
        End If

        If IsNothing(Request.QueryString("ParamPOID")) Then
            If Session("FrmSubmitShowtheSubmitedOneRI") <> Nothing Then
                TxtBxAjxListPON.Text = Session("FrmSubmitShowtheSubmitedOneRI")
                ' The number is not looked up here, so this relies on
                ' Session("POIDFromAjxListPORecieveItems") still holding the submitted order's
                ' POID.
                TxtBxAjxPON_TextChanged(Nothing, Nothing)
                Session("FrmSubmitShowtheSubmitedOneRI") = Nothing
            End If
        Else
            If Request.QueryString("ParamPONUM") IsNot Nothing Then
                TxtBxAjxListPON.Text = Request.QueryString("ParamPONUM").ToString()
            End If
            Session("POIDFromAjxListPORecieveItems") = Regex.Replace(Request.QueryString("ParamPOID").ToString(), "[^0-9A-Fa-f-]", "")
            TxtBxAjxPON_TextChanged(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Lists the order's detail lines with their received totals, ten per page, and shows the total
    ''' of the listed amounts; PPOID may be a string or the object returned by a scalar query and is
    ''' placed in the SQL through ToString.
    ''' </summary>
    Sub fp_BindGrid(ByVal PPOID As Object, Optional ByVal PageNumber As Integer = 0)
        Dim lsAllFillableSql, lsFillQuerySql As String
        Dim i As Integer
        Dim liPageNumber As Integer

        Dim Sql As String = ""
        ' PageNumber 0 resets to the first page; any other value is used as the zero-based page
        ' index and is also passed to gf_GetDataTable with the page size 10.
        If PageNumber = 0 Then
            GridPODetail.CurrentPageIndex = 0
        Else
            GridPODetail.CurrentPageIndex = PageNumber
        End If
        GridPODetail.PageSize = 10    'For Paging
        ' The row count drives VirtualItemCount, and ff_GetRecItemCountQuery applies the same join
        ' and show-all filter, so the two queries must change together or the pager will not match
        ' the rows.
        liPageNumber = CInt(gf_ExecuteQueryScalar(ff_GetRecItemCountQuery(PPOID), Session("cnGlobal"), "Double"))
        GridPODetail.VirtualItemCount = liPageNumber

        If UCase(Session("gs_DataProvider")) = "JET" Then

            ' Received units are summed per detail line in a derived table and left-joined, so a
            ' line with no receipts gets a NULL ReceivedUnits.
            Sql = "SELECT PurchaseOrderDetail.*, myPurchaseOrderReceivedTable.ReceivedUnits" & _
            " FROM PurchaseOrderDetail LEFT JOIN (SELECT Sum(UnitsReceived) as ReceivedUnits, PODetailID FROM PurchaseOrderReceived" & _
            " GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON PurchaseOrderDetail.PODetailID=myPurchaseOrderReceivedTable.PODetailID" & _
            " WHERE PurchaseOrderDetail.POID='{" & PPOID.ToString().Trim() & "}'  "
            ' Unless show-all is checked only lines still owed are kept: Units 10 with 4 received
            ' gives 6 and is shown, 10 received gives 0 and is hidden, and no receipts gives NULL,
            ' which the IS NULL test keeps.
            If chkShowAll.Checked = False Then
                Sql = Sql & " and ((PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits)>0  or (PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits is null));"
            End If

        Else

            Sql = "SELECT PurchaseOrderDetail.*, myPurchaseOrderReceivedTable.ReceivedUnits" & _
            " FROM PurchaseOrderDetail LEFT JOIN (SELECT Sum(UnitsReceived) as ReceivedUnits, PODetailID FROM PurchaseOrderReceived" & _
            " GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON PurchaseOrderDetail.PODetailID=myPurchaseOrderReceivedTable.PODetailID" & _
            " where PurchaseOrderDetail.POID='" & PPOID.ToString() & "'  "
            If chkShowAll.Checked = False Then
                Sql = Sql & " AND ((PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits)>0  or (PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits is null));"
            End If
        End If


        Try

            ' gf_GetDataTable gets the same page number and page size 10 that the grid uses.
            dtPoDet = gf_GetDataTable(Session("cnGlobal"), Sql, PageNumber, 10, 0, False)   'For Paging 
            lsAllFillableSql = "Units*Rate"
            ' Amount is an expression column (Units*Rate), so the DataTable computes it for every
            ' row; a failure to add it is ignored.
            Dim accountColumn As DataColumn = New DataColumn("Amount", Type.GetType("System.Double"), lsAllFillableSql)

            'Add the expression columns to the table.
            Try
                dtPoDet.Columns.Add(accountColumn)
            Catch ex As Exception
            End Try

            'Set the amount sum by adding amount of all rows
            Session("TotAmtPORI") = 0
            ' The total covers only the rows fetched for this page, e.g. lines of 2 × 5 and 3 × 10
            ' give 40, shown in the current culture's currency format.
            For i = 0 To dtPoDet.Rows.Count - 1 Step 1
                Session("TotAmtPORI") = Session("TotAmtPORI") + (dtPoDet.Rows(i).Item("Amount"))

            Next i
            lblAmount.Text = "Total: " & Format(Session("TotAmtPORI"), "C")

            Dim dv As DataView = dtPoDet.DefaultView
            If Session("sortfield_PODetailRecieveItems") <> "" Then
                ' toggle_PODetailRecieveItems picks the direction; GridPODetail_SortCommand flips
                ' it on every header click.
                If CBool(Session("toggle_PODetailRecieveItems")) Then
                    dv.Sort = Session("sortfield_PODetailRecieveItems") & " ASC"
                Else
                    dv.Sort = Session("sortfield_PODetailRecieveItems") & " DESC"
                End If
            End If
            ' Column 4's header follows the custom project label, e.g. a label Job gives Job ID.
            If Session("gs_Project_CusLabels_0") & "" <> "" Then
                GridPODetail.Columns(4).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
            End If
            GridPODetail.DataSource = dv
            GridPODetail.DataBind()

            ' The view is kept in session after binding; the table is cleared only once the grid
            ' has built its items from it.
            Session("dv") = dv
            fp_SetAmountTemplateCellValueFormat()
            dtPoDet.Clear()


        Catch Exp As Exception
            gp_ExceptionHandler(Exp, False, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds the COUNT(*) twin of fp_BindGrid's query, with the same join, the same
    ''' provider-specific POID quoting (braces for JET) and the same outstanding-units filter tied
    ''' to chkShowAll.
    ''' </summary>
    Function ff_GetRecItemCountQuery(ByVal POID As String) As String
        Dim SqlCondVal As String = ""

        SqlCondVal = "SELECT COUNT(*)"
        SqlCondVal = SqlCondVal & " FROM PurchaseOrderDetail LEFT JOIN (SELECT Sum(UnitsReceived) as ReceivedUnits, PODetailID FROM PurchaseOrderReceived "
        SqlCondVal = SqlCondVal & " GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON PurchaseOrderDetail.PODetailID=myPurchaseOrderReceivedTable.PODetailID"
        If UCase(Session("gs_DataProvider")) = "JET" Then
            SqlCondVal = SqlCondVal & " WHERE PurchaseOrderDetail.POID='{" & POID & "}' "
        Else
            SqlCondVal = SqlCondVal & " WHERE PurchaseOrderDetail.POID='" & POID & "' "
        End If

        If chkShowAll.Checked = False Then
            SqlCondVal = SqlCondVal & " AND ((PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits)>0 OR (PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits is null));"
        End If

        Return SqlCondVal
    End Function
    'Used to set format of amount cell
    Sub fp_SetAmountTemplateCellValueFormat()

        ' Reformats each row's Amount label after binding using Session("No_Decimals") digits; the
        ' label text is parsed back with CDbl, so the first row whose text does not convert stops
        ' the loop and leaves the remaining rows as bound.
        Dim RowIndex As Integer
        Try
            For RowIndex = 0 To GridPODetail.Items.Count - 1
                CType(GridPODetail.Items(RowIndex).FindControl("Amount"), Label).Text = FormatCurrency(CDbl(CType(GridPODetail.Items(RowIndex).FindControl("Amount"), Label).Text.Trim()), Session("No_Decimals"), TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Loads the order whose number is in TxtBxAjxListPON: a real text change (sender set) fetches
    ''' its POID by number through a parameter, while calls with Nothing keep the POID already in
    ''' session; the header, ship-to lock and grid follow, and any error is dropped.
    ''' </summary>
    Protected Sub TxtBxAjxPON_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtBxAjxListPON.TextChanged
        Try
            If Trim(TxtBxAjxListPON.Text) = "" Then Return
            ' A number typed (a list's pick sets the POID itself): its order's POID.
            If sender IsNot Nothing Then Session("POIDFromAjxListPORecieveItems") = Convert.ToString(fp_RunWithParameters(True, Nothing, "SELECT POID FROM PurchaseOrder WHERE PONumber = ?", TxtBxAjxListPON.Text.Trim))
            ' fp_FillPurchaseOrder binds the grid as well; the bind below repeats it after the
            ' ship-to combo is locked.
            fp_FillPurchaseOrder()
            fp_isAddNewMode("D")
            fp_BindGrid(Session("POIDFromAjxListPORecieveItems"), Me.GridPODetail.CurrentPageIndex)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Leaves edit mode, rebinds the current page for the POID found by order number, with quotes
    ''' doubled for the SQL literal, and clears VendorGuid.
    ''' </summary>
    Protected Sub GridPODetail_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridPODetail.CancelCommand
        GridPODetail.EditItemIndex = -1
        fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text, TxtBxAjxListPON.Text).ToString().Replace("'", "''") & "'", Session("cnGlobal")), Me.GridPODetail.CurrentPageIndex)
        VendorGuid = New Guid
    End Sub
    ''' <summary>
    ''' Puts the clicked row in edit mode and selects it; the rebind lets ItemDataBound focus that
    ''' row's units box and attach its onblur script.
    ''' </summary>
    Protected Sub GridPODetail_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridPODetail.EditCommand
        GridPODetail.EditItemIndex = e.Item.ItemIndex
        GridPODetail.SelectedIndex = e.Item.ItemIndex
        fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text, TxtBxAjxListPON.Text).ToString().Replace("'", "''") & "'", Session("cnGlobal")), Me.GridPODetail.CurrentPageIndex)
    End Sub
    Public Sub fp_NewMode()
        fp_isAddNewMode("E")
    End Sub
    ''' <summary>
    ''' "E" clears the vendor, ship-to and grid, makes the vendor editable and sets today's date;
    ''' "D" only locks the ship-to combo, as used after an order is loaded; any other value does
    ''' nothing.
    ''' </summary>
    Private Sub fp_isAddNewMode(ByVal sAction As String)
        Select Case sAction
            Case "E" 'we can edit
                lblAmount.Text = "Total Amount:0.0"
                TxtAjxVendor.Focus()
                TxtAjxVendor.ReadOnly = False
                TxtAjxVendor.Text = ""

                txtShipToAjx.Text = ""
                txtShipAddress.Text = ""
                cmbShipTo.SelectedIndex = 0

                'Clears Grid and Shows blank grid
                txtVBDate.Text = Today()
                ' Binding an empty string yields no items, so the grid renders empty.
                GridPODetail.DataSource = ""
                GridPODetail.DataBind()
            Case "D" 'ajax dropdown, do not allow to change shipto
                cmbShipTo.Enabled = False
        End Select

    End Sub

    ''' <summary>
    ''' Builds the ship-to choices with values 0 to 3 in the order fp_FillPurchaseOrder relies on
    ''' when it uses ShipToType as SelectedIndex, so the rows must not be reordered.
    ''' </summary>
    Private Sub fp_fillCombos()
        Dim arr(3) As String
        Dim dRow As DataRow
        Dim dt As DataTable
        'Called to bind dropdown controls on UI
        dt = New DataTable
        dt.Columns.Add("ShipTo", Type.GetType("System.String"))
        dt.Columns.Add("Val", Type.GetType("System.Int16"))

        dRow = dt.NewRow
        dRow("Val") = 0
        dRow("ShipTo") = Session("Client_CustomLabel") & " Address"
        dt.Rows.Add(dRow)
        dRow = dt.NewRow
        dRow("Val") = 1
        dRow("ShipTo") = Session("ClientCon_CustomLabel") & " Address"
        dt.Rows.Add(dRow)
        dRow = dt.NewRow
        dRow("Val") = 2
        dRow("ShipTo") = Session("gs_Project_CusLabels_0") & " Address"
        dt.Rows.Add(dRow)
        dRow = dt.NewRow
        dRow("Val") = 3
        dRow("ShipTo") = "Custom Address"
        dt.Rows.Add(dRow)
        cmbShipTo.DataValueField = "Val"
        cmbShipTo.DataSource = dt
        cmbShipTo.DataBind()
    End Sub
    Public Sub fp_attribs()
    End Sub

    ''' <summary>
    ''' Builds the order list the client lookup searches and keeps it in
    ''' Session("POIDRecieveItemsTableAjax"), the key named by Page_PreRender's onkeyup script; each
    ''' row carries the POID and an ID text of POID |. PONumber | VendorID.
    ''' </summary>
    Public Sub fp_FillPOAjaxDD()

        Dim strMatchingDropDownListBoxValues As String = ""
        Dim Sql, strGetMatchingList As String
        Dim dt As DataTable = Nothing
        Dim pAllowReceiveUnapprovedPO As Boolean = False
        Try
            ' When this setting reads true, both halves of the query below are limited to
            ' ApprovalStatus 2.
            pAllowReceiveUnapprovedPO = gf_GetSettings(Session("cnGlobal"), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False, "")
            strGetMatchingList = ""
            Sql = ""
            If (UCase(Session("gs_DataProvider")) = "SQL") Then
                ' The first part lists active orders with at least one line still owed or never
                ' received; SQL Server needs the GUID cast to text before concatenation, while
                ' other providers join with & and doubled quotes.
                strGetMatchingList = "SELECT POID, CAST(POID AS NVARCHAR(36)) + ' |. ' + PONumber + ' | ' + VendorID as ID "

            Else
                strGetMatchingList = "SELECT POID, POID & "" |. "" & PONumber & "" | "" & VendorID  as ID "

            End If
            'Rev 3.3 and onwards
            strGetMatchingList = strGetMatchingList + " FROM PurchaseOrder WHERE PurchaseOrder.IsInActive=0 and PurchaseOrder.POID IN " + " (SELECT PurchaseOrderDetail.POID " + " FROM PurchaseOrderDetail LEFT JOIN " + " (SELECT Sum(UnitsReceived) AS RecievedUnits, PODetailID FROM PurchaseOrderReceived GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON " + " PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID  " + " WHERE ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits>0) OR ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits) IS NULL)"

            If (pAllowReceiveUnapprovedPO) Then
                strGetMatchingList = strGetMatchingList & " AND PurchaseOrder.ApprovalStatus=2"
            End If

            ' With show-all preserved as True, active orders with nothing outstanding are added
            ' through a UNION that uses the NOT IN form of the same subquery.
            If Session("Preserved_ChkAllState_RI") = "True" Then
                strGetMatchingList = strGetMatchingList + " Union "

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    strGetMatchingList = strGetMatchingList + "SELECT POID, CAST(POID AS NVARCHAR(36)) + ' |. ' + PONumber + ' | ' + VendorID as ID "
                Else
                    strGetMatchingList = strGetMatchingList + "SELECT POID, POID & "" |. "" & PONumber & "" | "" & VendorID  as ID "
                End If

                strGetMatchingList = strGetMatchingList + " FROM PurchaseOrder WHERE PurchaseOrder.IsInActive=0 and PurchaseOrder.POID NOT IN " + " (SELECT PurchaseOrderDetail.POID " + " FROM PurchaseOrderDetail LEFT JOIN " + " (SELECT Sum(UnitsReceived) AS RecievedUnits, PODetailID FROM PurchaseOrderReceived GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON " + " PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID  " + " WHERE ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits>0) OR ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits) IS NULL)"

                If (pAllowReceiveUnapprovedPO) Then
                    strGetMatchingList = strGetMatchingList & " AND PurchaseOrder.ApprovalStatus=2"
                End If

            End If
            ' Any error skips the session store below, so the previous list stays in place.
            dt = gf_GetDataTable(Session("CnGlobal"), strGetMatchingList, 1, 50, Session("MaximumRecords"), True)
            'End Rev 3.3 and onwards
            Session("POIDRecieveItemsTableAjax") = dt

        Catch ex As Exception
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Resets only the header fields; fp_FillPurchaseOrder calls it first, so a POID with no
    ''' matching order leaves them empty.
    ''' </summary>
    Public Sub fp_ClearPurchaseOrder()
        TxtAjxVendor.Text = ""
        cmbShipTo.SelectedIndex = 0
        txtShipToAjx.Text = ""
        txtShipAddress.Text = ""
    End Sub

    ''' <summary>
    ''' Reads the order row for the session POID into the header, locks vendor and ship-to, keeps
    ''' the values cmdSubmit_Click sends to the submit page in ViewState, then binds the grid.
    ''' </summary>
    Public Sub fp_FillPurchaseOrder()
        fp_ClearPurchaseOrder()
        Dim rsCust As IDataReader = Nothing
        Dim lsSQL As String = String.Empty
        Dim lsClientName As String = String.Empty
        Dim lsCont As String = String.Empty
        Dim lsProj As String = String.Empty
        Dim ldtPODate As Date
        Try

            ' The Jet GUID literal is built first, and SQL Server replaces it with a quoted braced
            ' string.
            lsSQL = "SELECT * FROM PurchaseOrder WHERE POID = {guid {" & Session("POIDFromAjxListPORecieveItems").ToString().Trim() & "}};"

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSQL = "SELECT * FROM PurchaseOrder WHERE POID = '{" & Session("POIDFromAjxListPORecieveItems").ToString().Trim() & "}';"
            End If

            ' The reader is closed both after the header is filled and again in Finally.
            rsCust = gf_ExecuteReader(lsSQL, Session("cnGlobal"))

            'Check if record exists
            If rsCust.Read Then
                TxtAjxVendor.Text = CStr(rsCust.Item("VendorID"))
                TxtAjxVendor.ReadOnly = True
                ' ShipToType is used directly as the combo index, so 0 client, 1 client contact, 2
                ' project and 3 custom must match fp_fillCombos' rows.
                cmbShipTo.SelectedIndex = CInt(rsCust.Item("ShipToType"))
                cmbShipTo.Enabled = False
                txtShipAddress.Text = CStr(rsCust.Item("ShipToAddress"))
                ' The ship-to ID and its caption come from the column matching the type; a custom
                ' address (3) has neither.
                If rsCust.Item("ShipToType") = 0 Then
                    txtShipToAjx.Text = rsCust.Item("ClientID") & ""
                    lblShipTo.Text = Session("Client_CustomLabel") & " ID:"
                ElseIf rsCust.Item("ShipToType") = 1 Then
                    txtShipToAjx.Text = rsCust.Item("CliConID") & ""
                    lblShipTo.Text = Session("ClientCon_CustomLabel") & ":"
                ElseIf rsCust.Item("ShipToType") = 2 Then
                    txtShipToAjx.Text = rsCust.Item("ProjectID") & ""
                    lblShipTo.Text = Session("gs_Project_CusLabels_0") & " ID:"
                ElseIf rsCust.Item("ShipToType") = 3 Then
                    txtShipToAjx.Text = ""
                    lblShipTo.Text = ""

                End If

                ' The approver is shown only for ApprovalStatus 2, the status fp_BindSubmitImages
                ' labels Approved.
                If rsCust.Item("ApprovalStatus") & "" = "2" Then
                    txtApprovedBy.Text = rsCust.Item("ApprovedBy") & ""
                Else
                    txtApprovedBy.Text = ""
                End If
                Session("ls_PODateRI") = rsCust.Item("PODATE")

                ' ViewState keeps these for cmdSubmit_Click, which passes them URL-encoded to the
                ' submit page.
                Me.ViewState("POID_RI") = Session("POIDFromAjxListPORecieveItems")
                Me.ViewState("ApprovalStatus_RI") = rsCust.Item("ApprovalStatus") & ""
                Me.ViewState("ApprovedBy_RI") = rsCust.Item("ApprovedBy")

                Me.ViewState("ShipToAdres_ProjCliOrCliCon_RI") = txtShipToAjx.Text

                ' The status image follows the stored ApprovalStatus text.
                fp_BindSubmitImages(Me.ViewState("ApprovalStatus_RI"))


            End If
            gp_CloseReader(rsCust)
            'Change Session Variable to EDIT to tell Treeview Code
            Session("POMODERI") = "EDIT"
            Session("PODETAILMODERCVITEMS") = "NEW"
            fp_BindGrid(Session("POIDFromAjxListPORecieveItems"), Me.GridPODetail.CurrentPageIndex)
        Catch Exp As Exception
            gp_ExceptionHandler(Exp, False, "")
        Finally
            gp_CloseReader(rsCust)
            lsSQL = Nothing
            lsClientName = Nothing
            lsCont = Nothing
            lsProj = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Binds the approval status image
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_BindSubmitImages(ByVal pApprovalStatus As String)

        ' Status 1 to 4 picks the image named after the status under Theme/CustomImages, with
        ' tooltips Submitted, Approved, Forwarded and Rejected; any other value, including empty,
        ' hides the image.
        Dim psAppstatus As String = pApprovalStatus & ""


        Select Case psAppstatus

            Case "1"
                imgSubmit.ImageUrl = "~/Theme/CustomImages/" & pApprovalStatus & ".png"
                imgSubmit.Visible = True
                imgSubmit.ToolTip = "Submitted"

            Case "2"
                imgSubmit.ImageUrl = "~/Theme/CustomImages/" & pApprovalStatus & ".png"
                imgSubmit.Visible = True
                imgSubmit.ToolTip = "Approved"

            Case "3"
                imgSubmit.ImageUrl = "~/Theme/CustomImages/" & pApprovalStatus & ".png"
                imgSubmit.Visible = True
                imgSubmit.ToolTip = "Forwarded"

            Case "4"
                imgSubmit.ImageUrl = "~/Theme/CustomImages/" & pApprovalStatus & ".png"
                imgSubmit.Visible = True
                imgSubmit.ToolTip = "Rejected"
            Case Else

                imgSubmit.Visible = False


        End Select


    End Sub

    ''' <summary>
    ''' Attributes are added on every request so the number box keeps its client lookup: keystrokes
    ''' search the session list named here, blur hides the match list, and browser autocomplete is
    ''' turned off.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        TxtBxAjxListPON.Attributes.Add("onkeyup", "javascript:GetItemsExistingPO(this,event,'POIDRecieveItemsTableAjax',true)")
        TxtBxAjxListPON.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtBxAjxListPON')")
        TxtBxAjxListPON.Attributes.Add("autocomplete", "off")
    End Sub

    ''' <summary>
    ''' Sets up each row's units box for the mode in use: the edit row is focused and checked on
    ''' blur; with CheckBox1 off the other rows show 0; with it on every row takes input, the first
    ''' is focused and typing ticks the row's apply box; rows that are not edit rows then get units,
    ''' on-hand and rate formatted.
    ''' </summary>
    Protected Sub GridPODetail_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridPODetail.ItemDataBound
        If e.Item.ItemType = ListItemType.EditItem Then
            If IsNothing(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)) = False Then
                CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Focus()
            End If
            Dim ctx As TextBox
            ctx = CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)
            ' OnReceivedUnits_Changed runs on the client when the edit row's units box loses
            ' focus.
            ctx.Attributes.Add("onblur", "javascript:OnReceivedUnits_Changed(this)")
        ElseIf CheckBox1.Checked = False And Not e.Item.ItemType = ListItemType.EditItem Then
            If IsNothing(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)) = False Then
                CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text = 0
            End If
        ElseIf CheckBox1.Checked = True And Not e.Item.ItemType = ListItemType.EditItem Then
            If Not IsNothing(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)) Then
                If e.Item.ItemIndex = 0 Then
                    CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Focus()
                End If
                Dim ctx As TextBox
                Dim ctxClientId As String
                ctx = CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)
                ctx.Attributes.Add("onblur", "javascript:OnReceivedUnits_Changed(this)")
                ctxClientId = CType(e.Item.FindControl("ChckApply"), CheckBox).ClientID
                ' Typing in a units box ticks that row's ChckApply, which fp_Save requires before
                ' it records the row.
                ctx.Attributes.Add("onkeyup", "javascript:document.getElementById('" + ctxClientId + "').checked=true;")
                ' The memo link's postback goes ahead only when ShowMemoOnClickPO returns true.
                CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return ShowMemoOnClickPO(this)")
            End If
        End If

        If Not e.Item.ItemType = ListItemType.EditItem Then
            If Not IsNothing(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)) Then
                If Not CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text = "" Then
                    ' Units and on-hand use gs_DecimalPlacesForUnits and the rate uses
                    ' gs_DecimalPlacesForRates, e.g. 2.5 with two places shows as 2.50.
                    CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text = FormatNumber(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text, gs_DecimalPlacesForUnits, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                End If
                If Not CType(e.Item.FindControl("OnHand"), Label).Text = "" Then
                    CType(e.Item.FindControl("OnHand"), Label).Text = FormatNumber(CType(e.Item.FindControl("OnHand"), Label).Text, gs_DecimalPlacesForUnits, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                End If
                If Not CType(e.Item.FindControl("Rate"), Label).Text = "" Then
                    CType(e.Item.FindControl("Rate"), Label).Text = FormatCurrency(CType(e.Item.FindControl("Rate"), Label).Text, gs_DecimalPlacesForRates, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the receive date as text: txtVBDate converted with the current culture when not
    ''' empty, else today; the helper's string is converted back into the Date variable, so the
    ''' returned text is that Date's own string, and callers apply CDate again; unparsable text
    ''' throws to the caller.
    ''' </summary>
    Function ff_ReceiveDate() As String

        Dim mdate As Date = Date.Now.Date
        If Me.txtVBDate.Text <> "" Then
            mdate = Me.txtVBDate.Text
        End If
        mdate = gf_ConvertDateToString(mdate.Day.ToString, mdate.Month.ToString, mdate.Year.ToString())
        Return mdate
    End Function
    ''' <summary>
    ''' Records one received line from the row in edit mode, building the bill first when the
    ''' create-bill box is checked; errors are dropped silently, and Finally always clears
    ''' VendorGuid.
    ''' </summary>
    Protected Sub GridPODetail_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridPODetail.UpdateCommand
        Dim dutPODRDet As DataTable = New DataTable
        Try

            ' An empty units box ends the update with nothing written.
            If Trim(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text) = "" Then Return

            ' fp_GenerateBills must come first: it sets VendorGuid and creates the EL and TE
            ' tables the row builders below add to.
            If ChkBxCreateVndrBill.Checked Then fp_GenerateBills()

            Dim POReceiveID As Guid
            ' WHERE 1=2 returns no rows, only the table's schema, so the command builder can
            ' generate the insert for the new receipt row.
            Dim lsReceivedOrderSql As String = "SELECT * FROM PurchaseOrderReceived WHERE 1=2;"
            Dim ldaPurchaseOrderReceived As New OleDbDataAdapter(lsReceivedOrderSql, CType(Session("cnGlobal"), OleDbConnection))
            Dim cbCreateReceived As OleDbCommandBuilder = New OleDbCommandBuilder(ldaPurchaseOrderReceived)
            ldaPurchaseOrderReceived.Fill(dutPODRDet)

            Dim drCurRow As DataRow = dutPODRDet.NewRow
            POReceiveID = Guid.NewGuid
            drCurRow.Item("POReceiveID") = POReceiveID
            ' PODetailID comes from the row's label and links the receipt to its order line;
            ' DateReceived uses the same date as the bill.
            drCurRow.Item("PODetailID") = CType(e.Item.FindControl("PODetailID"), Label).Text
            drCurRow.Item("UnitsReceived") = CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text
            drCurRow.Item("DateReceived") = CDate(ff_ReceiveDate())
            drCurRow.Item("LastUpdated") = Date.UtcNow

            ' A checked ChckBxSrvcExp makes the line a service time entry; otherwise it becomes an
            ' expense.
            If ChkBxCreateVndrBill.Checked Then
                drCurRow.Item("VendorBillID") = VendorGuid
                If CType(e.Item.FindControl("ChckBxSrvcExp"), CheckBox).Checked Then
                    'Service
                    fp_AddNew2TE(e.Item)
                Else
                    'Expense
                    fp_AddNew2EL(e.Item)
                End If
            End If

            ' The bill row is written before the ExpenseLog and TimeEntry rows that carry its
            ' VendorBillID, then the bill is posted to the AP tables by its GUID and the advanced
            ' bill number pattern is saved.
            If ChkBxCreateVndrBill.Checked Then
                daVendorBill.Update(dsVendorBill.Tables("VendorBill"))
                daExpenseLog.Update(dsVendorBill.Tables("EL"))
                daTimeEntry.Update(dsVendorBill.Tables("TE"))
                mdlAP.gp_InsertVBIntoAPTables(VendorGuid.ToString(), mdlAP.PayeeType.VENDOR)
                If Me.ViewState("LastVenBillNoCreatedThroRI") & "" <> "" Then
                    gf_WriteSettings(Session("cnGlobal"), "VB_LASTVBNUM", Me.ViewState("LastVenBillNoCreatedThroRI"), False, "")
                End If
            End If

            ' The receipt row is added and written after the bill work, so a failure while writing
            ' the bill skips the receipt.
            dutPODRDet.Rows.Add(drCurRow)
            ldaPurchaseOrderReceived.Update(dutPODRDet)

            Me.GridPODetail.EditItemIndex = -1
            fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text, TxtBxAjxListPON.Text).ToString().Replace("'", "''") & "'", Session("cnGlobal")), Me.GridPODetail.CurrentPageIndex)
            fp_FillPOAjaxDD()
            ' An empty grid after rebinding means nothing on this order is still owed, so the
            ' number box and header are cleared.
            If GridPODetail.Items.Count = 0 Then
                TxtBxAjxListPON.Text = ""
                fp_ClearControls()
            End If
        Catch ex As Exception

        Finally
            VendorGuid = New Guid
        End Try


    End Sub

    ''' <summary>
    ''' Prepares one bill for the whole save: fills the empty VendorBill schema into dsVendorBill,
    ''' makes a new VendorGuid, prepares the EL and TE tables and adds the bill row; VendorGuid must
    ''' be set before fp_AddinVendorBillTable, which stores it as the bill's key.
    ''' </summary>
    Private Sub fp_GenerateBills()
        Dim sSql = "SELECT VendorBill.* FROM VendorBill where 1=2"
        Try
            'fill dataset
            daVendorBill = New OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
            daVendorBill.Fill(dsVendorBill, "VendorBill")
            Dim cbCreateReceived As OleDbCommandBuilder = New OleDbCommandBuilder(daVendorBill)

            'create new GUID 
            VendorGuid = System.Guid.NewGuid()

            fp_GetEL()
            fp_GetTE()
            fp_AddinVendorBillTable()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills an empty ExpenseLog table named EL with only the listed columns; fp_AddNew2EL can set
    ''' only these, so a new field has to be added to this list as well.
    ''' </summary>
    Private Sub fp_GetEL()
        Try
            Dim sSql As String
            sSql = "SELECT ELID, ProjectID, EmployeeID, ExpID, "
            sSql = sSql & " ELDescription, ELCost, ELBillable, ELChgAmt, ELDate, "
            sSql = sSql & " ELUnits, isSub, ApprovalStatus, ApprovedBy, VendorBillID, "
            sSql = sSql & " Reimbursable,"
            sSql = sSql & " ELMarkup, "
            sSql = sSql & " Other1, Other2, Other3,"
            sSql = sSql & " ELXtra ,"
            sSql = sSql & " ExpType, ELPosted,ELMemo,ELMemoFlag, ELBilled, LastUpdated,CreatedOn,ELTax1, ELTax2, ELTax3,ShowMemoOnInvoice,ShowMemoOnJournal,"
            sSql = sSql & "PurchaseTaxRate,Classification,IncomeAccountID,ExpenseAccountID, ClassID"
            sSql = sSql & ",CurrencyMultiplier,CurrencyID,ELCostForeign "
            sSql = sSql & " FROM ExpenseLog WHERE 1=2;"

            'fill dataset
            daExpenseLog = New OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
            daExpenseLog.Fill(dsVendorBill, "EL")
            Dim cbCreateReceived As OleDbCommandBuilder = New OleDbCommandBuilder(daExpenseLog)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills an empty TimeEntry table named TE with only the listed columns; fp_AddNew2TE can set
    ''' only these, so a new field has to be added to this list as well.
    ''' </summary>
    Private Sub fp_GetTE()
        Try
            Dim sSql As String
            sSql = "SELECT TimeEntry.TEID, TimeEntry.EmployeeID, TimeEntry.ProjectID, TimeEntry.ProjectName, "
            sSql = sSql & " TimeEntry.ActivityID,TimeEntry.TETax1,TimeEntry.TETax2,TimeEntry.TETax3, TimeEntry.TEHours, TimeEntry.TEDescription, TimeEntry.TEDate, "
            sSql = sSql & " TimeEntry.TEBill, TimeEntry.TEBillRate, TimeEntry.TECostRate, TimeEntry.aHours, "
            sSql = sSql & " TimeEntry.Other1, TimeEntry.Other2, TimeEntry.Other3,"
            sSql = sSql & " TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus, TimeEntry.VendorBillID, TimeEntry.isSub, "
            sSql = sSql & " TimeEntry.TEPosted,TimeEntry.TEMemo, TimeEntry.TEMemoExists, TimeEntry.TEBillStatus, "
            sSql = sSql & " TimeEntry.LastUpdated,TimeEntry.TEXtraWork,CreatedOn,TimeEntry.TETaxFlag, ShowMemoOnInvoice, ShowMemoOnJournal,Classification,IncomeAccountID,ExpenseAccountID, ClassID FROM TimeEntry WHERE 1=2;"

            'fill dataset
            daTimeEntry = New OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
            daTimeEntry.Fill(dsVendorBill, "TE")
            Dim cbCreateReceived As OleDbCommandBuilder = New OleDbCommandBuilder(daTimeEntry)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_AddinVendorBillTable()
        'add one record in vendorbill table

        Try
            ' Adds the single VendorBill row keyed by VendorGuid, with the number from
            ' ff_getVBNum, the receive date as bill date, the header's vendor, an optional memo
            ' and reference, a due date and an AP account.
            Dim dtRow As DataRow = dsVendorBill.Tables("VendorBill").NewRow

            dtRow("VendorBillID") = VendorGuid
            ' ff_getVBNum also puts the advanced number pattern in ViewState, which the caller
            ' writes back to the settings after the save.
            dtRow("BillNumber") = ff_getVBNum()
            dtRow("BillDate") = CDate(ff_ReceiveDate())
            dtRow("VendorID") = TxtAjxVendor.Text
            dtRow("IsSystem") = 0
            If txtMemo.Text <> "" Then
                dtRow("BillMemo") = txtMemo.Text
            End If

            If txtReferenceNumber.Text.Trim() <> String.Empty Then
                dtRow("BillRef") = txtReferenceNumber.Text.Trim()
            End If

            Dim graceDays As Integer
            Dim sTermID As String = ""
            ' A TermID on the query string sets the term and its grace days, with 0 read as 30;
            ' without one the bill is due 30 days after the receive date, e.g. 15 grace days on a
            ' bill received on the 1st give the 16th.
            If (Not Request.QueryString("TermID") Is Nothing) AndAlso (Request.QueryString("TermID").ToString().Trim() <> String.Empty) Then
                graceDays = gf_GetGraceDays(Request.QueryString("TermID").Trim())
                If graceDays = 0 Then
                    graceDays = 30
                End If
                dtRow("BillDueDate") = DateAdd(DateInterval.Day, graceDays, CDate(ff_ReceiveDate()))
                dtRow("TermID") = Request.QueryString("TermID")
            Else
                dtRow("BillDueDate") = DateAdd(DateInterval.Day, 30, CDate(ff_ReceiveDate()))
            End If

            'Phase 3.8- APID-2-set APAccountID of VendorBill 

            Dim sAPAccountID As String = gf_GetAccountsPayableAssociatedWithVendor(TxtAjxVendor.Text)

            ' An empty AP account from the vendor lookup is stored as NULL rather than as empty
            ' text.
            If sAPAccountID <> String.Empty Then
                dtRow("APAccountID") = sAPAccountID
            Else
                dtRow("APAccountID") = DBNull.Value
            End If

            'Phase 3.8- APID-2-end
            dtRow("LastUpdated") = Date.UtcNow
            dtRow("CreatedOn") = Date.UtcNow

            dsVendorBill.Tables("VendorBill").Rows.Add(dtRow)

        Catch ex As Exception

        End Try

    End Sub

    Private Function ff_getPONum() As String

        Dim Sql As String
        Dim result


        OldPNum = gf_GetSettings(Session("cnGlobal"), "LASTPONUM", " ", False, "")
        If OldPNum Is String.Empty Then
            OldPNum = 1000
            gf_WriteSettings(Session("cnGlobal"), "LASTPONUM", OldPNum, False, "")
            OldPNum = OldPNum + 1
        Else
            OldPNum = CInt(OldPNum) + 1
        End If
        Do
            Sql = "Select Count(*) from PurchaseOrder where PONumber='" & OldPNum.ToString() & "'"
            result = gf_ExecuteQueryScalar(Sql, Session("cnGlobal"))
            If result.ToString() = "" Or result.ToString() = "0" Then
                Exit Do
            Else : OldPNum = CInt(OldPNum) + 1
            End If
        Loop
        Return OldPNum
    End Function


    ''' <summary>
    ''' Produces the next unused bill number from the VB_LASTVBNUM pattern, where braces mark the
    ''' counter, e.g. INV{0042}-A; it returns the number without braces, passes the braced pattern
    ''' back through ls_VBInvNumFull and keeps it in ViewState.
    ''' </summary>
    Function ff_getVBNum(Optional ByRef ls_VBInvNumFull As String = "", Optional ByVal ReducebyOne As Boolean = False) As String
        Dim ls_VBInvNumCurrent As String
        Dim ls_VBInvNumPref, ls_VBInvNumSuff As String
        Dim VBInvnum As String
        Dim lintFirstOpenBracket, lintFirstCloseBracket As Integer
        Dim lintLenOfCurlyBrackets, lintNextVB As Integer
        Dim lbln_VB_InvNum_Exists As Boolean
        Dim ls_Last_VB_InvNum_Created As String 'BLD-337 3.8.9.4

        ' The default pattern is {1000}; a stored value without a closing brace past its first
        ' character goes through ff_AddCurlyBrackets, e.g. INV42 becomes INV{42}.
        ls_VBInvNumCurrent = gf_GetSettings(Session("cnGlobal"), "VB_LASTVBNUM", "{1000}", False, "")
        If ls_VBInvNumCurrent.IndexOf("}") <= 0 Then   'add if this tag is not set
            ls_VBInvNumCurrent = ff_AddCurlyBrackets(ls_VBInvNumCurrent, False)
        End If

        Do
            ' Each pass splits the current pattern into prefix, counter and suffix and steps the
            ' counter by one, downward when ReducebyOne is set.
            lintFirstOpenBracket = -1 : lintFirstCloseBracket = -1 : lintLenOfCurlyBrackets = 0
            lintFirstOpenBracket = ls_VBInvNumCurrent.IndexOf("{")
            If lintFirstOpenBracket >= 0 Then
                lintFirstCloseBracket = ls_VBInvNumCurrent.IndexOf("}", lintFirstOpenBracket)
                If lintFirstCloseBracket > 0 And lintFirstCloseBracket > lintFirstOpenBracket Then
                    ls_VBInvNumPref = ls_VBInvNumCurrent.Substring(0, lintFirstOpenBracket)
                    VBInvnum = ls_VBInvNumCurrent.Substring(lintFirstOpenBracket + 1, lintFirstCloseBracket - lintFirstOpenBracket - 1)
                    ls_VBInvNumSuff = ls_VBInvNumCurrent.Substring(lintFirstCloseBracket + 1)
                    lintLenOfCurlyBrackets = VBInvnum.Length
                    If ReducebyOne Then
                        lintNextVB = CInt(VBInvnum) - 1
                    Else
                        lintNextVB = CInt(VBInvnum) + 1
                    End If
                    Dim lsTi As String = CStr(lintNextVB)

                    ' The counter keeps its width with leading zeros, e.g. {0042} gives {0043};
                    ' when it outgrows the width, as 999 to 1000, it simply gets longer.
                    If lsTi.Length < lintLenOfCurlyBrackets Then
                        lsTi = Space(lintLenOfCurlyBrackets - lsTi.Length) & lsTi
                        lsTi = lsTi.Replace(" ", "0")
                    End If

                    ls_VBInvNumCurrent = ls_VBInvNumPref & "{" & lsTi & "}" & ls_VBInvNumSuff
                    ls_Last_VB_InvNum_Created = ls_VBInvNumPref & CStr(lsTi) & ls_VBInvNumSuff

                    ls_VBInvNumSuff = String.Empty
                    ' ls_VBInvNumSuff is reused to hold how many bills already use the candidate;
                    ' an empty or 0 count ends the loop, otherwise the next number is tried from
                    ' the new pattern.
                    ls_VBInvNumSuff = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM VendorBill WHERE BillNumber='" & ls_Last_VB_InvNum_Created.ToString() & "';", Session("CnGlobal"))

                    If ls_VBInvNumSuff = "" Then
                        lbln_VB_InvNum_Exists = False
                    ElseIf ls_VBInvNumSuff = "0" Then
                        lbln_VB_InvNum_Exists = False
                    Else
                        'this number being used, find next one
                        lbln_VB_InvNum_Exists = True
                    End If

                End If       'if close bracket after open bracket
            End If       'if open bracket then
        Loop Until Not lbln_VB_InvNum_Exists
        ls_VBInvNumFull = ls_VBInvNumCurrent

        ' Kept in ViewState so fp_Save and the update command can write it to VB_LASTVBNUM once
        ' the bill has been stored.
        Me.ViewState("LastVenBillNoCreatedThroRI") = ls_VBInvNumCurrent

        Return ls_Last_VB_InvNum_Created

    End Function
    ''' <summary>
    ''' Wraps the numeric part of a bill number in braces for ff_getVBNum: empty gives {1000};
    ''' digits only give {n} with leading zeros lost through Val, e.g. 0042 gives {42}; a leading
    ''' number keeps the rest as suffix, e.g. 1005AB gives {1005}AB; a text prefix keeps the number
    ''' after it, e.g. INV42 gives INV{42}.
    ''' </summary>
    Friend Function ff_AddCurlyBrackets(ByVal pLastInvNum As String, Optional ByVal lbUpdate As Boolean = True)
        Dim lintFirstNumericLoc As Short
        Dim lintFirstNonNumericLoc As Short
        Dim lsPostfix As String
        Dim lsPrefix As String
        Dim lsTemp As String
        Dim lintloop As Short
        Dim lintLoc As Short
        Dim dRow As DataRow
        Dim sSql As String
        Try
            If Trim(pLastInvNum) = "" Then
                ff_AddCurlyBrackets = "{1000}"
                Exit Function
            End If
            lsTemp = Trim(pLastInvNum)

            ' 9999 marks "not found"; InStr positions are 1-based, so the first character is
            ' position 1.
            lintFirstNumericLoc = 9999
            'check for numeric
            For lintloop = 0 To 9
                lintLoc = InStr(1, lsTemp, CStr(lintloop), CompareMethod.Binary)
                If lintLoc < lintFirstNumericLoc And lintLoc <> 0 Then
                    lintFirstNumericLoc = lintLoc
                End If
            Next
            'check for punctuation
            lintFirstNonNumericLoc = 9999
            ' Non-digit positions are found by scanning the ranges ! to /, A to Z and a to ~;
            ' characters between those ranges, such as : or _, are not looked for.
            For lintloop = Asc("!") To Asc("/")
                lintLoc = InStr(1, lsTemp, Chr(lintloop), CompareMethod.Binary)
                If lintLoc < lintFirstNonNumericLoc And lintLoc <> 0 Then
                    lintFirstNonNumericLoc = lintLoc
                End If
            Next
            'check for capital letters
            For lintloop = Asc("A") To Asc("Z")
                lintLoc = InStr(1, lsTemp, Chr(lintloop), CompareMethod.Binary)
                If lintLoc < lintFirstNonNumericLoc And lintLoc <> 0 Then
                    lintFirstNonNumericLoc = lintLoc
                End If
            Next
            'check for small letters
            For lintloop = Asc("a") To Asc("~")
                lintLoc = InStr(1, lsTemp, Chr(lintloop), CompareMethod.Binary)
                If lintLoc < lintFirstNonNumericLoc And lintLoc <> 0 Then
                    lintFirstNonNumericLoc = lintLoc
                End If
            Next
            If lintFirstNonNumericLoc = 9999 Then
                pLastInvNum = "{" & CStr(Val(pLastInvNum)) & "}"
            Else
                Select Case lintFirstNumericLoc
                    Case Is = 1     'number comes first, the rest is the suffix
                        lsPostfix = Right(lsTemp, Len(Trim(pLastInvNum)) - lintFirstNonNumericLoc + 1)
                        lsPrefix = Left(lsTemp, lintFirstNonNumericLoc - 1)
                        lsPrefix = CStr(Val(lsPrefix))
                        pLastInvNum = "{" & lsPrefix & "}" & lsPostfix
                    Case Else    'prefix comes first, the number follows
                        ' With no digit at all a 0 is appended, e.g. INV becomes INV0 and then
                        ' INV{0}.
                        If lintFirstNumericLoc = 9999 Then
                            lsTemp = lsTemp & "0"   'if no numeric letter found then make it so
                            pLastInvNum = lsTemp
                            lintFirstNumericLoc = Len(lsTemp)
                        End If
                        lsPrefix = Left(lsTemp, lintFirstNumericLoc - 1)
                        lsPostfix = Right(lsTemp, Len(Trim(pLastInvNum)) - lintFirstNumericLoc + 1)
                        ' Val reads only the leading digits of the remainder, so any trailing
                        ' suffix is dropped, e.g. INV42A gives INV{42}.
                        lsPostfix = CStr(Val(lsPostfix))
                        pLastInvNum = lsPrefix & "{" & lsPostfix & "}"
                End Select
            End If
            'reduce the full number to that original size
            pLastInvNum = Trim(pLastInvNum)
            ff_AddCurlyBrackets = pLastInvNum
            sSql = String.Empty
        Catch Exp As Exception
        Finally
            dRow = Nothing
        End Try
    End Function

    Private Function fp_getBillableStatus(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Dim billable As String
        Dim result As String
        Try
            Dim sSql As String = ""
            sSql = "Select " & returnField & " from " & tbl & " where " & pID & "='" & value & "'"

            result = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

            Return result

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Turns a received service line into a TimeEntry row on the bill: the vendor ID is used as
    ''' EmployeeID, the item as activity, the received units as hours and the line's rate as cost
    ''' rate, followed by bill rate, taxes, billable flag, approval, memo, classification and
    ''' accounts; errors are rethrown, so in fp_Save they end the save before anything is written.
    ''' </summary>
    Private Sub fp_AddNew2TE(ByVal gRow As DataGridItem, Optional ByVal sID As String = "")
        Dim drCurRow As DataRow
        Dim dBillRate As Double
        Dim dCostRate As Double
        Dim dTax1 As Decimal
        Dim dTax2 As Decimal
        Dim dTax3 As Decimal

        Try
            drCurRow = dsVendorBill.Tables("TE").NewRow

            ' Each entry gets its own new TEID, while VendorGuid links it to the bill.
            drCurRow("TEID") = System.Guid.NewGuid()
            drCurRow("EmployeeID") = Me.TxtAjxVendor.Text
            drCurRow("ActivityID") = CType(gRow.FindControl("ItemID"), Label).Text
            drCurRow("TEDescription") = CType(gRow.FindControl("Description"), Label).Text

            Dim bFound As Boolean = False
            Dim sCustomClassification As String = String.Empty
            Dim the_ClassID As String = ""

            Dim sEmployeeID As String = drCurRow("EmployeeID") & ""
            Dim sActivityID As String = gf_CleanString(drCurRow("ActivityID") & "")
            Dim sProjectID As String = CType(gRow.FindControl("ProjectID"), Label).Text

            ' dBillRate and the three tax values are read after this call, so it is expected to
            ' fill them for this vendor, activity and project.
            mdlTimeExpense.gp_GetCorrectTimeRates(sEmployeeID, sActivityID, sProjectID, False, dBillRate, dCostRate, the_ClassID, "", "", "", 0, dTax1, dTax2, dTax3)

            drCurRow("TEBillRate") = dBillRate
            drCurRow("TECostRate") = gf_ConvertUSNumToGlobalDecimal(gf_ConvertNumToUSDecimal(CType(gRow.FindControl("Rate"), Label).Text.Trim()))


            ' A tax-exempt project zeroes all three taxes; otherwise the rates from the call are
            ' used with -9999 stored as 0, and when the first one is -9999 all three are read from
            ' the activity instead.
            If ff_IsProjectTaxExempted(CType(gRow.FindControl("ProjectID"), Label).Text) Then
                drCurRow("TETax1") = 0
                drCurRow("TETax2") = 0
                drCurRow("TETax3") = 0

            Else
                If dTax1 <> -9999 Then
                    drCurRow("TETax1") = If(dTax1 = -9999, 0D, dTax1)
                    drCurRow("TETax2") = If(dTax2 = -9999, 0D, dTax2)
                    drCurRow("TETax3") = If(dTax3 = -9999, 0D, dTax3)
                Else
                    drCurRow("TETax1") = fp_getELMarkup("Tax1_Rate", "Activity", "ActivityID", drCurRow("ActivityID"))
                    drCurRow("TETax2") = fp_getELMarkup("Tax2_Rate", "Activity", "ActivityID", drCurRow("ActivityID"))
                    drCurRow("TETax3") = fp_getELMarkup("Tax3_Rate", "Activity", "ActivityID", drCurRow("ActivityID"))
                End If
            End If

            ' The status comes back as text ("-1", "0", "False"), which a yes/no column does not take
            ' as text (the line was dropped): CBool reads it.
            drCurRow("TEBill") = CBool(fp_getBillableStatus2(CType(gRow.FindControl("ItemID"), Label).Text, "Activity", CType(gRow.FindControl("ProjectID"), Label).Text))

            drCurRow("CreatedOn") = Now()
            drCurRow("Other1") = fp_getELMarkup("Other1", "Activity", "ActivityID", drCurRow("ActivityID"))
            drCurRow("Other2") = fp_getELMarkup("Other2", "Activity", "ActivityID", drCurRow("ActivityID"))
            drCurRow("Other3") = fp_getELMarkup("Other3", "Activity", "ActivityID", drCurRow("ActivityID"))
            drCurRow("TEDate") = CDate(ff_ReceiveDate())
            drCurRow("aHours") = CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text
            drCurRow("TEHours") = CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text
            ' isSub is -1, the same value the Employee lookups below filter on for the vendor.
            drCurRow("isSub") = -1
            '
            drCurRow("VendorBillID") = VendorGuid
            drCurRow("ProjectID") = CType(gRow.FindControl("ProjectID"), Label).Text
            ' ProjectName is copied from the Project row as it stands at save time.
            drCurRow("ProjectName") = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "';", Session("cnGlobal"))
            drCurRow("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())
            drCurRow("TEXtraWork") = 0

            ' The entry is approved automatically when the vendor's AutoApproveTime is set and not
            ' 0, or the project's AutoApproveTE is nonzero: it then gets status 2, the current
            ' user as approver and posted -1; otherwise the project's EmployeeID becomes the
            ' approver and it stays unposted.
            Dim strAutoApprovedActivate As String = gf_ExecuteQueryScalar("select AutoApproveTime from employee WHERE employeeID='" & Me.TxtAjxVendor.Text.Replace("'", "''") & "' and Employee.IsSub=-1 AND Employee.Status='Active';", Session("cnGlobal"))
            Dim intAutoTEProject As Integer = gf_ExecuteQueryScalar("SELECT AutoApproveTE FROM Project WHERE ProjectID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "';", Session("cnGlobal"))
            Dim blnApproved As Boolean = False
            drCurRow("TEBillStatus") = "N"
            If strAutoApprovedActivate <> "0" AndAlso strAutoApprovedActivate <> "" Then
                blnApproved = True
            ElseIf intAutoTEProject <> "0" Then
                blnApproved = True
            Else
                blnApproved = False
            End If
            If blnApproved = True Then
                drCurRow("ApprovalStatus") = 2
                drCurRow("ApprovedBy") = Session("gs_UserID")
                drCurRow("TEPosted") = -1
            Else
                drCurRow("ApprovedBy") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "';", Session("cnGlobal"))
                drCurRow("TEPosted") = 0
            End If

            ' The defaults given are -1 for invoices and 0 for the journal; a true setting stores
            ' -1 in the row, otherwise 0.
            If (gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")) Then
                drCurRow("ShowMemoOnInvoice") = -1
            Else
                drCurRow("ShowMemoOnInvoice") = 0
            End If

            If (gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")) Then
                drCurRow("ShowMemoOnJournal") = -1
            Else
                drCurRow("ShowMemoOnJournal") = 0
            End If

            ' A non-empty memo is stored trimmed with TEMemoExists -1; with no memo the flag is 0.
            If CType(gRow.FindControl("TextMemo"), TextBox).Text <> "" Then
                drCurRow("TEMemo") = CType(gRow.FindControl("TextMemo"), TextBox).Text.Trim()
                drCurRow("TEMemoExists") = -1
            Else
                drCurRow("TEMemoExists") = 0
            End If
            'Classification 4.5
            If sCustomClassification = "" Then


                ' sCustomClassification is never assigned in this method, so the classification
                ' comes from gf_GetClassification for the project and vendor.
                drCurRow("Classification") = gf_GetClassification("", drCurRow("ProjectID") & "", drCurRow("EmployeeID"))
            Else
                drCurRow("Classification") = sCustomClassification
            End If


            Dim strIncomeAccID As String = ""
            Dim strExpAccID As String = ""
            Dim strClassID As String
            Dim lookUpTable As DataTable
            ' Income account, expense account and class come from the project when not NULL, else
            ' from the activity; fp_getELMarkup returns "0" for an empty value, and "0" is not
            ' stored.
            lookUpTable = gf_GetDataTable2(Session("cnGlobal"), "SELECT IncomeAccountID,ExpenseAccountID,ClassID FROM PROJECT WHERE ProjectID = '" & drCurRow("ProjectID".ToString()) & "';", True)
            If lookUpTable IsNot Nothing Then
                If lookUpTable.Rows.Count > 0 Then
                    If Not IsDBNull(lookUpTable(0)("IncomeAccountID")) Then
                        drCurRow("IncomeAccountID") = lookUpTable(0)("IncomeAccountID")
                    Else
                        strIncomeAccID = fp_getELMarkup("IncomeAccountID", "Activity", "ActivityID", drCurRow("ActivityID"))
                        If strIncomeAccID <> "0" Then
                            drCurRow("IncomeAccountID") = strIncomeAccID
                        End If
                    End If
                    If Not IsDBNull(lookUpTable(0)("ExpenseAccountID")) Then
                        drCurRow("ExpenseAccountID") = lookUpTable(0)("ExpenseAccountID")
                    Else
                        strExpAccID = fp_getELMarkup("ExpenseAccountID", "Activity", "ActivityID", drCurRow("ActivityID"))
                        If strExpAccID <> "0" Then
                            drCurRow("ExpenseAccountID") = strExpAccID
                        End If
                    End If
                    If Not IsDBNull(lookUpTable(0)("ClassID")) Then
                        drCurRow("ClassID") = lookUpTable(0)("ClassID")
                    Else
                        strClassID = fp_getELMarkup("ClassID", "Activity", "ActivityID", drCurRow("ActivityID"))
                        If strClassID <> "0" Then
                            drCurRow("ClassID") = strClassID
                        End If
                    End If
                    lookUpTable = Nothing
                End If
            End If
            'End Classification
            dsVendorBill.Tables("TE").Rows.Add(drCurRow)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Turns a received expense line into an ExpenseLog row on the bill: the vendor is the
    ''' EmployeeID, the item the expense, the line's rate the cost and the received units the
    ''' quantity, followed by currency, approval, rates, charge amount, memo flags, classification
    ''' and accounts; errors are rethrown to the caller.
    ''' </summary>
    Private Sub fp_AddNew2EL(ByVal gRow As DataGridItem, Optional ByVal sID As String = "")

        Dim drCurRow As DataRow

        Dim CostRate As Double
        Dim BillRate As Double
        Dim dMarkup As Double
        Dim dReimbursable As Integer
        Dim dTax1 As Double
        Dim dTax2 As Double
        Dim dTax3 As Double

        Dim dPurchaseTaxRate As Double
        Dim PurchaseTaxRate As Double
        Dim bIsTaxExtended As Boolean = False
        Dim sClassification As String = String.Empty
        Dim sCustomClassification As String = ""
        Try

            drCurRow = dsVendorBill.Tables("EL").NewRow
            drCurRow("ELID") = System.Guid.NewGuid
            drCurRow("EmployeeID") = Me.TxtAjxVendor.Text
            drCurRow("ExpID") = CType(gRow.FindControl("ItemID"), Label).Text
            drCurRow("ELDescription") = CType(gRow.FindControl("Description"), Label).Text

            drCurRow("ELCost") = gf_ConvertUSNumToGlobalDecimal(gf_ConvertNumToUSDecimal(CType(gRow.FindControl("Rate"), Label).Text))

            ' The status comes back as text ("-1", "0", "False"), which a yes/no column does not take
            ' as text (the line was dropped): CBool reads it.
            drCurRow("ELBillable") = CBool(fp_getBillableStatus2(CType(gRow.FindControl("ItemID"), Label).Text, "Expense", CType(gRow.FindControl("ProjectID"), Label).Text))

            drCurRow("ELDate") = CDate(ff_ReceiveDate())
            drCurRow("ELUnits") = CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text
            drCurRow("isSub") = -1
            drCurRow("VendorBillID") = VendorGuid
            ' An expense with no type stores "0".
            drCurRow("ExpType") = fp_getExpenseType(drCurRow("ExpID"))

            drCurRow("ProjectID") = CType(gRow.FindControl("ProjectID"), Label).Text

            drCurRow("LastUpdated") = Date.UtcNow

            Dim sCurrencyID As String = gf_ExecuteQueryScalar("SELECT CurrencyID From Employee Where EmployeeID='" & TxtAjxVendor.Text.Replace("'", "''") & "'", Session("CnGlobal")) & ""


            ' With no vendor currency the multiplier is 1; otherwise it is that currency's
            ' CurrentMultiplier, again 1 if none is stored, and ELCostForeign is ELCost times the
            ' multiplier, e.g. 80 × 1.25 = 100.
            If sCurrencyID = "" Then
                drCurRow("CurrencyMultiplier") = 1
            Else
                drCurRow("CurrencyID") = sCurrencyID


                Dim sSql As String = "SELECT CurrentMultiplier From CurrencyMultiplier Where "
                If Session("gs_DataProvider").ToUpper() = "JET" Then
                    sSql += "CurrencyID={guid {" & sCurrencyID & "}}"
                Else
                    sSql += "CurrencyID='{" & sCurrencyID & "}'"
                End If

                Dim CurrencyMultiplier As String = gf_ExecuteQueryScalar(sSql, Session("CnGlobal")) & ""
                If (CurrencyMultiplier.Trim = "") Then

                    CurrencyMultiplier = 1
                End If
                drCurRow("CurrencyMultiplier") = CDbl(CurrencyMultiplier)
            End If
            drCurRow("ELCostForeign") = drCurRow("CurrencyMultiplier") * drCurRow("ELCost")

            Dim strAutoApprovedActivate As String = gf_ExecuteQueryScalar("select AutoApproveExpense from employee WHERE employeeID='" & Me.TxtAjxVendor.Text.Replace("'", "''") & "' and Employee.IsSub=-1 AND Employee.Status='Active';", Session("cnGlobal"))

            Dim intAutoELProject As Integer = gf_ExecuteQueryScalar("SELECT AutoApproveEL FROM Project WHERE ProjectID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "';", Session("cnGlobal"))
            Dim blnApproved As Boolean = False
            drCurRow("ELBilled") = "N"
            ' Any AutoApproveExpense result other than "0", including an empty one, approves the
            ' entry; otherwise a nonzero AutoApproveEL on the project does.
            If strAutoApprovedActivate <> "0" Then
                blnApproved = True
            ElseIf intAutoELProject <> "0" Then
                blnApproved = True
            Else
                blnApproved = False
            End If
            If blnApproved = True Then

                drCurRow("ApprovalStatus") = 2
                drCurRow("ApprovedBy") = Session("gs_UserID")
                drCurRow("ELPosted") = -1
            Else

                drCurRow("ApprovedBy") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "';", Session("cnGlobal"))
                drCurRow("ELPosted") = 0

            End If


            drCurRow("CreatedOn") = Now()


            drCurRow("Other1") = fp_getELMarkup("Other1", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
            drCurRow("Other2") = fp_getELMarkup("Other2", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
            drCurRow("Other3") = fp_getELMarkup("Other3", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)


            ' Markup, reimbursable flag, the three taxes and the classification are read after
            ' this call, so it is expected to fill them for this project, vendor and expense.
            mdlTimeExpense.gp_GetCorrectExpenseRates(CType(gRow.FindControl("ProjectID"), Label).Text, drCurRow("EmployeeID") & "", _
                                CType(gRow.FindControl("ItemID"), Label).Text, CostRate, BillRate, dMarkup, _
                                                    dTax1, dTax2, dTax3, dReimbursable, sClassification, sCustomClassification)

            drCurRow("ELMarkup") = dMarkup
            drCurRow("Reimbursable") = dReimbursable
            drCurRow("ELTax1") = dTax1
            drCurRow("ELTax2") = dTax2
            drCurRow("ELTax3") = dTax3

            ' Percentages become factors: markup 20 gives 1.2, taxes 5+0+0 give 1.05, and a
            ' purchase tax of 10 gives 1.10.
            Dim dMarkupRate As Double = drCurRow("ELMarkup")
            dMarkupRate = 1 + dMarkupRate / 100

            Dim lbOn_RateDiscountAmount As Double = drCurRow("ELCost")
            Dim lbOn_QuantityDiscountAmount As Double = drCurRow("ELUnits")

            Dim SumOfTaxRate As Double = drCurRow("ELTax1") + drCurRow("ELTax2") + drCurRow("ELTax3")
            SumOfTaxRate = 1 + (SumOfTaxRate / 100)

            dPurchaseTaxRate = fp_getELMarkup("PurchaseTaxRate", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
            PurchaseTaxRate = 0.0
            PurchaseTaxRate = 1 + (dPurchaseTaxRate / 100)

            If ff_IsProjectTaxExempted(CType(gRow.FindControl("ProjectID"), Label).Text) = True Then
                drCurRow("ELTax1") = 0
                drCurRow("ELTax2") = 0
                drCurRow("ELTax3") = 0
                ' Charge = cost × units ÷ purchase-tax factor, rounded away from zero to
                ' gs_DecimalPlacesForAmounts, times the markup factor, rounded again; e.g. 50 × 2
                ' ÷ 1.10 = 90.91, × 1.2 = 109.09 for a tax-exempt project.
                drCurRow("ELChgAmt") = CDec(Decimal.Round(lbOn_RateDiscountAmount * lbOn_QuantityDiscountAmount / PurchaseTaxRate, gs_DecimalPlacesForAmounts, MidpointRounding.AwayFromZero)) * dMarkupRate
                drCurRow("ELChgAmt") = Decimal.Round(drCurRow("ELChgAmt"), gs_DecimalPlacesForAmounts, MidpointRounding.AwayFromZero)
            Else
                ' The taxed case also multiplies by the tax factor: 90.91 × 1.2 × 1.05 = 114.5466,
                ' stored as 114.55 with two places.
                drCurRow("ELChgAmt") = CDec(Decimal.Round(lbOn_RateDiscountAmount * lbOn_QuantityDiscountAmount / PurchaseTaxRate, gs_DecimalPlacesForAmounts, MidpointRounding.AwayFromZero)) * (dMarkupRate * SumOfTaxRate)
                drCurRow("ELChgAmt") = Decimal.Round(drCurRow("ELChgAmt"), gs_DecimalPlacesForAmounts, MidpointRounding.AwayFromZero)
            End If

            ' PurchaseTaxRate is stored as the percentage, not as the factor used above.
            drCurRow("PurchaseTaxRate") = dPurchaseTaxRate

            'rev 3.3.1.5
            Try
                ' ELXtra is 0 when the project's ExpPartofContract is -1, otherwise the billable
                ' status; a failing lookup leaves it unset.
                Dim ssql As String = "SELECT ExpPartofContract from PROJECT WHERE PROJECTID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "'"

                Dim sValue As String = gf_ExecuteQueryScalar(ssql, Session("CnGlobal"))

                If sValue = "-1" Then
                    drCurRow("ELXtra") = 0
                Else
                    drCurRow("ELXtra") = fp_getBillableStatus2(CType(gRow.FindControl("ItemID"), Label).Text, "Expense", CType(gRow.FindControl("ProjectID"), Label).Text)
                End If
            Catch ex As Exception


            End Try
            '
            If CType(gRow.FindControl("TextMemo"), TextBox).Text.Trim() <> "" Then
                drCurRow("ELMemo") = CType(gRow.FindControl("TextMemo"), TextBox).Text.Trim()
                drCurRow("ELMemoFlag") = -1
            Else
                drCurRow("ELMemoFlag") = 0
            End If


            If (gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")) Then
                drCurRow("ShowMemoOnInvoice") = -1
            Else
                drCurRow("ShowMemoOnInvoice") = 0
            End If

            If (gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")) Then
                drCurRow("ShowMemoOnJournal") = -1
            Else
                drCurRow("ShowMemoOnJournal") = 0
            End If


            ' The classification from gp_GetCorrectExpenseRates wins; when it is empty
            ' gf_GetClassification decides from project and vendor.
            If sClassification = "" Then

                drCurRow("Classification") = gf_GetClassification("", drCurRow("ProjectID") & "", drCurRow("EmployeeID"))
            Else
                drCurRow("Classification") = sClassification

            End If

            Dim IncomeAccountID As String
            Dim ExpenseAccountID As String
            Dim ClassID As String
            Dim sIncomeAccountID As String
            Dim sExpenseAccountID As String
            Dim sClassID As String


            ' The project's accounts are used when not empty; otherwise the expense's own accounts
            ' are taken unless fp_getELMarkup returns its empty-value "0", and the class follows
            ' the same rule.
            sIncomeAccountID = gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM PROJECT WHERE ProjectID = '" & drCurRow("ProjectID") & "" & "';", Session("cnGlobal"))
            sExpenseAccountID = gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM PROJECT WHERE ProjectID = '" & drCurRow("ProjectID") & "" & "';", Session("cnGlobal"))


            If sIncomeAccountID <> "" Then
                drCurRow("IncomeAccountID") = sIncomeAccountID
            Else
                IncomeAccountID = fp_getELMarkup("IncomeAccountID", "Expense", "ExpID", drCurRow("ExpID"))
                If IncomeAccountID <> "0" Then
                    drCurRow("IncomeAccountID") = IncomeAccountID
                End If
            End If

            If sExpenseAccountID <> "" Then
                drCurRow("ExpenseAccountID") = sExpenseAccountID
            Else
                ExpenseAccountID = fp_getELMarkup("ExpenseAccountID", "Expense", "ExpID", drCurRow("ExpID"))
                If ExpenseAccountID <> "0" Then
                    drCurRow("ExpenseAccountID") = ExpenseAccountID
                End If
            End If

            sClassID = gf_ExecuteQueryScalar("SELECT ClassID FROM PROJECT WHERE ProjectID = '" & drCurRow("ProjectID") & "" & "';", Session("cnGlobal"))

            If sClassID <> String.Empty Then
                drCurRow("ClassID") = sClassID
            Else
                ClassID = fp_getELMarkup("ClassID", "Expense", "ExpID", drCurRow("ExpID"))
                If ClassID <> "0" Then
                    drCurRow("ClassID") = ClassID
                End If
            End If
            dsVendorBill.Tables("EL").Rows.Add(drCurRow)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Reads the project's NoTax: any nonzero value, such as -1, exempts it; when the lookup or the
    ''' CDbl conversion throws, the method leaves the Catch and returns False, so the line is taxed.
    ''' </summary>
    Public Function ff_IsProjectTaxExempted(ByVal strProjectID As String) As Boolean

        Dim sSql As String
        Dim result As Double

        Try

            sSql = "SELECT NoTax FROM Project WHERE ProjectID='" & strProjectID.Trim() & "';"


            result = CDbl(gf_ExecuteQueryScalar(sSql, Session("cnGlobal")))


            If result = 0 Then
                Return False
            Else
                Return True

            End If

        Catch ex As Exception

        End Try


    End Function

    Private Function fp_getReimbStatus(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Dim billable As String
        Dim result As String

        Try
            Dim sSql As String = ""
            sSql = "Select " & returnField & " from " & tbl & " where " & pID & "='" & value & "'"

            result = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
            If result <> "0" Then
                result = -1
            End If

            Return result

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Reads one field of one row by building Select field from table where key='value'; fields
    ''' whose name contains Other come back as read, while others turn Nothing or blank into "0",
    ''' which is why callers treat "0" as no value.
    ''' </summary>
    Private Function fp_getELMarkup(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Dim result As String


        Try

            Dim sSql As String = ""
            sSql = "Select " & returnField & " from " & tbl & " where " & pID & "='" & value & "'"


            result = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

            If returnField.Contains("Other") Then
                Return result
            End If

            If result Is Nothing Then
                result = 0
            End If

            ' Blank text maps to "0" the same way as Nothing.
            If result.Trim() = "" Then
                result = 0
            End If

            Return result

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns the expense's expType, or "0" when the lookup comes back empty.
    ''' </summary>
    Private Function fp_getExpenseType(ByVal expID As String) As String

        Dim result As Object
        Dim sSql As String = "select expType from expense where ExpID='" & expID & "';"
        result = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
        If result = String.Empty Then
            Return 0
        End If
        Return CStr(result)

    End Function


    ''' <summary>
    ''' Decides whether an activity or expense is billable on a project and returns "-1" or "0": a
    ''' ProjectControl entry for the item wins over the item's own flag, and an EmployeeControl
    ''' entry for Session("gs_UserID") can replace both unless the override is skipped; any error
    ''' returns "0".
    ''' </summary>
    Private Function fp_getBillableStatus2(ByVal pID As String, ByVal tbl As String, ByVal sProjectID As String) As String
        Dim billable As String
        Dim result As String
        Dim bIsProjectControlExists As Boolean
        Dim bIsEmployeeControlExists As Boolean

        Try

            Dim sSQL As String
            Dim EmpBillControlValue As String

            Dim sEmpSQLBillableStatus As String
            billable = ""

            ' Control type 2 is used for activities and 3 for expenses, in both the project and
            ' the employee checks.
            Select Case tbl.ToUpper
                Case "ACTIVITY"
                    ' For activities this flag is set before the count, so the fallback test below
                    ' always runs for them; it changes the query only when the ProjectControl
                    ' lookup comes back empty.
                    bIsProjectControlExists = True
                    sSQL = "SELECT Count(ProjectID) FROM ProjectControl "
                    sSQL += "WHERE ProjectID = '" & sProjectID & "' AND "
                    sSQL += "ControlType = 2;"  '2=activity

                    'Check if Project Control Exists
                    EmpBillControlValue = gf_ExecuteQueryScalar(sSQL, Session("CnGlobal"))
                    ' A count other than empty or 0 means the project has controls of this type,
                    ' so the item's entry in ProjectControl is looked up.
                    If EmpBillControlValue <> "" And EmpBillControlValue <> "0" Then
                        bIsProjectControlExists = True
                        billable = "SELECT ProjectControl.Billable FROM Activity INNER JOIN "
                        billable = billable & " ProjectControl ON Activity.ActivityID = ProjectControl.ControlID "
                        billable = billable & " WHERE (ProjectControl.ControlType=2 AND projectControl.ProjectID='" & sProjectID & "' AND Activity.ActivityID='" & pID & "');"

                    Else
                        billable = "Select ActivityBillable from Activity where ActivityID='" & pID & "'"
                    End If
                Case "EXPENSE"
                    sSQL = "SELECT Count(ProjectID) FROM ProjectControl "
                    sSQL += "WHERE ProjectID = '" & sProjectID & "' AND "
                    sSQL += "ControlType = 3;"  '3=expense

                    'Check if Project Control Exists
                    EmpBillControlValue = gf_ExecuteQueryScalar(sSQL, Session("CnGlobal"))
                    If EmpBillControlValue <> "" And EmpBillControlValue <> "0" Then
                        bIsProjectControlExists = True
                        billable = "SELECT ProjectControl.Billable FROM EXPENSE INNER JOIN "
                        billable = billable & " ProjectControl ON EXPENSE.ExpID = ProjectControl.ControlID "
                        billable = billable & " WHERE (ProjectControl.ControlType=3 AND ProjectControl.ProjectID='" & sProjectID & "' AND EXPENSE.ExpID ='" & pID & "');"
                    Else
                        billable = "Select ExpBillable from expense where ExpID='" & pID & "'"
                    End If

                Case Else

            End Select

            ' A project with controls of this type but no entry for the item falls back to the
            ' item's own ActivityBillable or ExpBillable.
            If bIsProjectControlExists Then
                If gf_ExecuteQueryScalar(billable, Session("CnGlobal")) = "" Then
                    If tbl.ToUpper() = "ACTIVITY" Then
                        billable = "Select ActivityBillable from Activity where ActivityID='" & pID & "'"
                    ElseIf tbl.ToUpper() = "EXPENSE" Then
                        billable = "Select ExpBillable from expense where ExpID='" & pID & "'"
                    End If
                End If
            End If

            result = gf_ExecuteQueryScalar(billable, Session("CnGlobal")) 'Rev 3.3.1.4
            ' Anything other than "0" becomes -1, e.g. a flag of 1 counts as billable.
            If result <> "0" Then
                result = -1
            End If

            'Should check by default if Employee Control is ON
            If Session("giVBRI_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                ' Reached only when giVBRI_SkipEmployeeControl is False, security is on and the
                ' user is not SUPERVISOR; an EmployeeControl row for this item then replaces the
                ' result.
                Select Case tbl.ToUpper
                    Case "ACTIVITY"
                        sEmpSQLBillableStatus = "SELECT Count(EmployeeID) FROM EmployeeControl "
                        sEmpSQLBillableStatus += "WHERE EmployeeID = '" & Session("gs_UserID") & "' AND "
                        sEmpSQLBillableStatus += "ControlType = 2;"

                        'Check if Employee Control Exists
                        EmpBillControlValue = gf_ExecuteQueryScalar(sEmpSQLBillableStatus, Session("CnGlobal"))
                        If EmpBillControlValue <> "" And EmpBillControlValue <> "0" Then
                            bIsEmployeeControlExists = True
                            billable = "SELECT EmployeeControl.Billable FROM Activity INNER JOIN "
                            billable = billable & " EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                            billable += " WHERE (EmployeeControl.ControlType=2 AND EmployeeControl.EmployeeID='" & Session("gs_UserID") & "' AND Activity.ActivityID='" & pID & "');"
                        End If

                    Case "EXPENSE"
                        sEmpSQLBillableStatus = "SELECT Count(EmployeeID) FROM EmployeeControl "
                        sEmpSQLBillableStatus += "WHERE EmployeeID = '" & Session("gs_UserID") & "' AND "
                        sEmpSQLBillableStatus += "ControlType = 3;"

                        'Check if Employee Control Exists
                        EmpBillControlValue = gf_ExecuteQueryScalar(sEmpSQLBillableStatus, Session("CnGlobal"))
                        If EmpBillControlValue <> "" And EmpBillControlValue <> "0" Then
                            bIsEmployeeControlExists = True

                            billable = "SELECT EmployeeControl.Billable FROM EXPENSE INNER JOIN "
                            billable = billable & " EmployeeControl ON EXPENSE.ExpID = EmployeeControl.ControlID "
                            billable += " WHERE (EmployeeControl.ControlType=3 AND EmployeeControl.EmployeeID='" & Session("gs_UserID") & "' AND EXPENSE.ExpID ='" & pID & "');"
                        End If

                End Select

                If bIsEmployeeControlExists Then
                    ' The query runs twice, once to check that a row exists and once to read its
                    ' value.
                    If gf_ExecuteQueryScalar(billable, Session("CnGlobal")) <> "" Then
                        result = gf_ExecuteQueryScalar(billable, Session("CnGlobal")) 'Rev 3.3.1.4
                        If result <> "0" Then
                            result = "-1"
                        End If
                        Return result
                    End If
                End If

            End If

            Return result

        Catch ex As Exception
            Return "0"
        End Try
    End Function
    ''' <summary>
    ''' Stores the clicked column and flips the direction on every click whatever the column, then
    ''' rebinds the current page for the POID found by number; after the descending first load the
    ''' first click sorts ascending.
    ''' </summary>
    Protected Sub GridPODetail_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles GridPODetail.SortCommand
        Try
            sortfield = e.SortExpression()
            Session("sortfield_PODetailRecieveItems") = sortfield
            Session("toggle_PODetailRecieveItems") = Not CBool(Session("toggle_PODetailRecieveItems"))
            fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & Me.TxtBxAjxListPON.Text.Replace("'", "''") & "'", Session("cnGlobal")).ToString(), Me.GridPODetail.CurrentPageIndex)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' fp_Save clears pSaveStatus when nothing was recorded or an error occurred; only a status
    ''' still True shows the success message.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Dim pSaveStatus As Boolean = True
        fp_Save(pSaveStatus)
        If pSaveStatus = True Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data Updated successfully!'); </script>")
        End If
    End Sub
    ''' <summary>
    ''' Clears the header once the last outstanding line is received and resets the date to today.
    ''' </summary>
    Private Sub fp_ClearControls()

        TxtAjxVendor.Text = ""

        cmbShipTo.SelectedIndex = 0
        txtShipToAjx.Text = ""
        txtShipAddress.Text = ""

        txtVBDate.Text = Date.Now.Date

    End Sub
    ''' <summary>
    ''' Switches between bulk entry, where column 0 (the apply check box) shows and Save is enabled,
    ''' and single-row editing, where column 1 shows and Save is disabled; edit mode is dropped and
    ''' the grid rebound so ItemDataBound sets up the rows for the new mode.
    ''' </summary>
    Protected Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged

        If CheckBox1.Checked = True Then
            GridPODetail.Columns(1).Visible = False
            GridPODetail.Columns(0).Visible = True
            lnkSave.Enabled = True
        Else
            lnkSave.Enabled = False
            GridPODetail.Columns(1).Visible = True
            GridPODetail.Columns(0).Visible = False
        End If

        GridPODetail.EditItemIndex = -1
        fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text, TxtBxAjxListPON.Text).ToString().Replace("'", "''") & "'", Session("cnGlobal")), Me.GridPODetail.CurrentPageIndex)
    End Sub
    Protected Sub GridPODetail_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridPODetail.SelectedIndexChanged
    End Sub
    ''' <summary>
    ''' Rebinds for the new filter; fp_BindGrid and the count query both read chkShowAll directly.
    ''' </summary>
    Protected Sub chkShowAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowAll.CheckedChanged
        fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text, TxtBxAjxListPON.Text).ToString().Replace("'", "''") & "'", Session("cnGlobal")), Me.GridPODetail.CurrentPageIndex)
    End Sub
    ''' <summary>
    ''' The new page index is set before rebinding because fp_BindGrid fetches the page given by
    ''' CurrentPageIndex; the selection is cleared afterwards.
    ''' </summary>
    Protected Sub GridPODetail_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridPODetail.PageIndexChanged
        Try
            GridPODetail.CurrentPageIndex = e.NewPageIndex
            fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text, TxtBxAjxListPON.Text).ToString().Replace("'", "''") & "'", Session("cnGlobal")), Me.GridPODetail.CurrentPageIndex)
            GridPODetail.SelectedIndex = -1
        Catch

        End Try

    End Sub
    ''' <summary>
    ''' Closes the page: when opened from the PO history it only registers the close script;
    ''' otherwise it registers the script and redirects to the purchase order page if FROM_PO is
    ''' set, else to the receive page, clearing each flag as it is used; Response.Redirect ends the
    ''' response, so the script is not sent when a redirect happens.
    ''' </summary>
    Protected Sub LnlClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnlClose.Click
        MaintainScrollPositionOnPostBack = False
        If Request.Params("RIcaldFrm") <> Nothing Then
            If Request.Params("RIcaldFrm") = "POHistry" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
                Return
            End If
        End If
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Close Window", "<script language=Javascript> LogoutNavigator(true); </script>")
        If Session("FROM_PO") = True Then
            Session("FROM_PO") = Nothing
            Response.Redirect("../PurchaseOrder/PurchaseOrder.aspx")
        End If
        ' FROM_RecieveItems is set True at the end of every Page_Load, so this redirect runs
        ' whenever the one above did not.
        If Session("FROM_RecieveItems") = True Then
            Session("FROM_RecieveItems") = Nothing
            Response.Redirect("../PurchaseOrder/RecieveItemsCreateVendorBill.aspx")
        End If
    End Sub
    Private Sub fp_GetCostRateBillRateFromActEmp(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ActivityId As String, ByRef pRate As Double, ByVal pIsBillRate As Boolean)

        Dim dReader As IDataReader = Nothing
        Try

            Dim sSql As String = "SELECT ACRateSwitch from project where ProjectID='" & sProjectID.Trim() & "'"
            Dim bArcSwitch As Object = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

            If bArcSwitch <> "" And CType(bArcSwitch, Boolean) Then

                sSql = "SELECT AC_CostRate, AC_BillRate from Activity where ActivityID='" & ActivityId & "'"

                dReader = gf_ExecuteReader(sSql, Session("cnGlobal"))
                If dReader.Read() = True Then
                    If pIsBillRate = True Then
                        pRate = CDbl(dReader.Item("AC_BillRate"))
                    Else
                        pRate = CDbl(dReader.Item("AC_CostRate"))
                    End If
                End If
                mdlGProc.gp_CloseReader(dReader)

            Else

                sSql = "SELECT EmpCostRate, EmpBillRate from Employee where IsSub=-1 and EmployeeID='" & sEmployeeID.Trim() & "'"

                dReader = gf_ExecuteReader(sSql, Session("cnGlobal"))
                If dReader.Read() = True Then
                    If pIsBillRate = True Then
                        pRate = CDbl(dReader.Item("EmpBillRate"))
                    Else
                        pRate = CDbl(dReader.Item("EmpCostRate"))
                    End If

                End If
                mdlGProc.gp_CloseReader(dReader)

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(dReader)
        End Try
    End Sub
    ''' <summary>
    ''' The order number is put in Session("PONumber") before gp_OpenReport is called for the
    ''' received-details report.
    ''' </summary>
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        Session("PONumber") = Me.TxtBxAjxListPON.Text.Trim()
        gp_OpenReport("\Accounting\Purchase Orders Received Details.rpt", Session, Me.Page, True, False)
    End Sub
    ''' <summary>
    ''' Records every ticked row with nonzero units as a receipt and, when the create-bill box is
    ''' checked, one bill for all of them with a TimeEntry or ExpenseLog row per line; all rows are
    ''' built before anything is written, and pSaveStatus ends False when no row qualified, nothing
    ''' was written, a lone zero row was given or an error occurred.
    ''' </summary>
    Private Sub fp_Save(Optional ByRef pSaveStatus As Boolean = True)
        Dim sdtPodetgird As DataTable = New DataTable
        Dim sdaDetails As OleDbDataAdapter = Nothing
        Dim bAnyChecked As Boolean
        bAnyChecked = False
        Dim sErrMsg As String = ""
        Try

            'Receive Item date must be later than the closing date
            If (CDate(ff_ReceiveDate()) <= Session("gs_ClosingDate")) Then
                Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Receive Item date cannot be older than the closing date.'); </script>")
                Exit Sub
            End If

            ' At least one row must be ticked with units other than 0 before a bill is started;
            ' the text-to-number comparison means non-numeric units throw into the outer Catch.
            For Each gChkRow As DataGridItem In GridPODetail.Items
                If CType(gChkRow.FindControl("ChckApply"), CheckBox).Checked And Not CType(gChkRow.FindControl("TxtBxunitsRcvd"), TextBox).Text = 0 Then
                    bAnyChecked = True
                    Exit For
                End If
            Next
            If bAnyChecked Then

                If ChkBxCreateVndrBill.Checked Then
                    ' Called once per save, so every qualifying row shares the same VendorGuid and
                    ' bill number.
                    fp_GenerateBills()
                End If


            Else
                ' With no qualifying row the alert is shown and the status cleared before any bill
                ' or receipt is started.
                Alert.Show("Please enter units to be received.", "", True, "MID", Me.Page.Title)
                pSaveStatus = False
                Return
            End If


            Dim POReceiveID As Guid
            Dim lsReceivedOrderSql As String = "SELECT * FROM PurchaseOrderReceived WHERE 1=2;"
            sdaDetails = New OleDbDataAdapter(lsReceivedOrderSql, CType(Session("cnGlobal"), OleDbConnection))
            Dim cbCreateReceived As OleDbCommandBuilder = New OleDbCommandBuilder(sdaDetails)
            sdaDetails.Fill(sdtPodetgird)

            Dim drCurRow As DataRow
            Dim gRow As DataGridItem = Nothing

            For Each gRow In GridPODetail.Items
                ' A row is recorded only when its units box is not empty, not 0 and its ChckApply
                ' is ticked.
                If Not (CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text.Trim() = String.Empty Or CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text.Trim() Is DBNull.Value) Then
                    If Not CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text = 0 Then
                        If CType(gRow.FindControl("ChckApply"), CheckBox).Checked = True Then
                            drCurRow = sdtPodetgird.NewRow
                            POReceiveID = System.Guid.NewGuid
                            drCurRow("POReceiveID") = POReceiveID
                            drCurRow("PODetailID") = CType(gRow.FindControl("PODetailID"), Label).Text
                            ' Units go through gf_ConvertUSNumToGlobalDecimal before CDbl.
                            drCurRow("UnitsReceived") = CDbl(gf_ConvertUSNumToGlobalDecimal(CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text))
                            drCurRow("DateReceived") = CDate(ff_ReceiveDate())
                            drCurRow("LastUpdated") = Date.UtcNow
                            If Not txtReferenceNumber.Text.Trim() = String.Empty Then
                                drCurRow("POReceiveRef") = txtReferenceNumber.Text.Trim()
                            End If

                            'Start 3.8 Rev
                            If TxtBxID_Hidden.Text.Trim() = CType(gRow.FindControl("PODetailID"), Label).Text.Trim() Then
                                ' The memo box belongs to one line at a time: it is stored as
                                ' PORMemo only on the row whose PODetailID matches TxtBxID_Hidden,
                                ' with apostrophes removed.
                                drCurRow("PORMemo") = txtMemo.Text.Replace("'", "")
                            End If
                            'End 3.8 Rev

                            If ChkBxCreateVndrBill.Checked Then
                                drCurRow("VendorBillID") = VendorGuid
                                If CType(gRow.FindControl("ChckBxSrvcExp"), CheckBox).Checked Then
                                    'Service
                                    fp_AddNew2TE(gRow)
                                Else
                                    'Expense
                                    fp_AddNew2EL(gRow)
                                End If
                            End If

                            sdtPodetgird.Rows.Add(drCurRow)
                        End If
                    End If
                End If

            Next

            ' Write order is bill, expense rows, time rows, then AP posting; the adapters are then
            ' disposed and cleared because each save prepares new ones.
            If ChkBxCreateVndrBill.Checked Then
                daVendorBill.Update(dsVendorBill.Tables("VendorBill"))
                daExpenseLog.Update(dsVendorBill.Tables("EL"))
                daTimeEntry.Update(dsVendorBill.Tables("TE"))
                mdlAP.gp_InsertVBIntoAPTables(VendorGuid.ToString(), mdlAP.PayeeType.VENDOR)
                daVendorBill.Dispose()
                daVendorBill = Nothing
                daExpenseLog.Dispose()
                daExpenseLog = Nothing
                daTimeEntry.Dispose()
                daTimeEntry = Nothing
            End If

            ' With no receipt rows nothing is written and the status turns False.
            If sdtPodetgird.Rows.Count <> 0 Then
                sdaDetails.Update(sdtPodetgird)
            Else
                pSaveStatus = False
            End If

            ' gRow is the last row from the loop; a grid with one row whose units are 0 shows the
            ' zero-units alert.
            If GridPODetail.Items.Count = 1 And CDbl(CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text) = 0 Then
                sErrMsg = "Items with zero Units/Hrs. cannot be recieved."
                Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & sErrMsg & "'); </script>")
                pSaveStatus = False
            End If
            Try
                ' The advanced bill number pattern from ff_getVBNum is saved to VB_LASTVBNUM and
                ' the save is logged; errors here do not fail the save.
                If Me.ViewState("LastVenBillNoCreatedThroRI") & "" <> "" Then
                    gf_WriteSettings(Session("cnGlobal"), "VB_LASTVBNUM", Me.ViewState("LastVenBillNoCreatedThroRI"), False, "")
                End If
                mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString(), "Received Items", "Modify", Me.TxtBxAjxListPON.Text + " -- " + Me.TxtAjxVendor.Text)
            Catch ex As Exception

            End Try
            ' After a save the create-bill box is cleared, so the next save makes no bill unless
            ' it is checked again.
            ChkBxCreateVndrBill.Checked = False
            'extra
            Me.GridPODetail.EditItemIndex = -1
            fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text, TxtBxAjxListPON.Text).ToString().Replace("'", "''") & "'", Session("cnGlobal")), Me.GridPODetail.CurrentPageIndex)

            ' The order list is rebuilt because a fully received order drops out of it unless
            ' show-all is preserved.
            fp_FillPOAjaxDD()
            If GridPODetail.Items.Count = 0 Then
                TxtBxAjxListPON.Text = ""
                fp_ClearControls()
            End If

            sdaDetails.Dispose()
            sdaDetails = Nothing

            sdtPodetgird.Dispose()
            sdtPodetgird = Nothing

            VendorGuid = New Guid
        Catch ex As Exception
            pSaveStatus = False
            gp_ExceptionHandler(ex, False, "")
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Sends the loaded order to the submit page: the number is kept in session so
    ''' fp_showFirstRecordOnlOad reloads it on return, FROM_PO makes LnlClose_Click go to the
    ''' purchase order page, and the ViewState values from fp_FillPurchaseOrder travel URL-encoded
    ''' on the query string.
    ''' </summary>
    Protected Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        Session("FrmSubmitShowtheSubmitedOneRI") = Me.TxtBxAjxListPON.Text
        Session("FROM_PO") = True

        Response.Redirect("../TimeExpense/SubmitForm.aspx?pPOID=" & System.Web.HttpUtility.UrlEncode(Me.ViewState("POID_RI") & "") & "&pPO_ApprovalStatus=" & System.Web.HttpUtility.UrlEncode(Me.ViewState("ApprovalStatus_RI") & "") & "&pPO_ApprovedBy=" & System.Web.HttpUtility.UrlEncode(Me.ViewState("ApprovedBy_RI") & "") & "&pShipToAdres_ProjCliOrCliCon=" & System.Web.HttpUtility.UrlEncode(Me.ViewState("ShipToAdres_ProjCliOrCliCon_RI") & "") & "&pCalledFrmRI=RI")

    End Sub

    ''' <summary>
    ''' Drops unsaved entries by unchecking create-bill and show-all and reloading the order held in
    ''' session; with no order number it returns after resetting the boxes.
    ''' </summary>
    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkCancel.Click
        ChkBxCreateVndrBill.Checked = False
        chkShowAll.Checked = False
        Try
            If Trim(TxtBxAjxListPON.Text) = "" Then Return
            fp_FillPurchaseOrder()
            fp_isAddNewMode("D")
            cmbShipTo.Enabled = False
            fp_BindGrid(Session("POIDFromAjxListPORecieveItems"), Me.GridPODetail.CurrentPageIndex)

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Header tooltips are set by cell position, so they must follow any change to the grid's
    ''' column order.
    ''' </summary>
    Private Sub GridPODetail_ItemCreated(sender As Object, e As DataGridItemEventArgs) Handles GridPODetail.ItemCreated
        If (e.Item.ItemType = ListItemType.Header) Then
            e.Item.Cells(0).ToolTip = "Click check box to apply amount"
            e.Item.Cells(4).ToolTip = "Project ID"
            e.Item.Cells(5).ToolTip = "Client ID"
            e.Item.Cells(6).ToolTip = "Item ID ( Service or Expense ) "
            e.Item.Cells(7).ToolTip = "Item Description"

            e.Item.Cells(8).ToolTip = "Units / Hours"

            e.Item.Cells(9).ToolTip = "Units / Hours in hand"
            e.Item.Cells(10).ToolTip = "Units / Hours to be recieved"
            e.Item.Cells(11).ToolTip = "Item rate"
            e.Item.Cells(12).ToolTip = "Total Amount"
            e.Item.Cells(13).ToolTip = "Is Item Service or Expense"
            e.Item.Cells(14).ToolTip = "Click the plus icon to leave your memo for each transaction"

        End If
    End Sub

    ''' <summary>
    ''' Column 8 (Units / Hours by the header tooltip) gets the unit decimal formatter when the grid
    ''' initialises, before any binding.
    ''' </summary>
    Private Sub GridPODetail_Init(sender As Object, e As EventArgs) Handles GridPODetail.Init
        mdlWebUI.gf_ApplyDecimalFormatterToGridColumn(New Object() {GridPODetail.Columns(8)}, New Object() {"Unit"}, False)
    End Sub
End Class
