' Handles the new, save and delete actions of an expense-entry page. The new action clears the
' entry form and the per-entry Session keys, then sets defaults and field visibility from Session
' flags and settings. The charge amount is worked out from units, cost, purchase tax, markup and
' up to three tax rates, and is written back to the form. Saving passes True or False depending on
' whether the entry ID box is filled. Deleting loads every ExpenseLog row, checks each ticked grid
' row against permission, date and link rules, and deletes only the rows that pass, then shows one
' message for the batch.
Imports System.Data.OleDb
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports MeldaZa.EvoW.AjaxFramework.Data.DataAccess
Imports BQTimeLock2015Netx64

Partial Public Class EL1
    Inherits BasePage
    Implements System.Web.UI.ICallbackEventHandler

#Region "Declarations "
    Protected WithEvents lnkWorkFlow As LinkButton
    Protected WithEvents lnkAttachFiles As LinkButton
    Protected WithEvents txtProjectName As TextBox
    Protected WithEvents txtClass As TextBox
    Protected WithEvents txtClassification As TextBox
    Protected WithEvents txtddMonthPaid As TextBox
    Protected WithEvents chkPaid As CheckBox
    Protected WithEvents TxtCstm1 As TextBox
    Protected WithEvents TxtCstm2 As TextBox
    Protected WithEvents TxtCstm3 As TextBox
    Protected WithEvents TxtCstm4 As TextBox
    Protected WithEvents TxtCstm5 As TextBox
    Protected WithEvents TxtCstm6 As TextBox
    Protected WithEvents chkSubmit As CheckBox
    Protected WithEvents chkELXtra As CheckBox
    Protected WithEvents chkFlag2 As CheckBox
    Protected WithEvents chkFlag3 As CheckBox
    Protected WithEvents lblVB As Label
    Protected WithEvents imgVB As Image
    Protected WithEvents txtMsg As HtmlGenericControl
    ''' <summary>
    ''' Holds the ID of the entry being edited; lnkSave_Click treats an empty value as a new entry,
    ''' and fp_NewEL clears it.
    ''' </summary>
    Protected WithEvents txtELID As TextBox
    ''' <summary>
    ''' Reset to False by fp_NewEL whenever the form is cleared for a new entry.
    ''' </summary>
    Protected WithEvents hdnIsLocked As HiddenField
    ''' <summary>
    ''' These hidden values, except the billed flag, are emptied by fp_NewEL so no figures from a
    ''' previously loaded entry carry over.
    ''' </summary>
    Protected WithEvents hdnActualMU As HiddenField
    Protected WithEvents hdnActualUnits As HiddenField
    Protected WithEvents hdnActualForeignAmount As HiddenField
    Protected WithEvents hdnActualChargeAmt As HiddenField
    Protected WithEvents hdnActualForeignCost As HiddenField
    ''' <summary>
    ''' Set to "False" by lnkNew_Click before the form is reset.
    ''' </summary>
    Protected WithEvents hdnisBilledSelected As HiddenField
#End Region

#Region "Calculation Functions"


    ''' <summary>
    ''' Looks up the stored cost of one expense type and returns it as a Double. Apostrophes in the
    ''' ID are doubled before being embedded, so an ID like O'B is sent as 'O''B'. It also writes
    ''' the cost into txtCost, which fp_CalcELChgAmt later reads.
    ''' </summary>
    Private Function ff_GetRatesFromExpenseTable(ByVal pExpenseID As String) As Double

        Dim dCost As Double
        Dim sSql As String
        Dim sExpCost As String
        sSql = "SELECT ExpCost FROM Expense WHERE ExpID = '" + pExpenseID.Trim.Replace("'", "''") + "';"

        sExpCost = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
        ' A missing row comes back as an empty string, and it is turned into "0" so the CDec
        ' conversion below does not throw.
        If sExpCost = "" Then
            sExpCost = "0"
        End If
        dCost = Convert.ToDouble(CDec(sExpCost))

        txtCost.Text = CStr(dCost)

        Return (dCost)
    End Function

#End Region

    ''' <summary>
    ''' Computes the charge for the entry from the form boxes and writes it into txtchgAmt. It also
    ''' returns the charge. Empty boxes are given default values and written back. Each stage is
    ''' rounded to gs_DecimalPlaces and then read back from the text box, so the next stage works on
    ''' the rounded figure. On any exception an alert shows the message and the function returns 0.
    ''' </summary>
    Private Function fp_CalcELChgAmt() As Double
        Dim sTextVal As String
        Dim sMsg As String
        Dim dUnits As Double
        Dim dCost As Double
        Dim dMarkUp As Double
        Dim dChgAmt As Decimal
        Dim bBillable As Boolean

        Dim dCostAmt As Decimal
        Dim dTotAmt As Decimal
        Dim dTax1Rate As Double
        Dim dTax2Rate As Double
        Dim dTax3Rate As Double
        Dim bTaxableFlag As Short
        Dim dPurchaseTaxRate As Double

        Dim dTax1Amt As Decimal
        Dim dTax2Amt As Decimal
        Dim dTax3Amt As Decimal

        Try
#Region "Get Units Value from Text Box"
            ' An empty units box counts as 1 and is filled with "1", so a cost alone gives a
            ' one-unit charge.
            sTextVal = txtUnits.Text
            If (sTextVal = "") Then
                txtUnits.Text = "1"
                dUnits = 1
            Else
                dUnits = CDbl(sTextVal)
            End If
#End Region
#Region "Get the Cost Value from Text Box"
            sTextVal = txtCost.Text.Trim
            If (sTextVal = "") Then
                txtCost.Text = CStr(0)
                dCost = 0
            Else
                dCost = CDbl(sTextVal)
            End If
#End Region
#Region "Get Mark Up Value from Text Box"
            sTextVal = txtMU.Text
            If (sTextVal = "") Then
                txtMU.Text = CStr(0)
                dMarkUp = 0
            Else
                ' Val only accepts a period as the decimal point, so the local separator is
                ' swapped first. With a comma separator, "15,5" becomes "15.5" and a markup
                ' fraction of 0.155.
                sTextVal = sTextVal.Replace(gs_DecimalSeperator, ".")
                dMarkUp = CDbl(Val(sTextVal)) * 0.01
            End If
#End Region
#Region "Get the Charge Amt Value from Text Box"
            sTextVal = txtchgAmt.Text.Trim
            If (sTextVal = "") Then
                txtchgAmt.Text = CStr(0)
                dChgAmt = 0
            Else
                dChgAmt = CDec(sTextVal)
            End If
#End Region
#Region "Get Billable Status from Cell Value"
            bBillable = chkBillable.Checked
#End Region
#Region "Determine Taxable Flag"

            ' Tax boxes hold percentages, and each is turned into a fraction, so "5" gives 0.05.
            ' Empty boxes become 0.
            sTextVal = txtELTax1.Text
            If (sTextVal = "") Then
                txtELTax1.Text = "0"
                dTax1Rate = 0
            Else
                dTax1Rate = CDbl(sTextVal) * 0.01
            End If

            sTextVal = txtELTax2.Text
            If (sTextVal = "") Then
                txtELTax2.Text = "0"
                dTax2Rate = 0
            Else
                dTax2Rate = CDbl(sTextVal) * 0.01
            End If

            sTextVal = txtELTax3.Text
            If (sTextVal = "") Then
                txtELTax3.Text = "0"
                dTax3Rate = 0
            Else
                dTax3Rate = CDbl(sTextVal) * 0.01
            End If

            ' -1 is the VB True value. Any nonzero rate marks the entry as taxable.
            If dTax1Rate = 0 And dTax2Rate = 0 And dTax3Rate = 0 Then
                bTaxableFlag = 0
            Else
                bTaxableFlag = -1
            End If

            dPurchaseTaxRate = 0
            ' An empty purchase tax box is written as 0 so the CDbl on the next line always has a
            ' number to parse.
            If txtELPurchaseTaxRate.Text.Trim = "" Then
                txtELPurchaseTaxRate.Text = 0
                dPurchaseTaxRate = 0
            End If
            dPurchaseTaxRate = CDbl(txtELPurchaseTaxRate.Text.Trim)

            ' Removes purchase tax from the gross cost. Cost 10, 3 units and purchase tax 5 give
            ' 30 / 1.05 = 28.5714, which is 28.57 at two decimal places.
            dCostAmt = CDec(dCost * dUnits) / (1 + dPurchaseTaxRate / 100)
            txtchgAmt.Text = Math.Round(dCostAmt, gs_DecimalPlaces, MidpointRounding.AwayFromZero)

            ' Markup is applied to the rounded cost read back from the box. 28.57 with markup 10
            ' gives 28.57 * 1.1 = 31.427, which shows as 31.43.
            dCostAmt = txtchgAmt.Text
            dTotAmt = dCostAmt * (1 + dMarkUp)
            txtchgAmt.Text = Math.Round(dTotAmt, gs_DecimalPlaces, MidpointRounding.AwayFromZero)

#End Region

            ' The three tax rates are added together and applied once to the marked-up total.
            ' 31.43 * (0.05 + 0.02) = 2.2001, giving 33.6301 and so 33.63.
            dTotAmt = txtchgAmt.Text
            If bTaxableFlag = 0 Then
                dTax1Amt = CDbl(0)
                dChgAmt = dTotAmt
            Else
                dTax1Amt = dTotAmt * (dTax1Rate + dTax2Rate + dTax3Rate)
                dChgAmt = dTotAmt + dTax1Amt
                dChgAmt = Math.Round(dChgAmt, gs_DecimalPlaces, MidpointRounding.AwayFromZero)
                txtchgAmt.Text = Math.Round(dChgAmt, gs_DecimalPlaces, MidpointRounding.AwayFromZero)
            End If

            ' In the non-taxable branch this writes back the rounded marked-up total unchanged.
            txtchgAmt.Text = dChgAmt
            Return CDbl(dChgAmt)

        Catch ex As Exception
            Alert.Show(ex.Message, "", False, "", Me.Page.Title)
        End Try

    End Function

    ''' <summary>
    ''' Puts the page into new-entry mode. It clears every input and the per-entry Session keys,
    ''' then applies defaults: one unit, billable ticked, zero tax rates, first currency and
    ''' multiplier 1. It also applies security and fills the project name when the view-by choice
    ''' allows it. It sets memo and classification defaults, so the form is ready before
    ''' lnkSave_Click sends it to fp_updateEL(False).
    ''' </summary>
    Private Sub fp_NewEL()

        Dim sSql As String
        Dim dCost As Double
        Dim bAllowEntryWithoutCost As Boolean
        Dim bConfirmed As Boolean = False

        ' A new entry is not linked to a payables bill and starts from an original total of "0".
        ViewState("ELLinkedToAP") = False
        Session("ELOriginalTotalAmount") = "0"
        'Disable callback from onchange events for controls

        Session("LastAjaxSenderID") = Nothing
        Session("LastAjaxEmployeeID") = Nothing
        Session("LastAjaxProjectID") = Nothing
        Session("LastAjaxFilterOn") = Nothing
        Session("LastAjaxExpenseID") = Nothing

        Session("ViewMode") = "New"
        txtMsg.Style.Add("display", "none")
        fp_LockForEdit(False)
        fp_HideEditPanel(False)
        txtEmpProj2.Text = String.Empty
        txtProjectName.Text = String.Empty
        txtExpense.Text = String.Empty


        txtELDescription.Text = ""
        txtELPurchaseTaxRate.Text = ""
        txtCostAmt.Text = ""
        txtUnits.Text = "1"
        txtCost.Text = ""
        txtMU.Text = ""
        txtchgAmt.Text = ""
        txtELTax1.Text = "0"
        txtELTax2.Text = "0"
        txtELTax3.Text = "0"


        chkSubmit.Checked = False
        chkApproved.Checked = False
        chkELXtra.Checked = False
        chkPaid.Checked = False


        txtELMemo.Text = ""
        txtELID.Text = ""

        hdnActualChargeAmt.Value = ""    'Resetting the hidden fields
        hdnActualForeignAmount.Value = ""
        hdnActualForeignCost.Value = ""
        hdnActualMU.Value = ""
        hdnActualUnits.Value = ""


        TxtCstm1.Text = ""
        TxtCstm2.Text = ""
        TxtCstm3.Text = ""
        TxtCstm4.Text = ""
        TxtCstm5.Text = ""
        TxtCstm6.Text = ""
        txtClass.Text = ""
        txtClassification.Text = ""

        ' Save is enabled before fp_SetSecurity runs, so the security call has the final say on
        ' it. New is re-enabled after that call and so stays enabled whatever the call sets.
        lnkSave.Enabled = True
        chkBillable.Checked = True
        fp_SetSecurity()

        lnkNew.Enabled = True

        ' For view-by indexes 0 and 2 the project name stays blank. Otherwise txtProjectName was
        ' cleared above, so the lookup runs whenever txtEmpProj holds a project ID.
        If (cmbViewBy.SelectedIndex = 0) Or (cmbViewBy.SelectedIndex = 2) Then
            txtProjectName.Text = ""
        Else

            If txtEmpProj.Text.Trim <> "" And txtProjectName.Text.Trim = "" Then
                sSql = "SELECT ProjectName FROM Project WHERE ProjectID = '" & txtEmpProj.Text.Trim.Replace("'", "''") & "';"
                txtProjectName.Text = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

            End If
        End If


        ' Each tax box is either shown with "0" or hidden. A hidden box keeps the "0" set earlier,
        ' so fp_CalcELChgAmt treats that rate as zero.
        If Session("ShowTax1FieldforEE") = True Then
            txtELTax1.Text = "0"
            txtELTax1.Style.Add("display", "block")
            txtELTax1.Style.Add("visibility", "visible")
            lblELTax1.Visible = True
        Else
            txtELTax1.Style.Add("display", "none")
            txtELTax1.Style.Add("visibility", "hidden")
            lblELTax1.Visible = False
        End If
        If Session("ShowTax2FieldforEE") = True Then
            txtELTax2.Text = "0"
            txtELTax2.Style.Add("display", "block")
            txtELTax2.Style.Add("visibility", "visible")
            lblELTax2.Visible = True
        Else
            txtELTax2.Style.Add("display", "none")
            txtELTax2.Style.Add("visibility", "hidden")
            lblELTax2.Visible = False
        End If
        If Session("ShowTax3FieldforEE") = True Then
            txtELTax3.Text = "0"
            txtELTax3.Style.Add("display", "block")
            txtELTax3.Style.Add("visibility", "visible")
            lblELTax3.Visible = True
        Else
            txtELTax3.Style.Add("display", "none")
            txtELTax3.Style.Add("visibility", "hidden")
            lblELTax3.Visible = False
        End If

        ' Removing these keys ensures nothing from a previously edited entry is left in Session
        ' for the new one.
        Session.Remove("PreviousEmpID")
        Session.Remove("PreviousExpID")
        Session.Remove("PreviousELUnits")
        Session.Remove("PreviousELCost")
        Session.Remove("PreviousMarkUP")

        ' The returned values become Boolean by VB rules, so -1 gives a ticked box and 0 an
        ' unticked one. The invoice memo is passed "-1" and the journal memo "0".
        chkShowELMemoOnInvoice.Checked = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")
        chkShowELMemoOnJournal.Checked = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")

        imgVB.Visible = False
        lblVB.Visible = False
        imgVB.Attributes.Remove("onclick")
        chkFlag1.Checked = False
        chkFlag2.Checked = False
        chkFlag3.Checked = False

        lnkAttachFiles.Visible = False
        lnkWorkFlow.Visible = False

        fp_PopulateClassification()

        hdnIsLocked.Value = False

        txtForeignCost.Text = ""
        txtForeignAmount.Text = ""
        ' The currency goes back to the first list item with a multiplier of 1, and the foreign
        ' amounts are cleared to match.
        ddELCurrency.SelectedIndex = 0
        txtCurrencyMultiplier.Text = 1
        txtddMonthPaid.Text = ""
    End Sub

    ''' <summary>
    ''' Resets the form for a new entry. It then registers a startup script that calls the client
    ''' function disableElementsOnBilledEntry with 'EnableAllControls' after the page loads.
    ''' </summary>
    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkNew.Click
        hdnisBilledSelected.Value = "False"
        fp_NewEL()
        Page.ClientScript.RegisterStartupScript(GetType(EL1), "Alert1Message", "<script language=Javascript>disableElementsOnBilledEntry('EnableAllControls'); </script>")
    End Sub

    ''' <summary>
    ''' An empty ID box means fp_updateEL is called with False; a filled box means it is called with
    ''' True.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click
        If txtELID.Text = "" Then
            fp_updateEL(False)
        Else
            fp_updateEL(True)
        End If

    End Sub
    ''' <summary>
    ''' Stores the return URL and saves display settings before redirecting, because
    ''' Response.Redirect ends the current request. View-by indexes 0 and 2 lead to the project
    ''' filter page here; LnkEmpProjFilters_Click maps them the other way round.
    ''' </summary>
    Private Sub lnkEmpProj2Filters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkEmpProj2Filters.Click

        Session("ReturnURL") = "TimeExpense/EL1.aspx"
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            fp_SaveDisplaySettings()
            Response.Redirect("../Filters/FilterPageProjectBI.aspx")
        Else
            fp_SaveDisplaySettings()
            Response.Redirect("../Filters/FilterPageEmployee.aspx")
        End If

    End Sub

    ''' <summary>
    ''' Mirror of lnkEmpProj2Filters_Click: view-by indexes 0 and 2 go to the employee filter page,
    ''' and the other indexes go to the project filter page.
    ''' </summary>
    Private Sub LnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkEmpProjFilters.Click

        Session("ReturnURL") = "TimeExpense/EL1.aspx"
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            fp_SaveDisplaySettings()
            Response.Redirect("../Filters/FilterPageEmployee.aspx")
        Else
            fp_SaveDisplaySettings()
            Response.Redirect("../Filters/FilterPageProjectBI.aspx")
        End If

    End Sub

    Private Sub lnkExpenseFilters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkExpenseFilters.Click

        Session("ReturnURL") = "TimeExpense/EL1.aspx"
        fp_SaveDisplaySettings()
        Response.Redirect("../Filters/FilterPageExpense.aspx")

    End Sub

    ''' <summary>
    ''' On Error Resume Next lets any error while copying the IDs be skipped without stopping the
    ''' postback.
    ''' </summary>
    Private Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkFilters.CheckedChanged
        On Error Resume Next

        Dim bpreviousFilterValue As Boolean
        bpreviousFilterValue = chkFilters.Checked


        fp_GetCurrentIDs()


    End Sub

    ''' <summary>
    ''' Copies the current project, employee and expense IDs from Session into the matching "Last"
    ''' keys.
    ''' </summary>
    Private Sub fp_GetCurrentIDs()

        Session("EL_LastProjectID") = Session("EL_CurrentProjectID")
        Session("EL_LastEmployeeID") = Session("EL_CurrentEmployeeID")
        Session("EL_LastExpenseID") = Session("EL_CurrentExpenseID")

    End Sub
    ''' <summary>
    ''' The edit panel is hidden after the delete attempt, whatever the outcome.
    ''' </summary>
    Private Sub lnkDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkDelete.Click

        fp_DeleteEL()

        fp_HideEditPanel(True)

    End Sub
    ''' <summary>
    ''' Deletes the entries ticked in the grid. Every ExpenseLog row is loaded once, and each ticked
    ''' ID goes through a chain of checks. The first failing check sets bNotDeleted and moves on to
    ''' the next ID. Passing rows have their reimbursable bill link handled, are deleted, logged in
    ''' history and removed from workflow. One alert or success message then covers the whole batch.
    ''' </summary>
    Private Sub fp_DeleteEL()

        Dim rowItem As DataGridItem
        Dim chkDelete As CheckBox
        Dim dt As DataTable
        Dim dr() As DataRow
        Dim dELDate As Date

        Dim iCtr As Integer
        Dim iItemCounter As Integer
        Dim bNotDeleted As Boolean

        Dim vaReturnValue() As String

        Dim msg As String = String.Empty
        Dim sTranID As String = ""
        Dim errcode As Short = 0
        Dim iReturn As Short
        Dim sGUIDS() As String
        Dim isSystem As Short

        bNotDeleted = False


        dt = New DataTable
        Dim sSql As String
        Dim i As Integer, sELIDList() As String, ELIDs As ArrayList


        Dim bLinkedToAP As Boolean
        Dim bTmp As Boolean

        sSql = ""
        ' The LEFT JOIN keeps entries with no vendor bill; for those, VendorBillID and IsSystem
        ' are DBNull.
        sSql = "SELECT ELID, ELDate, ProjectID, EmployeeID, ExpID, ELUnits, ELCost, ELDescription, ELChgAmt, ELBillable, ELPosted, ELBilled, ELMemoFlag, ExpenseLog.VendorBillID, ExpenseLog.CreatedOn,ExpenseLog.ApprovalStatus,VendorBill.IsSystem FROM ExpenseLog LEFT JOIN VendorBill ON VendorBill.VendorBillID = ExpenseLog.VendorBillID ;"

        Try
            dt = gf_GetDataTable2(Session("cnGlobal"), sSql, True)

            If gridEL.Items.Count > 0 Then
                If gridEL.SelectedItem Is Nothing Then
                    gridEL.SelectedIndex = 0
                End If
            End If

            iItemCounter = 0

            ' Sized for every grid row, then trimmed to the number ticked. With 5 rows and 2
            ' ticked, the array ends with length 2. With none ticked it ends empty and the alert
            ' below is shown.
            ReDim sELIDList(gridEL.Items.Count - 1)

            For Each rowItem In gridEL.Items

                ' The tick box is expected as control 1 in cell 1, and the entry ID as the text of
                ' cell 2.
                chkDelete = rowItem.Cells(1).Controls(1)
                If chkDelete.Checked = True Then
                    sELIDList(iItemCounter) = rowItem.Cells(2).Text
                    iItemCounter = iItemCounter + 1
                End If

            Next
            ReDim Preserve sELIDList(iItemCounter - 1)

            If sELIDList.Length < 1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('None of the expense records have been selected for deletion.'); </script>")
                Exit Sub
            Else

                iCtr = 0
                For Each dTmp As String In sELIDList
                    sTranID = dTmp

                    iCtr = iCtr + 1
                    ' An ID with no matching row in the loaded table is skipped without setting
                    ' bNotDeleted.
                    dr = dt.Select("ELID='" & sTranID.ToString & "'")
                    If dr.Length > 0 Then ' Only one row is always selected for deletion
                        ' Entries marked "P" or "B" are kept unless Session allows editing billed
                        ' entries.
                        If Not IsDBNull(dr(0).Item("ELBilled")) Then
                            If (Session("gi_ELAllowBilledEdit") = False) AndAlso (dr(0).Item("ELBilled") = "P" Or dr(0).Item("ELBilled") = "B") Then
                                bNotDeleted = True
                                Continue For
                            End If
                        End If

                        ' A posted entry is kept unless posted editing is allowed. The AndAlso
                        ' means a posted entry with a null ELBilled is not held back by this
                        ' check.
                        If dr(0).Item("ELPosted") = True Then
                            If (Not IsDBNull(dr(0).Item("ELBilled"))) AndAlso (dr(0).Item("ELBilled") <> "P" And dr(0).Item("ELBilled") <> "B") Then
                                If Session("gi_ELAllowPostedEdit") = False Then
                                    bNotDeleted = True
                                    Continue For
                                End If
                            End If
                        End If

                        ' A payables-linked entry is kept when its bill has an IsSystem value
                        ' other than -1.
                        If Not IsDBNull(dr(0).Item("VendorBillID")) Then 'A.P. Linked
                            If Not IsDBNull(dr(0).Item("IsSystem")) Then
                                If dr(0).Item("VendorBillID") IsNot String.Empty Then
                                    If dr(0).Item("IsSystem") <> -1 Then
                                        bNotDeleted = True
                                        Continue For
                                    End If
                                End If
                            End If
                        End If

                        ' When ELDate is null, dELDate keeps the earliest Date value. The
                        ' closing-date test below then holds the entry back whenever a closing
                        ' date is set.
                        If Not IsDBNull(dr(0).Item("ELDate")) Then
                            dELDate = dr(0).Item("ELDate")
                        End If

                        ' Entries dated on or before the closing date are kept.
                        If Not Session("gs_ClosingDate") Is Nothing Then
                            If Session("gs_ClosingDate").ToString.Trim <> "" Then
                                If dELDate <= CDate(Session("gs_ClosingDate")) Then
                                    bNotDeleted = True
                                    Continue For
                                End If
                            End If
                        End If

                        ' The day count is positive for past entries and negative for future ones.
                        ' An entry 10 days old with DATE_ENT_OLDER_EXP at 7 is kept. An entry 3
                        ' days ahead gives -3, which is compared with DATE_ENT_GREATER_EXP.
                        Dim iDiff As Integer = CInt(DateDiff(DateInterval.Day, dELDate, CDate(Now.ToShortDateString)))
                        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
                            Dim iTmp As Integer = Session("DATE_ENT_OLDER_EXP")
                            Dim iTmp1 As Integer = Session("DATE_ENT_GREATER_EXP")
                            Select Case iDiff
                                Case Is = 0 ' entry being done for the same date
                                Case Is > 0 ' entry being done past the date
                                    If iDiff > iTmp Then
                                        bNotDeleted = True
                                        Continue For
                                    End If
                                Case Is < 0 ' entry being done for the future
                                    If (0 - iDiff) > iTmp1 Then
                                        bNotDeleted = True
                                        Continue For
                                    End If
                            End Select
                        End If

                        ' Under either flag, only the user's own entries can be deleted. Appending
                        ' "" turns a null EmployeeID into an empty string before the comparison.
                        If (ViewState("DCAA_Compliant") = True Or Session("giEL_SelfEditingOnly") = True) AndAlso (Session("gs_UserID") <> dr(0).Item("EmployeeID") & "") Then
                            bNotDeleted = True
                            Continue For
                        End If

                        Dim sel As String = sTranID.ToString.Trim
                        Dim sTranNo As String = ""
                        ' A second payables-link check runs through gf_TEELLinkedToAP; the
                        ' transaction number it fills is not used here.
                        bLinkedToAP = gf_TEELLinkedToAP(sel, sTranNo)
                        If bLinkedToAP Then
                            bNotDeleted = True
                            Continue For
                        End If
                        If Session("giELAllowDelete") = False Then
                            bNotDeleted = True
                            Continue For
                        End If

                        ' Status "1" or "3" keeps the entry unless submitted entries may be
                        ' edited. Appending "" lets a null status pass this test.
                        If dr(0).Item("ApprovalStatus") & "" = "1" OrElse dr(0).Item("ApprovalStatus") & "" = "3" Then

                            If Session("gi_AllowEditSubmittedEL") = False Then
                                bNotDeleted = True
                                Continue For
                            End If
                        End If
                        '*****************************************************

                        Dim sTransactionID As String = ""
                        ' Entries whose grid row has a nonempty hdnTransactionID are kept.
                        For Each gridRow As DataGridItem In gridEL.Items
                            If gridRow.Cells(2).Text = sTranID Then
                                sTransactionID = CType(gridRow.FindControl("hdnTransactionID"), HiddenField).Value
                                Exit For
                            End If
                        Next
                        If sTransactionID <> "" Then

                            bNotDeleted = True
                            Continue For

                        End If

                        ELIDs = New ArrayList
                        ELIDs.Add(sTranID.ToString)

                        ' Called with this single ID and True before the record is removed.
                        gp_InsertReimbursableVB(ELIDs, True)

                        ' History is written only when the delete returns 0, but workflow removal
                        ' runs either way. errcode keeps the result of the last attempted delete,
                        ' and that value decides whether the grid is refreshed below.
                        errcode = gf_DeleteRecord(sTranID, "GUID", "ELID", "ExpenseLog", Session("gs_DataProvider"), Session("cnGlobal"))
                        If errcode = 0 Then
                            gp_ChangeIDHistoryAddRecord(1, "ExpenseLog", sTranID, sTranID, Session("gs_UserID").ToString) ' Generate Event
                        End If
                        gf_DeleteFromWorkFlow(sTranID, True, Nothing, CStr(7))
                    End If
                    dr = Nothing
                Next
            End If

            ' The event log gets whichever filter box matches the current view-by choice.
            If (cmbViewBy.SelectedIndex = 0) Or (cmbViewBy.SelectedIndex = 2) Then
                WriteToEventLogFile(Session("gs_UserID").ToString, "Expense Log", "Delete", txtEmpProj.Text.Trim)
            Else
                WriteToEventLogFile(Session("gs_UserID").ToString, "Expense Log", "Delete", txtEmpProj2.Text.Trim)
            End If


            ' The \n sequences are escapes inside the JavaScript string, so the alert shows line
            ' breaks.
            msg = "Some of the expense entries were not deleted due to the following reason(s):\n\n"
            msg += "1. They were linked to " & Session("VNDRCustonLabel") & " bill(s) or\n"
            msg += "2. They were Billed/Approved or\n"
            msg += "3. May have date prior to the closing date or\n"
            msg += "4. May have DCAA restriction or\n"
            msg += "5. Do not have proper delete permissions or\n"
            msg += "6. Your security settings restrict you from deleting an expense record(s) \n"
            msg += "whose entry date falls before and after the specified date range as set in Global Settings."

            ' One alert covers the batch: any skipped entry triggers the reasons list, even if
            ' other entries were deleted.
            If bNotDeleted = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript>alert('" & msg & "') </script>")
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Selected row(s) deleted succesfully','MID'); </script>")
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            errcode = CInt(1)

        Finally
            dt = Nothing
        End Try

        ' An exception sets errcode to 1, so the grid is refreshed on its current page and the
        ' selection cleared only when the last delete returned 0.
        If errcode = 0 Then
            fp_Refresh(gridEL.CurrentPageIndex)

            gridEL.SelectedIndex = -1
        End If

    End Sub

End Class
