' Shows the full transaction history of one purchase order: a header with vendor, ship-to address,
' PO date, memo and approval image, and a grid of ordered, received, billed and payment rows. The
' selected PO travels in ViewState("guidPOID"). It is set from the ParamPOID query string on first
' load, or from HiddenFieldPOID on a later postback. TxtBxAjxPON_TextChanged is the single refresh
' path: fp_FillPurchaseOrder runs first and stores the validated id in ViewState("POID") and the
' inactive flag, then fp_fillGrid queries, appends payments through fp_fillPayments, binds, and
' attaches per-row click scripts. The PO autocomplete rows are kept in
' Session("POIDTableAjax_POHist"), the key the client script registered in Page_PreRender asks
' for.
Imports System.IO.StringWriter
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports BQShared1
Public Class PurchaseOrder_POTransHistory
    Inherits System.Web.UI.Page


#Region "Controls"

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlTB As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LnlClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlSchedule As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblVendorID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblScheduleStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblAddress As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TxtBxAjxListPON As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ImgListPONOS As Global.System.Web.UI.WebControls.Image
    Protected WithEvents TxtVendor As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtVendorAddress As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReciveDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents LblApprovalStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents imgApprovalStatus As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblMemo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMemo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ChkShowActive As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents GridPOHistory As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents txtMsg As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pnlMemo As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtliMemo As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Holds "3" while no selection is pending; any other value seen on postback is taken as a new
    ''' POID and then reset to "3".
    ''' </summary>
    Protected WithEvents HiddenFieldPOID As Global.System.Web.UI.WebControls.HiddenField

#End Region


#Region "Form Level Varaibales"

    Dim dtPoDet As DataTable
    Dim lsTemp As String
    Dim dt As DataTable
    Dim msg As String = ""
    ''' <summary>
    ''' Set only by the sort command within the current request; while empty, fp_fillGrid leaves the
    ''' view unsorted.
    ''' </summary>
    Dim sortfield As String = ""
    ''' <summary>
    ''' Shared, so one flag serves every request for this page in the application; each sort flips
    ''' it, which alternates the next sort between DESC and ASC.
    ''' </summary>
    Shared toggle As Boolean
    ''' <summary>
    ''' Shared by fp_fillGrid and fp_fillPayments; fp_fillPayments overwrites it with its own
    ''' queries after the grid query has run.
    ''' </summary>
    Dim strSQL As String = ""
    ''' <summary>
    ''' Records the grid's page index during a refresh; fp_fillGrid has its own parameter of the
    ''' same name, which hides this field inside that method.
    ''' </summary>
    Dim PageNumber As Short

#End Region


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here


        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' When the custom label is missing, the concatenation still yields a title, just "
        ' History" with no prefix.
        Page.Title = CStr(Session("PurchaseOrder_CustomLabel") & " History")
        gp_AddGlobalClientVar(Page)

        ' On the first request, labels are set before the history is loaded, so the grid header
        ' and empty-message text are already customised when the grid binds.
        If Not IsPostBack Then   'from the page if not p/b, else some other page is p/b
            fp_SetCustomLabels()

            fp_DisplayPOHistory()


            GridPOHistory.EditItemIndex = -1

            fp_FillPOAjaxList()
            fp_SetControlAttributes()
            If Session("giPurchaseOrder_AllowPrint") = False Then
                lnkPrint.Enabled = False
            End If
        Else
            ' A value other than the "3" sentinel means the client placed a PO id here; it
            ' replaces the current selection and triggers a reload.
            If HiddenFieldPOID.Value <> "3" Then
                Me.ViewState("guidPOID") = HiddenFieldPOID.Value
                ' Restoring the sentinel stops the same id from reloading the page again on later,
                ' unrelated postbacks.
                HiddenFieldPOID.Value = "3"
                Call TxtBxAjxPON_TextChanged(Nothing, Nothing)
            End If
        End If

    End Sub

    ''' <summary>
    ''' To Fill the Purchase Order text boxes to display the selected Purchase Order.
    ''' </summary>
    ''' <remarks></remarks>
    Sub fp_DisplayPOHistory()

        ' Keeps the caller's show-all flag in ViewState so it survives postbacks of this page.
        If Not IsNothing(Request.QueryString.Item("ParamchkShowAll")) Then
            ViewState("Preserved_ChkAllState_RI") = Request.QueryString.Item("ParamchkShowAll").ToString()
        End If

        ' Only a ParamPOID in the query string starts a load on first request; without it the page
        ' opens with empty fields and no grid rows.
        If Not IsNothing(Request.QueryString.Item("ParamPOID")) Then
            Me.ViewState("guidPOID") = Request.QueryString.Item("ParamPOID").ToString().Trim()
            TxtBxAjxPON_TextChanged(Nothing, Nothing)
        End If

    End Sub

    Protected Sub TxtBxAjxPON_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtBxAjxListPON.TextChanged

        Try

            ' When neither a typed PO number nor a stored id exists, the grid binds without a new
            ' data source, so no history rows appear.
            If Trim(TxtBxAjxListPON.Text) = "" AndAlso Me.ViewState("guidPOID") = "" Then
                GridPOHistory.DataBind()

            Else

                If Trim(TxtBxAjxListPON.Text) <> "" OrElse Me.ViewState("guidPOID") <> "" Then
                    ' fp_fillGrid is called below without an argument, so the grid itself restarts
                    ' at page 0 whatever index is recorded here.
                    PageNumber = CShort(GridPOHistory.CurrentPageIndex)
                    ' Order matters: fp_FillPurchaseOrder sets ViewState("POID") and
                    ' ViewState("IsPOInActive"), and fp_fillGrid reads both.
                    fp_FillPurchaseOrder()
                    fp_fillGrid()
                End If

                txtReciveDate.Focus()
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    '''  Loads Purchase Order Items IDs for the auto populate functionality, the auto populate text box   
    ''' </summary>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------------------------
    Sub fp_FillPOAjaxList()
        Try
            Dim Ds As DataTable


            ' Each autocomplete entry joins the PO number and vendor ID with a fixed separator
            ' into one ID column; when the checkbox is ticked, rows whose IsInActive is -1 are
            ' left out.
            Dim lsSQLSTMT As String = "SELECT PONumber + ' |. ' + VendorID as ID"
            If ChkShowActive.Checked = True Then
                lsSQLSTMT = lsSQLSTMT & " FROM PurchaseOrder where IsInActive<>-1 order by PONumber Asc"
            Else
                lsSQLSTMT = lsSQLSTMT & " FROM PurchaseOrder order by PONumber "
            End If

            Ds = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsSQLSTMT, 1, 50, 1000, True)
            ' The Session key must match the one named in the onkeyup script in Page_PreRender,
            ' which is how the client lookup finds this table.
            Session.Item("POIDTableAjax_POHist") = Ds

        Catch ex As Exception
            'we will ignore the exception here

        End Try

    End Sub

    ''' <summary>
    '''clear the textboxes for starting a new purchase order
    ''' </summary>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------------------------
    Sub fp_ClearPurchaseOrder()

        ' Called at the start of fp_FillPurchaseOrder so values from a previously shown PO don't
        ' remain when the new id finds no row.
        TxtVendor.Text = ""
        txtMemo.Text = ""
        txtVendorAddress.Text = ""
        txtReciveDate.Text = ""

    End Sub

    ''' <summary>
    ''' To fill the vendor info for the selected pv/cr no
    ''' </summary>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------------------------
    Sub fp_FillPurchaseOrder()

        fp_ClearPurchaseOrder()

        Dim dr As IDataReader = Nothing
        Dim lsSql As String = String.Empty
        Dim Stn_Duration As String = String.Empty
        Dim rec_date As String = String.Empty
        Dim ApprovalStatusCode As String = String.Empty
        Dim ApprovalStatusDate As DateTime = Nothing

        Try
            Dim lgPOID As Guid
            ' Keeps the stored id only when it is empty or parses as a GUID; any other text, for
            ' example "abc", is replaced by Guid.Empty's string so the id inserted into the SQL
            ' below always has GUID form or is empty.
            If CStr(Me.ViewState("guidPOID") & "") = "" OrElse Guid.TryParse(CStr(Me.ViewState("guidPOID")), lgPOID) Then
                Me.ViewState("POID") = Me.ViewState("guidPOID")
            Else
                Me.ViewState("POID") = Guid.Empty.ToString()
            End If
            ' The SQL provider receives the GUID as a quoted braced string; any other provider
            ' receives the ODBC {guid {...}} escape form.
            If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                lsSql = "SELECT * FROM PurchaseOrder WHERE POID = '{" & Me.ViewState("POID") & "}';"
            Else
                lsSql = "SELECT * FROM PurchaseOrder WHERE POID = {guid {" & Me.ViewState("POID") & "}};"
            End If

            dr = gf_ExecuteReader(lsSql, CType(Session("cnGlobal"), OleDbConnection))

            ' When no row matches, the text boxes stay cleared, and ViewState("IsPOInActive") and
            ' the approval image keep whatever the previous PO left them.
            If dr.Read Then

                TxtVendor.Text = dr("VendorID")
                TxtVendor.ReadOnly = True
                txtMemo.Text = mdlGProc.CRTF2Text(dr("POMemo") & "")
                txtVendorAddress.Text = dr("ShipToAddress")
                txtReciveDate.Text = dr("PODATE")
                ' Copies of the loaded id, approval status and approver are kept in ViewState
                ' under the _RI keys for later postbacks.
                Me.ViewState.Item("POID_RI") = Me.ViewState("POID")
                Me.ViewState("ApprovalStatus_RI") = dr("ApprovalStatus") & ""

                Me.ViewState("ApprovedBy_RI") = dr("ApprovedBy")


                fp_BindSubmitImages(Me.ViewState.Item("ApprovalStatus_RI"))

                ' fp_fillGrid and the show-active checkbox handler read this flag to decide
                ' whether receive links and the current PO number are kept.
                Me.ViewState("IsPOInActive") = CBool(dr("IsInActive"))

            End If

            ' The reader is closed before the next query runs on the same session connection.
            gp_CloseReader(dr)




            If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                lsSql = "SELECT PONumber FROM PurchaseOrder WHERE POID = '{" & Me.ViewState("POID") & "}';"
            Else
                lsSql = "SELECT PONumber FROM PurchaseOrder WHERE POID = {guid {" & Me.ViewState("POID") & "}};"
            End If

            ' Rewrites the PO text box from the database so it matches the loaded id; the print
            ' report and the receive-item links read this text box.
            TxtBxAjxListPON.Text = gf_ExecuteQueryScalar(lsSql, CType(Session("cnGlobal"), OleDbConnection)).ToString()




        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(dr)
            lsSql = Nothing
            Stn_Duration = Nothing
            rec_date = Nothing
            ApprovalStatusCode = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Binds the images to the submit image (which does works as a Submit button).
    ''' </summary>
    ''' <param name="pApprovalStatus"></param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------------------------
    Private Sub fp_BindSubmitImages(ByVal pApprovalStatus As String)

        ' Appending "" turns a missing status into "", which falls to Case Else and hides the
        ' image; codes 1 to 4 select an image named after the code, for example "2" gives
        ' ~/Theme/CustomImages/2.png.
        Select Case pApprovalStatus & ""
            Case "1", "2", "3", "4"
                imgApprovalStatus.ImageUrl = "~/Theme/CustomImages/" & pApprovalStatus & ".png"
                imgApprovalStatus.Visible = True

            Case Else
                imgApprovalStatus.Visible = False
        End Select

    End Sub


    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' following control attribuites are ajax calls to the server, and needs to be set in this event
        ' so that they are rendered at client side

        TxtBxAjxListPON.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'POIDTableAjax_POHist',true)")
        TxtBxAjxListPON.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtBxAjxListPON')")
        ' Switching off the browser's own autocomplete keeps it from covering the custom match
        ' list.
        TxtBxAjxListPON.Attributes.Add("autocomplete", "off")

    End Sub


    ''' <summary>
    ''' Adds tooltip to each grid header cell.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------------------------
    Private Sub GridPOHistory_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridPOHistory.ItemCreated

        ' Header tooltips are assigned by cell index, so they rely on the grid's columns being
        ' ordered Type, Date, Project ID, Item, Units, Memo.
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(0).ToolTip = "Type"
            e.Item.Cells(1).ToolTip = "Date"
            e.Item.Cells(2).ToolTip = "Project ID"
            e.Item.Cells(3).ToolTip = "Item ID ( Item / Invoice No ) "
            e.Item.Cells(4).ToolTip = "Units / Amount"
            e.Item.Cells(5).ToolTip = "Memo attached if any"
        End If

    End Sub
    ''' <summary>
    ''' Handles the ItemDataBound event of the GridPODetail control. This event is raised after every row is bounded
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e"><see cref="System.Web.UI.WebControls.DataGridItemEventArgs" /> instance containing the event data.</param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------------------------
    Protected Sub GridPOHistory_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles GridPOHistory.ItemDataBound

        If (e.Item.ItemType = ListItemType.Item Or _
        e.Item.ItemType = ListItemType.AlternatingItem) Then
            ' Each data row must hold a LinkButton with ID "LnkMemo"; if it were missing,
            ' lnkBodyMemo would be Nothing and the Attributes call would throw.
            Dim lnkBodyMemo As LinkButton = CType(e.Item.FindControl("LnkMemo"), LinkButton)

            lnkBodyMemo.Attributes.Add("onclick", "javascript:return ShowMemoOnClickPO(this)")

        End If

    End Sub

    Protected Sub GridPODetail_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles GridPOHistory.SortCommand

        Try
            ' Kept only for this request; fp_fillGrid turns it into an ASC or DESC sort according
            ' to the shared toggle.
            sortfield = e.SortExpression
            fp_fillGrid(GridPOHistory.CurrentPageIndex)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    Protected Sub LnlClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnlClose.Click
        ' Any error in this handler is ignored, and the rest of the handler still runs.
        On Error Resume Next
        MaintainScrollPositionOnPostBack = False

        ' The registered block runs LogoutNavigator(true) in the browser when the page is rendered
        ' back.
        Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_POTransHistory),
            "Close Window", "<script language=Javascript> LogoutNavigator(true); </script>")


    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrint.Click
        ' The report reads the PO number from this Session key, so it must be set before
        ' gp_OpenReport is called.
        Session.Item("PONumber") = TxtBxAjxListPON.Text.Trim()
        gp_OpenReport("Accounting\Purchase Orders History.rpt", Session, Page, True, False)
    End Sub

#Region "Custom Code"

    ''' <summary>
    ''' The procedure is used to set the custom labels
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_SetCustomLabels()
        'Code is to set Custom Label for Project ID in the grid based on the setting we have in DB
        'If Custom Label for Project ID is not empty 
        If CStr(Session("gs_Project_CusLabels_0") & "") <> "" Then
            ' Column 2 is the Project ID column; only its header text changes, and the tooltip set
            ' in ItemCreated stays "Project ID".
            GridPOHistory.Columns(2).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
        End If

        If CStr(Session("VNDRCustonLabel") & "") <> "" Then
            lblVendorID.Text = CStr(Session("VNDRCustonLabel") & " ID:")
            lblAddress.Text = CStr(Session("VNDRCustonLabel") & " Address:")
        End If

        If CStr(Session("PurchaseOrder_CustomLabel") & "") <> "" Then
            ' Replaces the default empty-grid message only when a PO custom label exists.
            txtMsg.InnerText = " No transaction history exists for the selected " & Session("PurchaseOrder_CustomLabel") & ".Please make sure"
            txtMsg.InnerText &= "  you have entered the above values correctly and click on the Refresh button again."
        End If
    End Sub
    ''' <summary>
    ''' Builds one history table for the current PO, binds it, then walks the bound rows in step
    ''' with the grid items and attaches the click script, cursor and tooltip that suit each row's
    ''' Type.
    ''' </summary>
    Private Sub fp_fillGrid(Optional ByVal PageNumber As Integer = 0)

        'by default paging is disabled.  
        'To enable, you need to set AllowPaging property to true, and handle the Paging event)
        Dim bEnableTransHistItm As Boolean
        Dim ds As DataTable
        Dim dv As DataView
        Dim i As Integer
        Dim strPoNumber As String
        Dim ReceiveItem As String = ""
        Dim lsSQL As String, lsSQL1 As String
        Dim ApprovalCountPO As String

        i = 0
        strSQL = ""
        ' Both branches end with the same index; a value of 0 simply resets paging to the first
        ' page.
        If PageNumber = 0 Then
            GridPOHistory.CurrentPageIndex = 0
        Else
            GridPOHistory.CurrentPageIndex = PageNumber
        End If

        GridPOHistory.PageSize = 10

        ds = Nothing


        Dim str As String
        Dim lsTermID As String


        ' The query is built only when a PO id is stored; otherwise strSQL stays empty and the
        ' fetch below returns nothing usable.
        If Me.ViewState("guidPOID") <> "" Then

            ' Three UNION ALL branches must produce the same column order: Type, POID, CreatedOn,
            ' Date, ProjectID, Units, ItemID, Memo, ID, PONumber. Column 6 is therefore ItemID,
            ' which the Payment case below reads by position.
            strSQL = "SELECT 'Item Ordered' AS Type"
            strSQL = strSQL & ",PurchaseOrder.POID, PurchaseOrderDetail.CreatedOn AS CreatedOn, PODate AS [Date]"
            strSQL = strSQL & ",PurchaseOrderDetail.ProjectID, PurchaseOrderDetail.Units AS Units"
            strSQL = strSQL & ",PurchaseOrderDetail.ItemID AS ItemID"
            strSQL = strSQL & ",PODMemo AS [Memo], PurchaseOrder.POID AS ID,PONumber "
            strSQL = strSQL & " FROM PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID = PurchaseOrderDetail.POID"
            If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                strSQL = strSQL & " WHERE PurchaseOrder.POID = '{" & Me.ViewState("POID") & "}' "
            Else
                strSQL = strSQL & " WHERE PurchaseOrder.POID = {guid {" & Me.ViewState("POID") & "}} "
            End If

            strSQL = strSQL & " UNION ALL "
            ' Received rows reach the PO through their detail line via PODetailID, so each receipt
            ' carries the project and item of the line it was received against.
            strSQL = strSQL & " SELECT 'Item Received' AS Type"
            strSQL = strSQL & ",PurchaseOrder.POID, PurchaseOrderReceived.LastUpdated AS CreatedOn, DateReceived AS [Date]"
            strSQL = strSQL & ",PurchaseOrderDetail.ProjectID, PurchaseOrderReceived.UnitsReceived AS Units"
            strSQL = strSQL & ",PurchaseOrderDetail.ItemID AS ItemID"
            strSQL = strSQL & ",PORMemo AS [Memo], PurchaseOrder.POID AS ID ,PONumber "
            strSQL = strSQL & " FROM (PurchaseOrder INNER JOIN PurchaseOrderDetail"
            strSQL = strSQL & " ON PurchaseOrder.POID = PurchaseOrderDetail.POID) INNER JOIN PurchaseOrderReceived "
            strSQL = strSQL & " ON PurchaseOrderDetail.PODetailID = PurchaseOrderReceived.PODetailID"
            If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                strSQL = strSQL & " WHERE PurchaseOrder.POID = '{" & Me.ViewState("POID") & "}' "
            Else
                strSQL = strSQL & " WHERE PurchaseOrder.POID = {guid {" & Me.ViewState("POID") & "}} "
            End If


            strSQL = strSQL & " UNION ALL "
            strSQL = strSQL & " SELECT 'Item Billed' AS Type, POID, TimeExpense.CreatedOn AS CreatedOn"
            strSQL = strSQL & ",VendorBill.BillDate AS [Date], TimeExpense.ProjectID, TimeExpense.TEHours AS Units"
            strSQL = strSQL & ",TimeExpense.ActivityID AS ItemID"
            strSQL = strSQL & ",TimeExpense.TEELMemo AS [Memo], VendorBill.VendorBillID AS ID,PONumber "
            strSQL = strSQL & " FROM (VendorBill INNER JOIN TimeExpense "
            strSQL = strSQL & " ON VendorBill.VendorBillID = TimeExpense.VendorBillID) INNER JOIN "
            ' DISTINCT collapses repeated PO/bill pairs: a bill received against two detail lines
            ' of this PO gives one subquery row, so each of that bill's TimeExpense lines appears
            ' once rather than twice.
            strSQL = strSQL & " (SELECT DISTINCT PurchaseOrder.POID, PurchaseOrder.PONumber, PurchaseOrderReceived.VendorBillID"
            strSQL = strSQL & " FROM (PurchaseOrder INNER JOIN PurchaseOrderDetail "
            strSQL = strSQL & " ON PurchaseOrder.POID = PurchaseOrderDetail.POID) "
            strSQL = strSQL & " INNER JOIN PurchaseOrderReceived "
            strSQL = strSQL & " ON PurchaseOrderDetail.PODetailID = PurchaseOrderReceived.PODetailID) POR "
            strSQL = strSQL & " ON VendorBill.VendorBillID = POR.VendorBillID"
            If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                strSQL = strSQL & " WHERE POID = '{" & Me.ViewState("POID") & "}' "
            Else
                strSQL = strSQL & " WHERE POID = {guid {" & Me.ViewState("POID") & "}} "
            End If

            ' The ORDER BY sorts the whole union by CreatedOn; payment rows added afterwards by
            ' fp_fillPayments go to the end.
            strSQL = strSQL & " ORDER By CreatedOn;"

        End If

        Try

            ds = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, CShort(PageNumber), 10, 5000, True)

            ' Payment rows are appended to the same table before binding, so they share the grid,
            ' the sort and the per-row handling below.
            If ds IsNot Nothing Then
                'fp_fillPayments and append the expense log entries to above dataset
                fp_fillPayments(ds)
            End If

        Catch ex As Exception
            'Do nothing here
        End Try

        ' If the fetch failed, ds is Nothing and this line throws; the exception reaches the
        ' caller's handler, and the rest of the grid setup is skipped.
        dv = ds.DefaultView
        ' Example: with toggle False, sorting on Date gives "Date ASC" and sets toggle to True, so
        ' the next sort on any column is descending.
        If sortfield <> "" Then
            If toggle Then
                dv.Sort = sortfield & " DESC "
            Else
                dv.Sort = sortfield & " ASC "
            End If
            toggle = Not toggle
        End If

        GridPOHistory.DataSource = dv
        GridPOHistory.DataBind()
        ' After sorting, the view is copied back into ds so that row i of ds matches grid item i
        ' in the loop below.
        ds = dv.ToTable()

        lsSQL = ""
        strPoNumber = ""
        ' When this setting is on, receive links need a count of active rows for this POID with
        ' ApprovalStatus 2; when it is off, they need only that the loaded PO is not inactive.
        Dim lqcheck As Boolean = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False, "")
        Dim dt As DataTable
        ApprovalCountPO = ""
        If lqcheck = True Then

            If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                lsSQL = "SELECT COUNT(*) FROM PurchaseOrder WHERE POID=  '{" & Me.ViewState("POID") & "}' AND IsInActive <> -1 AND ApprovalStatus=2;"
            Else
                lsSQL = "SELECT COUNT(*) FROM PurchaseOrder WHERE POID=  {guid {" & Me.ViewState("POID") & "}} AND IsInActive <> -1 AND ApprovalStatus=2;"
            End If
            ApprovalCountPO = gf_ExecuteQueryScalar(lsSQL, CType(Session("cnGlobal"), OleDbConnection))

        Else
            If Not Me.ViewState("IsPOInActive") Then
                ApprovalCountPO = "1"
            End If

        End If

        ' lsTermID stays Nothing when TermID is missing or empty; concatenating Nothing gives "",
        ' so the links then carry an empty TermID.
        If Not Request.QueryString.Item("TermID") Is Nothing Then
            If Request.QueryString.Item("TermID") <> String.Empty Then
                lsTermID = Request.QueryString.Item("TermID")
            End If
        End If

        For i = 0 To ds.Rows.Count - 1

            ' Dispatch uses the upper-cased Type column, so the "Payment" rows added by
            ' fp_fillPayments match "PAYMENT".
            Dim rowText As String = ds.Rows(i).Item(0).ToString().ToUpper()

            Select Case rowText
                Case "ITEM RECEIVED"

                    strPoNumber = TxtBxAjxListPON.Text.Trim()
                    ' "0" (no approved, active match) or "" (inactive PO with the setting off)
                    ' leave the cell without a click script; any other count, for example "1",
                    ' opens the receive screen for this PO.
                    If ApprovalCountPO <> "0" And ApprovalCountPO <> "" Then
                        GridPOHistory.Items(i).Cells(0).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPOID=" & Me.ViewState("guidPOID") & "&ParamPONUM=" & ds.Rows.Item(i).Item("PONumber").ToString & "&TermID=" & lsTermID & "&RIcaldFrm=POHistry','ReceiveItem','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
                        GridPOHistory.Items(i).Cells(0).ToolTip = "Item Received"
                    Else

                        GridPOHistory.Items(i).Cells(0).ToolTip = "Item Received info is not available. Reason: Either purchase order is inactive or unapproved"

                    End If

                Case "ITEM ORDERED"

                    If ApprovalCountPO <> "0" And ApprovalCountPO <> "" Then
                        GridPOHistory.Items(i).Cells(0).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPOID=" & Me.ViewState("guidPOID") & "&ParamPONUM=" & ds.Rows.Item(i).Item("PONumber").ToString & "&TermID=" & lsTermID & "&RIcaldFrm=POHistry','ReceiveItem','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
                        GridPOHistory.Items(i).Cells(0).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                        GridPOHistory.Items(i).Cells(0).ToolTip = "Item Received"
                    Else
                        GridPOHistory.Items(i).Cells(0).ToolTip = "cannot open receive items screen ,purchase order either inactive or unapproved"
                    End If

                Case "ITEM BILLED"
                    ' For billed rows the ID column holds VendorBillID, which opens that bill in
                    ' the vendor bill screen.
                    GridPOHistory.Items(i).Cells(0).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & ds.Rows.Item(i).Item("ID").ToString & "&VBcaldFrm=POHistry" & "','VendorBills" & "','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1" & "');Nwnd.focus();")
                    GridPOHistory.Items(i).Cells(0).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                    GridPOHistory.Items(i).Cells(0).ToolTip = "Item Invoiced"
                Case "PAYMENT"
                    ' Users without the payment right get an alert on click instead of the payment
                    ' screen.
                    If Session("MainSecurity_PAYMENT") = False Then
                        GridPOHistory.Items(i).Cells(0).Attributes.Add("onclick", "javascript: BRINOMEXShowModalAlert('" & Page.Title & "','You do not have security right to view payment.Please contact your system administrator.');")
                        GridPOHistory.Items(i).Cells(0).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                        GridPOHistory.Items(i).Cells(0).ToolTip = "Payment received for the item"
                    Else
                        ' Column 6 is ItemID, which for payment rows holds the invoice number
                        ' copied in fp_fillPayments.
                        GridPOHistory.Items(i).Cells(0).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=POHistory&pItemID=" & ds.Rows(i)(6).ToString & "','Payments" & "','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1" & "');Nwnd.focus();")
                        GridPOHistory.Items(i).Cells(0).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                        GridPOHistory.Items(i).Cells(0).ToolTip = "Payment received for the item"
                    End If

            End Select
        Next i
        ' An empty grid, including one whose query found nothing, shows the no-history message
        ' instead.
        If GridPOHistory.Items.Count = 0 Then
            txtMsg.Visible = True
        Else
            txtMsg.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Applies the row color theme to the payment rows which have related billed and received rows.
    ''' </summary>
    ''' <param name="dtPOHistory"></param>
    ''' <remarks></remarks>
    Private Sub fp_ApplyGridRowColorTheme(ByVal dtPOHistory As DataTable)

        Dim vQuantityReceived As Double
        Dim vQuantityFinanced As Double
        Dim vRowsSelected As DataRow()

        For i As Integer = 0 To GridPOHistory.Items.Count - 1


            ' Cell text is converted implicitly to Double, so a non-numeric cell in column 4 or 5
            ' throws here.
            vQuantityReceived = GridPOHistory.Items(i).Cells(4).Text.Trim()
            vQuantityFinanced = GridPOHistory.Items(i).Cells(5).Text.Trim()

            If vQuantityReceived <= vQuantityFinanced AndAlso GridPOHistory.Items(i).Cells(0).Text.ToString().ToUpper() = "ITEM RECEIVED" Then

                ' Uses dtPOHistory row i, which assumes the table's rows are in the same order as
                ' the grid items; column 11 supplies the PODetailID for the filter, and a single
                ' matching row selects the billed color.
                vRowsSelected = dtPOHistory.Select("PODetailID = '" & dtPOHistory.Rows(i)(11).ToString() & "' and Type = 'Item Received'")
                If vRowsSelected.Length = 1 Then
                    GridPOHistory.Items(i).ForeColor = gColor_BilledGridRowTextColor
                Else
                    GridPOHistory.Items(i).ForeColor = gColor_DefaultGridRowTextColor
                End If

            ElseIf vQuantityReceived = vQuantityFinanced AndAlso GridPOHistory.Items(i).Cells(0).Text.ToString().ToUpper() = "ITEM BILLED" Then

                vRowsSelected = dtPOHistory.Select("PODetailID = '" & dtPOHistory.Rows(i)(11).ToString() & "' and Type = 'Item Billed'")
                If vRowsSelected.Length = 1 Then
                    GridPOHistory.Items(i).ForeColor = gColor_BilledGridRowTextColor
                Else
                    GridPOHistory.Items(i).ForeColor = gColor_DefaultGridRowTextColor
                End If

            ElseIf vQuantityReceived = vQuantityFinanced AndAlso GridPOHistory.Items(i).Cells(0).Text.ToString().ToUpper() = "PAYMENT" Then

                ' Payment rows take the billed color whenever the two cell values are equal,
                ' without looking up related rows.
                GridPOHistory.Items(i).ForeColor = gColor_BilledGridRowTextColor
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Adds one "Payment" row to dt for each payment applied to an invoice whose transaction came
    ''' from a bill received against this PO. It gathers transaction IDs from TimeEntry and
    ''' ExpenseLog, then matches them against all of TransactionTable.
    ''' </summary>
    Private Sub fp_fillPayments(ByVal dt As DataTable)

        Dim ds As New System.Data.DataSet()
        Dim adapter As New OleDbDataAdapter
        Dim drIB As DataRow
        Dim drIR As DataRow
        Dim drPayment As DataRow
        Dim drTransaction As DataRow
        Dim drPayments As DataRow
        Dim rowsPayemnt As DataRow()
        Dim rowspayments As DataRow()
        Dim drIBPayment() As DataRow
        Dim lqInvoiceTotal As Double
        Dim lqpayTotal As Double

        '1.Get all reciving transactions for PO
        strSQL = "SELECT TransactionID "
        strSQL = strSQL & "FROM TimeEntry "
        strSQL = strSQL & "WHERE VendorBillID IN"
        strSQL = strSQL & " (SELECT PurchaseOrderReceived.VendorBillID "
        strSQL = strSQL & "FROM (PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID ="
        strSQL = strSQL & " PurchaseOrderDetail.POID) INNER JOIN PurchaseOrderReceived ON PurchaseOrderDetail.PODetailID ="

        If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
            strSQL = strSQL & " PurchaseOrderReceived.PODetailID " & "WHERE PurchaseOrder.POID= '{" & Me.ViewState.Item("POID") & "}') " & "AND TimeEntry.TransactionID IS NOT NULL"
        Else
            strSQL = strSQL & " PurchaseOrderReceived.PODetailID " & "WHERE PurchaseOrder.POID= {guid {" & Me.ViewState.Item("POID") & "}}) " & "AND TimeEntry.TransactionID IS NOT NULL"
        End If

        ' GROUP BY leaves each transaction ID once, so one transaction does not create its payment
        ' rows more than once from this table.
        strSQL = strSQL & " GROUP BY TransactionID"

        adapter = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
        ' Each Fill adds its own named table to ds; a DataAdapter opens the connection for the
        ' fill if it was closed and leaves it as it found it.
        adapter.Fill(ds, "TimeEntry")

        '2.Get all Expense log transactions for PO
        strSQL = "SELECT TransactionID "
        strSQL = strSQL & "FROM ExpenseLog "
        strSQL = strSQL & "WHERE VendorBillID IN"
        strSQL = strSQL & " (SELECT PurchaseOrderReceived.VendorBillID "
        strSQL = strSQL & "FROM (PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID ="
        strSQL = strSQL & " PurchaseOrderDetail.POID) INNER JOIN PurchaseOrderReceived ON PurchaseOrderDetail.PODetailID ="

        If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
            strSQL = strSQL & " PurchaseOrderReceived.PODetailID " & "WHERE PurchaseOrder.POID= '{" & Me.ViewState.Item("POID") & "}') " & "AND ExpenseLog.TransactionID IS NOT NULL"
        Else
            strSQL = strSQL & " PurchaseOrderReceived.PODetailID " & "WHERE PurchaseOrder.POID= {guid {" & Me.ViewState.Item("POID") & "}}) " & "AND ExpenseLog.TransactionID IS NOT NULL"
        End If


        strSQL = strSQL & " GROUP BY TransactionID"

        adapter = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
        adapter.Fill(ds, "ExpenseLog")

        '3.Get all the Payment Detail transactions
        strSQL = "SELECT TransactionTable.TransactionID, TransactionTable.TransactionDate AS [Date], TransactionTable.ProjectID AS [Project ID], "
        strSQL = strSQL & "TransactionTable.PayId, TransactionTable.TransactionInvBillAmt, TransactionTable.TransactionInvNum, "
        strSQL = strSQL & "TransactionTable.TransactionPayAmtApplied AS AmtPaid, Payment.PayMemo,Payment.PayID AS PID, Payment.LastUpdated AS CreatedOn FROM TransactionTable LEFT JOIN "
        strSQL = strSQL & "Payment ON TransactionTable.PayID = Payment.PayID ORDER BY TransactionTable.TransactionInvBillAmt DESC"

        adapter = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
        adapter.Fill(ds, "TransactionTable")

        lqInvoiceTotal = 0
        lqpayTotal = 0

        'Reciving transactions -- add the payment rows of the related invoices
        For Each drIR In ds.Tables("TimeEntry").Rows

            rowsPayemnt = ds.Tables("TransactionTable").Select("TransactionID='" & drIR("TransactionID").ToString & "'")
            For Each drTransaction In rowsPayemnt

                ' Collects every row sharing the invoice number; doubling single quotes keeps the
                ' filter literal valid, so O'Neil becomes 'O''Neil'. Rows with a bill amount are
                ' the invoice itself, and rows without one are payments.
                rowspayments = ds.Tables("TransactionTable").Select("TransactionInvNum='" & drTransaction("TransactionInvNum").ToString.Replace("'", "''") & "'")
                For Each drPayments In rowspayments
                    ' Example: invoice INV7 has a row with bill amount 500 and a row with no bill
                    ' amount and AmtPaid 200; the first only sets the running value, and the
                    ' second becomes a Payment row with Units 200 and ItemID INV7.
                    If drPayments("TransactionInvBillAmt") IsNot System.DBNull.Value Then

                        lqInvoiceTotal = drPayments("TransactionInvBillAmt")

                    Else

                        Dim drPayment1 As DataRow
                        ' The new row uses the column names of the grid query, so dt must come
                        ' from fp_fillGrid; POID, PONumber and Memo stay DBNull here.
                        drPayment1 = dt.NewRow
                        drPayment1("Type") = "Payment"
                        drPayment1("Date") = drPayments("Date")
                        drPayment1("ProjectID") = drPayments("Project ID")
                        drPayment1("ItemID") = drPayments("TransactionInvNum")
                        drPayment1("Units") = drPayments("AmtPaid")
                        drPayment1("CreatedOn") = drPayments("CreatedOn")
                        drPayment1("ID") = drPayments("PID")

                        ' If two listed transactions share an invoice number, that invoice's
                        ' payments are added once for each of them.
                        dt.Rows.Add(drPayment1)

                    End If

                Next

            Next

        Next

        'Expense log transactions -- add the payment rows of the related invoices
        For Each drIR In ds.Tables("ExpenseLog").Rows

            ' Same matching as the receiving loop, for transactions recorded in the expense log; a
            ' transaction present in both TimeEntry and ExpenseLog adds its payments twice.
            rowsPayemnt = ds.Tables("TransactionTable").Select("TransactionID='" & drIR("TransactionID").ToString & "'")
            For Each drTransaction In rowsPayemnt

                rowspayments = ds.Tables("TransactionTable").Select("TransactionInvNum='" & drTransaction("TransactionInvNum").ToString.Replace("'", "''") & "'")
                For Each drPayments In rowspayments
                    If drPayments("TransactionInvBillAmt") IsNot System.DBNull.Value Then

                        lqpayTotal = drPayments("TransactionInvBillAmt")

                    Else

                        Dim drPayment1 As DataRow
                        drPayment1 = dt.NewRow
                        drPayment1("Type") = "Payment"
                        drPayment1("Date") = drPayments("Date")
                        drPayment1("ProjectID") = drPayments("Project ID")
                        drPayment1("ItemID") = drPayments("TransactionInvNum")
                        drPayment1("Units") = drPayments("AmtPaid")
                        ' Only this loop copies the payment memo into the Memo column.
                        drPayment1("Memo") = drPayments("PayMemo")
                        drPayment1("CreatedOn") = drPayments("CreatedOn")
                        drPayment1("ID") = drPayments("PID")
                        dt.Rows.Add(drPayment1)

                    End If


                Next

            Next


        Next

    End Sub

#End Region


#Region "Set Custom Values"

    ''' <summary>
    ''' Sets the custom values.
    ''' </summary>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------------------------
    Sub fp_SetControlAttributes()

        ' The list popup gets pShowActiveOnly to match the checkbox; opening it sets
        ' HiddnDoPostBkPONO to 1, so the text box's onfocus handler posts back when focus returns
        ' after a pick.
        If ChkShowActive.Checked = True Then
            ImgListPONOS.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=20&ReqObj=0&reqtextbxName=TxtBxAjxListPON&flts=false&pShowActiveOnly=true','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddnDoPostBkPONO').value=1;")
        Else
            ImgListPONOS.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=20&ReqObj=0&reqtextbxName=TxtBxAjxListPON&flts=false&pShowActiveOnly=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddnDoPostBkPONO').value=1;")
        End If

        TxtBxAjxListPON.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkPONO').value==1) __doPostBack('TxtBxAjxListPON','');")
    End Sub

#End Region


    Protected Sub ChckShowAllPOS_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChkShowActive.CheckedChanged
        Try

            ' Switching to active-only while an inactive PO is loaded saves and clears its number;
            ' switching back with an empty box restores the saved number.
            If ChkShowActive.Checked = True And Me.ViewState("IsPOInActive") = True Then
                Me.ViewState("LastPONumber") = TxtBxAjxListPON.Text
                TxtBxAjxListPON.Text = ""
            ElseIf ChkShowActive.Checked = False AndAlso TxtBxAjxListPON.Text = "" Then
                TxtBxAjxListPON.Text = Me.ViewState("LastPONumber")
            End If
            ' The autocomplete list and popup script are rebuilt to follow the new filter before
            ' the reload.
            Call fp_FillPOAjaxList()
            Call fp_SetControlAttributes()
            Call TxtBxAjxPON_TextChanged(Nothing, Nothing)
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkRefresh.Click

        ' Reloads header and grid from the stored PO id, using the same path as a text change.
        Call TxtBxAjxPON_TextChanged(Nothing, Nothing)


    End Sub
End Class
