' Supports the collection invoices page: it colours and links invoice grid rows, opens the column
' chooser, refreshes the list and drives the view-by filter. fp_ApplyColorCode reloads the invoice
' table from session and matches each grid row to a table row through the row number held in cell
' 27. fp_FillFromToCombos fills the view-by list on first load only. It then resets the from/to
' inputs to text boxes whenever the selection changes. The image-button select handler passes
' control straight to the grid's SelectedIndexChanged handler.
Option Strict Off
Option Explicit On
Imports System.Web.UI.WebControls

Partial Public Class CollectionInvoices
    Inherits BasePage

    Private Sub fp_ApplyColorCode()
        ' When a statement fails, control moves on to the next statement, so a bad row or missing
        ' control does not stop the loop.
        On Error Resume Next
        Dim drRows() As DataRow
        Dim lngIndex As Integer
        Dim chkControl As CheckBox
        Dim strInvoiceNo As String
        ' The invoice table is read again from session so that the lookups below match the data
        ' the grid was bound from.
        dtIR = Session("Collection_dtIR")

        For lngIndex = 0 To gridIRCC.Items.Count - 1
            ' Cell 27 holds the row number. For example, text "5" gives the filter "Row=5" and
            ' returns the table row whose Row column is 5.
            drRows = dtIR.Select("Row=" & gridIRCC.Items(lngIndex).Cells(27).Text)
            chkControl = CType(gridIRCC.Items(lngIndex).FindControl("chkIsVoid"), CheckBox)

            ' Void rows get the default text colour. The billed test below runs later, so a billed
            ' row ends up in the billed colour even if it is also void.
            If chkControl.Checked = True Then
                gridIRCC.Items(lngIndex).ForeColor = gColor_DefaultGridRowTextColor
            End If
            ' The journal link is built only when updates are allowed. The project ID comes from
            ' cell 4 and the invoice number from the row's text box. The invoice number is
            ' URL-escaped first, then both values are encoded as JavaScript strings so they fit
            ' inside the quoted window.open argument. Appending "" turns a Nothing value into an
            ' empty string.
            If Session("Collection_AllowUpdate_IR") = True Then
                strInvoiceNo = CType(gridIRCC.Items(lngIndex).FindControl("txtInvoiceNo"), TextBox).Text
                CType(gridIRCC.Items(lngIndex).FindControl("lstProjJournal"), LinkButton).Attributes.Add("href", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & _
                                                                                System.Web.HttpUtility.JavaScriptStringEncode(gridIRCC.Items(lngIndex).Cells(4).Text) & "&jLinkID=" & System.Web.HttpUtility.JavaScriptStringEncode(Uri.EscapeDataString(strInvoiceNo & "")) & "&JType=2" & "','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=980,height=260,scrollbars=0,resizable=0');Nwnd.focus();")
            End If
            ' The length check covers grid rows that match no table row. A value of "B" in
            ' TransactionInvSendBill marks the row as billed.
            If drRows.Length > 0 AndAlso drRows(0)("TransactionInvSendBill") & "" = "B" Then
                gridIRCC.Items(lngIndex).ForeColor = gColor_BilledGridRowTextColor
                ' When editing of posted invoices is not allowed, the link is disabled and its
                ' href removed, which overrides any href added above.
                If Session("Collection_AllowEditingOfPostedInvoice") = False Then
                    CType(gridIRCC.Items(lngIndex).FindControl("lstProjJournal"), LinkButton).Enabled = False

                    CType(gridIRCC.Items(lngIndex).FindControl("lstProjJournal"), LinkButton).Attributes.Remove("href")
                End If
            End If
        Next lngIndex
    End Sub

    ''' <summary>
    ''' The image button acts as the row's select box. NamingContainer is the DataGridItem that
    ''' holds it, and setting SelectedIndex before the direct call lets the handler see the row as
    ''' selected.
    ''' </summary>
    Protected Sub chkSelect_Clicked(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim chkSel As ImageButton
        Dim DDitem As DataGridItem
        Dim DDindex


        chkSel = CType(sender, ImageButton)
        DDitem = chkSel.NamingContainer
        DDindex = DDitem.ItemIndex
        gridIRCC.SelectedIndex = DDindex
        gridIRCC_SelectedIndexChanged(DDitem, Nothing)
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        ' The current display settings are saved first, and then the invoices are retrieved again.
        fp_SaveDisplaySettings()
        fp_RetrieveInvoices(False)
    End Sub

    ''' <summary>
    ''' Builds a pipe-delimited list of header texts for the columns the chooser may show or hide,
    ''' for example "A|B|", with a trailing pipe. Columns 1, 11 to 31, 34 to 36 and 40 are left out.
    ''' </summary>
    Protected Sub lnkColChooser_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkColChooser.Click
        Dim strColumnList As String
        strColumnList = ""
        strColumnList = gridIRCC.Columns(0).HeaderText & "|"
        strColumnList = strColumnList & gridIRCC.Columns(2).HeaderText & "|"
        strColumnList = strColumnList & gridIRCC.Columns(3).HeaderText & "|"
        strColumnList = strColumnList & gridIRCC.Columns(4).HeaderText & "|"
        strColumnList = strColumnList & gridIRCC.Columns(5).HeaderText & "|"
        strColumnList = strColumnList & gridIRCC.Columns(6).HeaderText & "|"
        strColumnList = strColumnList & gridIRCC.Columns(7).HeaderText & "|"
        strColumnList = strColumnList & gridIRCC.Columns(8).HeaderText & "|"
        strColumnList = strColumnList & gridIRCC.Columns(9).HeaderText & "|"
        strColumnList = strColumnList & gridIRCC.Columns(10).HeaderText & "|"
        strColumnList = strColumnList & gridIRCC.Columns(32).HeaderText & "|"
        strColumnList = strColumnList & gridIRCC.Columns(33).HeaderText & "|"
        strColumnList = strColumnList & gridIRCC.Columns(37).HeaderText & "|"
        strColumnList = strColumnList & gridIRCC.Columns(38).HeaderText & "|"
        strColumnList = strColumnList & gridIRCC.Columns(39).HeaderText & "|"
        strColumnList = strColumnList & gridIRCC.Columns(41).HeaderText & "|"

        gp_OpenColumnChooser(gridIRCC, Session, Page, "CollectionInvoices", "", strColumnList, 650)

    End Sub
    Private Sub fp_FillViewByCombo()

        ' An upper bound of 5 gives six entries. Each text must match one Case in
        ' fp_FillFromToCombos for that view to load its table.
        Dim strItems(5) As String

        strItems(0) = Session("Client_CustomLabel")
        strItems(1) = Session("gs_Project_CusLabels_0")
        strItems(2) = Session("Client_CustomLabel") & " Manager"
        strItems(3) = Session("gs_Project_CusLabels_0") & " Manager"
        strItems(4) = Session("Client_CustomLabel") & " Group"
        strItems(5) = Session("gs_Project_CusLabels_0") & " Group"
        cmbViewBy.DataSource = strItems
        cmbViewBy.DataBind()

    End Sub
    ''' <summary>
    ''' Rebuilds the from/to inputs for the new view, then applies the list attributes.
    ''' </summary>
    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        'Fill the ComboBoxes
        fp_FillFromToCombos()

        fp_setListAttributes()
    End Sub
    Private Sub fp_FillFromToCombos()

        Dim blnUseGlobalTable As Boolean
        Dim dtPSUsers As New DataTable
        Dim dtProjects As New DataTable
        Dim strViewBy As String

        Try
            'Fill the ViewBy combobox only for the first time
            If Not IsPostBack Then
                fp_FillViewByCombo()
            End If

            ' If no item is selected, SelectedItem is Nothing. The exception is then swallowed by
            ' the empty Catch, and the inputs are not reset.
            strViewBy = cmbViewBy.SelectedItem.Text

            cmbFrom.DataValueField = "ID"
            cmbFrom.DataTextField = "ID"
            cmbTo.DataValueField = "ID"
            cmbTo.DataTextField = "ID"

            'DISPLAY FOR CLIENT
            'Setting blnUseGlobalTable=False (To enable the program to empty the initial There No Value) 
            blnUseGlobalTable = False
            ' The Cases compare against labels read from session at run time. The client and
            ' project views pass False for the global-table flag, while the manager and group
            ' views pass True. If two labels happen to be equal, the first matching Case wins.
            Select Case strViewBy
                Case Session("Client_CustomLabel")
                    'Display only Financial Entities that exist in Client table
                    dtPSUsers = ff_Build_ddTables("Client", blnUseGlobalTable, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"))

                    'DISPLAY FOR PROJECT
                    'Setting blnUseGlobalTable=False (To enable the program to empty the initial There No Value) 
                    'Description: modified the code in order to set the blnUseGlobalTable to false.
                Case Session("gs_Project_CusLabels_0")

                    'Display only Projects that exist in Project table
                    dtPSUsers = ff_Build_ddTables("Project", blnUseGlobalTable, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"))

                    'DISPLAY FOR PS Manager
                Case Session("gs_Project_CusLabels_0") & " Manager"
                    'Display only Financial Entities that exist in PS User table

                    dtPSUsers = ff_Build_ddTables("Project Manager", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"))

                    'DISPLAY FOR BILL Manager
                Case Session("Client_CustomLabel") & " Manager"
                    'Display only Financial Entities that exist in Client Users table
                    dtPSUsers = ff_Build_ddTables("Client Manager", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"))

                    'DISPLAY FOR Client Group
                Case Session("Client_CustomLabel") & " Group"
                    'Display only Financial Entities that exist in Client Users table
                    dtPSUsers = ff_Build_ddTables("Client Group", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"))

                    'DISPLAY FOR PS Group
                Case Session("gs_Project_CusLabels_0") & " Group"
                    'Display only Financial Entities that exist in PS User Group table
                    dtPSUsers = ff_Build_ddTables("Project Group", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"))

            End Select

            ' Whatever the view, the filter switches to free-text boxes with list icons. The
            ' combos are hidden and emptied, and their selection is cleared to -1.
            txtTo.Visible = True
            txtFrom.Visible = True
            cmbFrom.Visible = False
            cmbTo.Visible = False
            imgListFrom.Visible = True
            imgListTo.Visible = True
            cmbFrom.Items.Clear()
            cmbTo.Items.Clear()


            cmbFrom.SelectedIndex = -1
            cmbTo.SelectedIndex = -1
            txtFrom.Focus()


        Catch ex As Exception
        End Try


    End Sub


End Class
