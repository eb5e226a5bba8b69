' Builds the lookup data and starting control state that the purchase order page uses when a new
' order is begun. fp_FillActExpItems and fp_FillAjaxControls write provider-specific SQL (Jet uses
' & and iif, otherwise + with ISNULL or coalesce), can narrow rows by the user's EmployeeControl
' entries and saved filter settings, and store the resulting tables in Session. fp_NewMode resets
' the form through fp_isAddNewMode("E"), then fills the PO number and a due date and sets ajax
' attributes. ff_getPONum finds the next PO number not already in use, and fp_fillCombos and
' fp_attribs prepare the ship-to list and the client-side handlers.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Data
Imports System
Imports System.Security.Cryptography

Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits BasePage
    ''' <summary>
    ''' Declared without a type, so it holds the setting string first and later an integer while
    ''' ff_getPONum works out the next number.
    ''' </summary>
    Dim OldPNum

    Protected WithEvents LnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LnlClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSubmit As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblRows As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAddLineItem As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkFilters As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtShipToAjx As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShipAddress As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmbShipTo As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtPODate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDueDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ChkIsActive As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ImgListPONOS As Global.System.Web.UI.WebControls.Image
    Protected WithEvents imgSubmit As Global.System.Web.UI.WebControls.Image
    Protected WithEvents TxtMemmo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkAttachFiles As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents txtUnits As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtrate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtProjectIDajxForPoDet As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtItemIDajxForPoDet As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtDescription As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAmount As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtLineItemMemo As Global.System.Web.UI.WebControls.TextBox


    ''' <summary>
    ''' Unions activities and expenses into one ID column of four parts joined by " |. ": id,
    ''' description, kind ('Service' or 'Expense') and cost, with a null cost shown as 0. For
    ''' example, activity A1 "Design" with no rate becomes "A1 |. Design |. Service |. 0".
    ''' </summary>
    Private Sub fp_FillActExpItems()
        Dim rowfilter As String
        Dim ActivityIDs As String
        Dim ExpensIDs As String
        Dim tduact As New DataTable
        Dim Str As String

        If UCase(Session("gs_DataProvider")) = "JET" Then
            Str = "SELECT Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. ' & 'Service'  & ' |. ' & iif(isnull(Activity.AC_CostRate),'0',Activity.AC_CostRate) as ID FROM Activity "
        Else
            Str = "SELECT Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + 'Service' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Activity.AC_CostRate,0)) as ID FROM Activity  "
        End If

        ' Limits activities to those assigned to the user (ControlType 2) only when the skip flag
        ' is false, security is on and the user is not SUPERVISOR. Single quotes in the user ID
        ' are doubled before it is placed in the literal.
        If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            Str &= " INNER JOIN EmployeeControl ON Activity.ActivityID= EmployeeControl.ControlID "
            Str += " WHERE (EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=2) "
            Str &= "AND (Activity.IsInActive<>-1)"
        Else
            ' Both branches end inside a WHERE clause, so the optional filter below can always
            ' start with AND.
            Str &= "WHERE (Activity.IsInActive<>-1) "
        End If

        ' The setting is read every time but is used only when chkFilters is checked and the value
        ' is non-empty. It is pasted verbatim into IN (...), so it must already be valid list
        ' syntax.
        ActivityIDs = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_FILTERS", "", True, UCase(Session("gs_UserID")))

        If chkFilters.Checked = True Then

            If ActivityIDs <> "" Then
                Str &= " AND Activity.ActivityID IN (" & ActivityIDs & ") "
            End If
        End If
        ' UNION also drops rows that are exactly alike across the two halves.
        Str &= " UNION "

        If UCase(Session("gs_DataProvider")) = "JET" Then
            Str &= "SELECT Expense.ExpID & ' |. ' & Expense.ExpDescription & ' |. ' & 'Expense' & ' |. ' & iif(isnull(Expense.ExpCost),'0',Expense.ExpCost) AS ID  FROM Expense "
        Else
            Str &= "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + 'Expense' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Expense.ExpCost,0)) AS ID  FROM Expense "
        End If
        ' Applies the same conditions as the activity half, but expenses are matched on
        ' ControlType 3.
        If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            Str &= " INNER JOIN EmployeeControl ON Expense.ExpID= EmployeeControl.ControlID "
            Str += " WHERE (EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=3) "
            Str &= "AND  (Expense.IsInActive<>-1) "
        Else
            Str &= "WHERE (Expense.IsInActive<>-1)"
        End If

        ExpensIDs = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EXPENSE_FILTERS", "", True, UCase(Session("gs_UserID")))

        If chkFilters.Checked = True Then

            If ExpensIDs <> "" Then
                Str &= " AND Expense.ExpID IN (" & ExpensIDs & ") "
            End If

        End If

        tduact = mdlGDataAccess.gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), Str, 1, 50, 1000, True)

        ' Replaces any table left in Session by an earlier call.
        Session("ActivityExpenseTableAjx") = tduact

    End Sub
    ''' <summary>
    ''' Order matters: the form is reset before the PO number and due date are filled in, because
    ''' the "E" reset does not touch them. The due date is today plus 30 days, written to Text
    ''' through an implicit conversion to string.
    ''' </summary>
    Sub fp_NewMode()

        ChkIsActive.Attributes.Remove("onclick")
        Session("PODETAILMODE") = ""

        fp_isAddNewMode("E")
        fp_ToggleShipToLabelText()
        TxtPONOAjx.Text = ff_getLastPONum(False)

        txtDueDate.Text = DateAdd(DateInterval.Day, 30, CDate(Today()))
        fp_SetDetailsPanel()
        fp_AllowApprovedEdit(True)
        ViewState("action") = ""
        HideControls("Hide Grid")
        LnlClose.Text = "Close"

        fp_SetAjaxAttributes()

    End Sub
    ''' <summary>
    ''' "E" clears every header and line-item field for a new order and disables actions that need a
    ''' saved PO. "D" shows the attach and history links, hides the PO number box and resets only
    ''' the line-item entry fields. Any other value changes nothing.
    ''' </summary>
    Private Sub fp_isAddNewMode(ByVal sAction As String)

        Select Case sAction
            Case "E"
                chkValidation = 0
                TxtAjxVendor.Focus()
                LnkBtnViewPO.Text = "View Previous POs"
                lnkAttachFiles.Visible = False
                LnkBttnPOhistory.Visible = False
                TxtAjxVendor.ReadOnly = False
                TxtAjxVendor.Text = ""
                txtShipToAjx.Text = ""
                txtShipAddress.Text = ""
                cmbPaymentTerm.SelectedIndex = 0
                ' Index 0 is the row with value 0 that fp_fillCombos builds, the client address
                ' option.
                cmbShipTo.SelectedIndex = 0
                txtPODate.Text = Today
                TxtMemmo.Text = ""
                ChkIsActive.Checked = True

                imgSubmit.Visible = False

                LnkClone.Enabled = False
                lnkSubmit.Enabled = False
                LinkBtnRI.Enabled = False

                ' An empty string enumerates no items, so binding it leaves the grid with no rows.
                GridPODetail.DataSource = ""
                GridPODetail.DataBind()

                TxtPONOAjx.Visible = True
                txtProjectIDajxForPoDet.Text = ""
                txtItemIDajxForPoDet.Text = ""
                chkdServiceOrExp.Checked = False
                TxtDescription.Text = ""
                TxtLineItemMemo.Text = ""
                txtItemIDajxForPoDet.Text = ""
                ' Units 1 and rate 0 give the client-side calcAmount starting values it can
                ' compute from.
                txtUnits.Text = "1"
                txtrate.Text = "0"
                txtAmount.Text = ""

                ChkIsActive.Enabled = True
                ' Save and print availability come straight from Session permission values, not
                ' fixed settings.
                LnkSave.Enabled = Session("giPurchaseOrder_AllowAddNew")
                lnkUpdate.Enabled = False
                lnkAddLineItem.Enabled = False
                lnkDelete.Enabled = False


                lnkPrint.Enabled = Session("giPurchaseOrder_AllowPrint")
                lnkPrintSV1.Enabled = Session("giPurchaseOrder_AllowPrint")
                lnkPrintSV2.Enabled = Session("giPurchaseOrder_AllowPrint")
                lnkPrintSV3.Enabled = Session("giPurchaseOrder_AllowPrint")

                ' These are hidden with CSS instead of Visible=False, so they are still rendered.
                ' The "D" branch does not show them again.
                lblRows.Style.Add("display", "none")
                ddRows.Style.Add("display", "none")

            Case "D"
                LnkBtnViewPO.Text = "Create New PO"
                lnkAttachFiles.Visible = True
                LnkBttnPOhistory.Visible = True
                TxtPONOAjx.Visible = False

                txtProjectIDajxForPoDet.Text = ""
                txtItemIDajxForPoDet.Text = ""
                chkdServiceOrExp.Checked = False
                TxtDescription.Text = ""
                TxtLineItemMemo.Text = ""
                txtItemIDajxForPoDet.Text = ""
                txtUnits.Text = "1"
                txtrate.Text = "0"

        End Select

    End Sub
    ''' <summary>
    ''' Reads LASTPONUM. If it is blank, it stores 1000 and starts at 1001; otherwise it starts at
    ''' the stored value plus 1. It then counts PurchaseOrder rows with that number and steps up
    ''' until none match. For example, stored 1005 with 1006 and 1007 taken returns 1008. Only the
    ''' seed value is written back here, and CInt throws if the setting is not numeric.
    ''' </summary>
    Private Function ff_getPONum() As String
        OldPNum = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "LASTPONUM", " ", False, "")
        If Trim(CStr(OldPNum)) = "" Then
            OldPNum = 1000
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "LASTPONUM", OldPNum, False, "")
            OldPNum += 1
        Else
            OldPNum = CInt(OldPNum) + 1
        End If

        While (True)
            Dim CntStr As String
            Dim _oList As Object

            CntStr = "Select Count(*) from PurchaseOrder where PONumber='" + OldPNum.ToString() + "'"
            _oList = mdlGDataAccess.gf_ExecuteQueryScalar(CntStr, CType(Session("cnGlobal"), OleDbConnection))

            ' An empty scalar result ends the loop the same way a count of 0 does.
            If (_oList.ToString() <> "" And _oList.ToString() <> "0") Then
                OldPNum = CInt(OldPNum) + 1
            Else
                Exit While
            End If

        End While

        Return OldPNum

    End Function
    ''' <summary>
    ''' Fills cmbShipTo from an in-memory table of four choices with values 0 to 3. The first three
    ''' take their text from Session custom labels plus " Address", and 3 is the custom address.
    ''' </summary>
    Private Sub fp_fillCombos()
        Dim sShipTo As Integer
        Dim dr As DataRow
        Dim dt As New datatable
        Dim arrPayments(3) As String

        dt.Columns.Add("ShipTo", Type.GetType("System.String"))
        dt.Columns.Add("Val", Type.GetType("System.Int16"))

        dr = dt.NewRow
        dr("Val") = 0
        dr("ShipTo") = Session("Client_CustomLabel") & " Address"
        dt.Rows.Add(dr)
        dr = dt.NewRow
        dr("Val") = 1
        dr("ShipTo") = Session("ClientCon_CustomLabel") & " Address"
        dt.Rows.Add(dr)
        dr = dt.NewRow
        dr("Val") = 2
        dr("ShipTo") = Session("gs_Project_CusLabels_0") & " Address"
        dt.Rows.Add(dr)
        dr = dt.NewRow
        dr("Val") = 3
        dr("ShipTo") = "Custom Address"
        dt.Rows.Add(dr)

        cmbShipTo.DataValueField = "Val"
        cmbShipTo.DataTextField = "ShipTo"
        cmbShipTo.DataSource = dt
        cmbShipTo.DataBind()

    End Sub
    ''' <summary>
    ''' Attributes.Add with a key that already exists replaces the earlier value. txtAmount
    ''' therefore ends with a single onkeypress and the onblur calcAmount('txtAmount'), while
    ''' txtrate keeps its separate onkeydown.
    ''' </summary>
    Sub fp_attribs()

        '== Purchase order number is in numeric only
        TxtPONOAjx.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtUnits.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtrate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtUnits.Attributes.Add("onblur", "javascript:CheckOverFlow(this);calcAmount();")
        txtrate.Attributes.Add("onblur", "javascript:CheckOverFlow(this);calcAmount('txtrate');")
        txtrate.Attributes.Add("onkeydown", "javascript:catchTab(event)")
        txtAmount.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtAmount.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtAmount.Attributes.Add("onblur", "javascript:calcAmount();")
        txtAmount.Attributes.Add("onblur", "javascript:calcAmount('txtAmount');")
        ' Opens the full PO-number list in divFullList, targeting TxtBxAjxListPON and
        ' HiddenFieldPOID.
        ImgListPONOS.Attributes.Add("onclick", "javascript:GetFullList('txtBx=PONumbersWithID&ReqObj=0&reqtextbxName=TxtBxAjxListPON&flts=false','divFullList','TxtBxAjxListPON',true,'HiddenFieldPOID',1);")

    End Sub
    ''' <summary>
    ''' Selects employees with IsSub = -1 whose Status is null or 'Active', as "EmployeeID |. first
    ''' |. last" sorted by EmployeeID. The result goes to Session("VendorIDsTableAjax"). Any
    ''' exception is swallowed, so on failure that key keeps its previous value.
    ''' </summary>
    Private Sub fp_FillAjaxControls()
        Dim dt As DataTable = Nothing
        Dim _RowFilter As String = String.Empty
        Dim strSel As String = String.Empty

        Try
            Dim Str As String
            Dim VendorIDs As String

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSel = "SELECT EmployeeID + ' |. ' + coalesce(EmpFName,'') + ' |. '  + coalesce(EmpLName,'') as ID"
            Else
                ' The doubled quotes become double-quoted literals in the SQL text, which Jet
                ' accepts as strings. There is no coalesce here, so null names rely on Jet's &
                ' treating null as empty.
                strSel = "SELECT EmployeeID & "" |. "" & EmpFName & "" |. ""  & EmpLName as ID"
            End If

            strSel &= " FROM Employee WHERE ( IsSub = -1 AND (Status IS NULL OR Status='Active')) "

            VendorIDs = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))

            If chkFilters.Checked = True Then

                If VendorIDs <> "" Then
                    ' Filtering uses the EMP_FILTERS setting only when chkFilters is checked and
                    ' the setting is non-empty.
                    strSel &= " AND EmployeeID IN (" & VendorIDs & ") "
                End If
            End If

            strSel &= " ORDER BY EmployeeID;"

            dt = mdlGDataAccess.gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), strSel, 1, 10, 1000, True)

            Session("VendorIDsTableAjax") = dt


        Catch ex As Exception
        Finally
        End Try
    End Sub
End Class
