' Part of the expense-log page class: it loads the captions and data types of the expense log's
' custom fields and flags from the CustomLabel table into labels, grid headers and session keys.
' It checks custom text fields against their types, works out how much of a contract amount one
' expense entry uses up, and opens a file-attachment popup for the current entry. The label reader
' resets the per-field type keys first, so a field with no CustomLabel row is left with an empty
' type, which the validator's type switch does not match. All results pass through session state
' and page controls rather than return values, except for the validator and the contract
' calculation.
Imports System.Web.UI
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Text
Imports System.Globalization
Imports BQTimeLock2015Netx64

Partial Public Class EL1
    Inherits BasePage
    Implements System.Web.UI.ICallbackEventHandler

#Region "Event Handlers"

    ''' <summary>
    ''' Its Checked state decides the Billed value, P or N, sent to the attachment popup.
    ''' </summary>
    Protected WithEvents chkBillStatus As System.Web.UI.WebControls.CheckBox

#Region "Custom Fields"

    'This function reads the custom label caption & type from CustomLabel table
    'and sets in grid header & hidden variable.
    Private Sub fp_GetCustomLabelAndTypes_CustomFields()
        Dim drData As IDataReader = Nothing
        Dim vSQL As String = String.Empty

        ' Types are cleared on each read so a field whose CustomLabel row has been removed does
        ' not keep a type from an earlier load.
        Session("Other1TypeExpens") = ""
        Session("Other2TypeExpens") = ""
        Session("Other3TypeExpens") = ""
        Session("Other4TypeExpens") = ""
        Session("Other5TypeExpens") = ""
        Session("Other6TypeExpens") = ""

        ' These are defaults; only a row with a non-null caption overwrites them.
        Session("ELCustomLabelFlag1") = "Flag1"
        Session("ELCustomLabelFlag2") = "Flag2"
        Session("ELCustomLabelFlag3") = "Flag3"

        ' Grid columns are addressed by position, so reordering the grid's columns changes which
        ' header gets which text; a project label "Job" gives "Job ID", and no label gives
        ' "Project ID".
        gridEL.Columns(4).HeaderText = IIf(Session("gs_Project_CusLabels_0") = "", "Project ID", Session("gs_Project_CusLabels_0") & " ID")
        gridEL.Columns(5).HeaderText = IIf(Session("gs_Employee_CusLabels_0") = "", "Employee", Session("gs_Employee_CusLabels_0"))
        gridEL.Columns(6).HeaderText = Session("EC_CustomLabel")

        Dim vCaption As String = ""
        ' A tax label keeps its markup text unless a caption is configured, in which case " :" is
        ' appended.
        vCaption = gf_GetSingleCustomLabelSetting("Expense Code", "Tax1", "cFieldCaption", "")
        If vCaption <> "" Then
            lblELTax1.Text = vCaption & " :"
        End If
        vCaption = gf_GetSingleCustomLabelSetting("Expense Code", "Tax2", "cFieldCaption", "")
        If vCaption <> "" Then
            lblELTax2.Text = vCaption & " :"
        End If
        vCaption = gf_GetSingleCustomLabelSetting("Expense Code", "Tax3", "cFieldCaption", "")
        If vCaption <> "" Then
            lblELTax3.Text = vCaption & " :"
        End If

        vSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel " & _
                "WHERE cTableName = 'Expense Log'"

        Try
            drData = gf_ExecuteReader(vSQL, Session("cnGlobal"))
            Do While drData.Read
                'Check the custom label field & set the caption.
                Select Case CStr(drData("cFieldName")).ToUpper()
                    Case "OTHER1"
                        ' Expens_CustomLabel_Other1 is set only for a non-null caption and
                        ' otherwise keeps its previous session value, while Other1Caption always
                        ' falls back to "Custom 1"; concatenating with "" turns a null type into
                        ' an empty string.
                        If Not IsDBNull(drData("cFieldCaption")) Then
                            Session("Expens_CustomLabel_Other1") = drData("cFieldCaption")
                        End If
                        LblExpnsOthr1.Text = IIf(Not IsDBNull(drData("cFieldCaption")), drData("cFieldCaption"), "Custom 1") & ":"
                        Session("Other1Caption") = IIf(Not IsDBNull(drData("cFieldCaption")), drData("cFieldCaption"), "Custom 1") & ""
                        Session("Other1TypeExpens") = drData("cFieldType") & ""

                    Case "OTHER2"
                        If Not IsDBNull(drData("cFieldCaption")) Then
                            Session("Expens_CustomLabel_Other2") = drData("cFieldCaption")
                        End If
                        LblExpnsOthr2.Text = IIf(Not IsDBNull(drData("cFieldCaption")), drData("cFieldCaption"), "Custom 2") & ":"
                        Session("Other2Caption") = IIf(Not IsDBNull(drData("cFieldCaption")), drData("cFieldCaption"), "Custom 2") & ""
                        Session("Other2TypeExpens") = drData("cFieldType") & ""

                    Case "OTHER3"
                        If Not IsDBNull(drData("cFieldCaption")) Then
                            Session("Expens_CustomLabel_Other3") = drData("cFieldCaption")
                        End If
                        LblExpnsOthr3.Text = IIf(Not IsDBNull(drData("cFieldCaption")), drData("cFieldCaption"), "Custom 3") & ":"
                        Session("Other3Caption") = IIf(Not IsDBNull(drData("cFieldCaption")), drData("cFieldCaption"), "Custom 3") & ""
                        Session("Other3TypeExpens") = drData("cFieldType") & ""

                    Case "OTHER4"
                        If Not IsDBNull(drData("cFieldCaption")) Then
                            Session("Expens_CustomLabel_Other4") = drData("cFieldCaption")
                        End If
                        LblExpnsOthr4.Text = IIf(Not IsDBNull(drData("cFieldCaption")), drData("cFieldCaption"), "Custom 4") & ":"
                        Session("Other4Caption") = IIf(Not IsDBNull(drData("cFieldCaption")), drData("cFieldCaption"), "Custom 4") & ""
                        Session("Other4TypeExpens") = drData("cFieldType") & ""

                    Case "OTHER5"
                        If Not IsDBNull(drData("cFieldCaption")) Then
                            Session("Expens_CustomLabel_Other5") = drData("cFieldCaption")
                        End If
                        LblExpnsOthr5.Text = IIf(Not IsDBNull(drData("cFieldCaption")), drData("cFieldCaption"), "Custom 5") & ":"
                        Session("Other5Caption") = IIf(Not IsDBNull(drData("cFieldCaption")), drData("cFieldCaption"), "Custom 5") & ""
                        Session("Other5TypeExpens") = drData("cFieldType") & ""
                    Case "OTHER6"
                        If Not IsDBNull(drData("cFieldCaption")) Then
                            Session("Expens_CustomLabel_Other6") = drData("cFieldCaption")
                        End If
                        LblExpnsOthr6.Text = IIf(Not IsDBNull(drData("cFieldCaption")), drData("cFieldCaption"), "Custom 6") & ":"
                        Session("Other6Caption") = IIf(Not IsDBNull(drData("cFieldCaption")), drData("cFieldCaption"), "Custom 6") & ""
                        Session("Other6TypeExpens") = drData("cFieldType") & ""
                    ' Flag rows update both the checkbox text and the session caption used in
                    ' place of the "FlagN" defaults.
                    Case "FLAG1"
                        If Not IsDBNull(drData("cFieldCaption")) Then
                            Session("ELCustomLabelFlag1") = drData("cFieldCaption")
                        End If
                        chkFlag1.Text = IIf(Not IsDBNull(drData("cFieldCaption")), drData("cFieldCaption"), "Flag1") & ":"
                    Case "FLAG2"
                        If Not IsDBNull(drData("cFieldCaption")) Then
                            Session("ELCustomLabelFlag2") = drData("cFieldCaption")
                        End If
                        chkFlag2.Text = IIf(Not IsDBNull(drData("cFieldCaption")), drData("cFieldCaption"), "Flag2") & ":"
                    Case "FLAG3"
                        If Not IsDBNull(drData("cFieldCaption")) Then
                            Session("ELCustomLabelFlag3") = drData("cFieldCaption")
                        End If
                        chkFlag3.Text = IIf(Not IsDBNull(drData("cFieldCaption")), drData("cFieldCaption"), "Flag3") & ":"
                End Select
            Loop
            gp_CloseReader(drData)

        Catch exp As Exception
            ' Captions set from rows read before the error stay in place; the Finally block still
            ' closes the reader.
            gp_ExceptionHandler(exp, False, "")
            Exit Sub
        Finally
            gp_CloseReader(drData)
            vSQL = Nothing
        End Try
    End Sub

    'This function validates the TimeLogCustom Fields according to Custom Field data type.
    Private Function fp_ValidateExpense_CustomFields(ByVal txtOther() As System.Web.UI.WebControls.TextBox, ByVal othertype() As String) As Boolean
        Try
            Dim iRow As Short
            ' othertype is indexed in step with txtOther, so it needs at least as many entries; an
            ' index error falls into the empty outer Catch, and the function then returns False
            ' with no alert.
            For iRow = 0 To txtOther.Length - 1
                ' Blank fields are never checked, so an empty custom field is always accepted.
                If Not txtOther(iRow).Text.Trim = "" Then
                    ' Types are compared case-insensitively; a type other than the three below,
                    ' including an empty one, means no check.
                    Select Case othertype(iRow).ToUpper()
                        Case "NUMERIC"
                            If Not IsNumeric(txtOther(iRow).Text.Trim) Then
                                ' The first invalid field clears its text, stores its client ID in
                                ' session as the focus target, and stops the loop, so only one
                                ' alert is shown per validation.
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter a valid Numeric Value for Custom Field.'); <" & "/script>")
                                txtOther(iRow).Text = ""
                                Session("gs_ELFocusID") = txtOther(iRow).ClientID
                                Return False
                            End If
                        Case "DATE"
                            If Not IsDate(txtOther(iRow).Text.Trim) Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter a valid Date for Custom Field.'); <" & "/script>")
                                txtOther(iRow).Text = ""
                                Session("gs_ELFocusID") = txtOther(iRow).ClientID
                                Return False
                            End If
                        Case "CURRENCY"
                            Try
                                ' The text is parsed with the current culture's currency rules and
                                ' then rewritten in currency format, so valid input is changed
                                ' too; under en-US "$1,234.5" becomes "$1,234.50".
                                txtOther(iRow).Text = Convert.ToString(Double.Parse(txtOther(iRow).Text.Trim, NumberStyles.Currency))
                                txtOther(iRow).Text = Format((txtOther(iRow).Text.Trim), "Currency")
                            Catch Exp As Exception
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter a valid Currency Value for Custom Field.'); <" & "/script>")
                                txtOther(iRow).Text = ""
                                Session("gs_ELFocusID") = txtOther(iRow).ClientID
                                Return False
                            End Try
                    End Select
                End If
            Next
            ' Reached only when every non-blank field passed its type check.
            Return True

        Catch exp As Exception
        End Try
    End Function

#End Region

#Region "Functions to calculate the Contract Amount Spent by the Current Entry"

    'This function calculates the Contract Amount Spent by the Current Entry
    ' based on the EVALTEBILLABLEHRSONLY setting. For ExpenseLog.
    Private Function ff_ContractAmountSpentByCurrentEntry(ByVal pExpPartOfContractAmt As Boolean, ByVal pArray() As Object, ByVal pListEditMode As Boolean) As Double
        ' Stays 0 unless one of the billing cases below applies.
        Dim vContractAmountSpentByCurrentEntry As Double = 0
        Dim vAmount, vMultiplier, vEE_FringeRate As Double
        Dim vbCustomInput As Boolean
        Dim vNoTax As String
        Dim vBillable As Boolean
        Dim vNoTax1, vNoTax2, vNoTax3 As Double
        Dim vProjectID As String = ""

        'Take projectid according to ViewBy
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            vProjectID = txtEmpProj2.Text
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            vProjectID = txtEmpProj.Text
        End If

        ' In list edit mode all eight values come from pArray: amount, multiplier, fringe rate,
        ' the three taxes, custom-input flag and billable flag.
        If pListEditMode = True Then 'If List in Edit Mode

            vAmount = pArray(0) 'Amount
            vMultiplier = pArray(1) 'Multiplier
            vEE_FringeRate = pArray(2) 'EE_FringeRate
            vNoTax1 = pArray(3) 'ELTax1
            vNoTax2 = pArray(4) 'ELTax2
            vNoTax3 = pArray(5) 'ELTax3
            vbCustomInput = Convert.ToBoolean(pArray(6)) 'bCustomInput
            vBillable = Convert.ToBoolean(pArray(7)) 'Billable

        Else 'Else when Entry is being done or being Edited using Pencil Icon

            ' For a form entry the amount is divided by the currency multiplier; a blank, zero or
            ' negative multiplier counts as 1, so amount 200 with multiplier 2 gives 100.
            vAmount = pArray(0) 'Amount
            Dim vCurrencyMultiplier As Double
            If txtCurrencyMultiplier.Text.Trim <> "" Then
                vCurrencyMultiplier = Convert.ToDouble(CDec(gf_ConvertUSNumToGlobalDecimal(txtCurrencyMultiplier.Text.Trim)))
            Else
                vCurrencyMultiplier = 1.0
            End If
            If vCurrencyMultiplier <= 0.0 Then
                vCurrencyMultiplier = 1.0
            End If
            vAmount = vAmount / vCurrencyMultiplier
            vMultiplier = pArray(1) 'Multiplier
            vEE_FringeRate = pArray(2) 'EE_FringeRate
            ' The taxes come from the form boxes here instead of pArray positions 3 to 5, and a
            ' blank box counts as 0.
            vNoTax1 = IIf(txtELTax1.Text.Trim = "", 0, CDec(gf_ConvertUSNumToGlobalDecimal(txtELTax1.Text))) 'No Tax1
            vNoTax2 = IIf(txtELTax2.Text.Trim = "", 0, CDec(gf_ConvertUSNumToGlobalDecimal(txtELTax2.Text))) 'No Tax2
            vNoTax3 = IIf(txtELTax3.Text.Trim = "", 0, CDec(gf_ConvertUSNumToGlobalDecimal(txtELTax3.Text))) 'No Tax 3
            vbCustomInput = Convert.ToBoolean(pArray(6)) 'bCustomInput
            vBillable = Convert.ToBoolean(pArray(7)) 'Billable

        End If 'pListEditMode

        ' Quotes in the project ID are doubled before being put into the SQL text.
        vNoTax = gf_ExecuteQueryScalar("SELECT NoTax FROM Project WHERE ProjectID='" & Replace(vProjectID, "'", "''") & "';", Session("cnGlobal"))

        ' A project flagged NoTax = -1 drops all three taxes from the billable formula.
        If vNoTax = "-1" Then
            vNoTax1 = 0
            vNoTax2 = 0
            vNoTax3 = 0
        End If

        'Contrary Logic only if Expense To Be part of Contract Amount Unchecked
        'as even if EVALTEBILLABLEHRSONLY is True, and Billable Checked then it should be calculated.
        'This is only an Exception.
        If Not pExpPartOfContractAmt Then
            'Expense Code CanBeBillable unselected 
            If System.Web.HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = False Then 'i.e. take all Expense Entries
                ' In all-entries mode every non-custom-input entry counts, billable or not.
                If Not vbCustomInput Then
                    vContractAmountSpentByCurrentEntry = vAmount * vMultiplier
                End If
            Else 'i.e. take only those expense code Entries which are Billable
                ' In billable-only mode an entry counts only if it is billable and not custom
                ' input.
                If vBillable And Not vbCustomInput Then
                    vContractAmountSpentByCurrentEntry = vAmount * vMultiplier
                End If
            End If
        Else
            'Expense Code CanBeBillable selected
            If System.Web.HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = False Then  'i.e. take all Expense Entries
                ' Here a non-billable entry counts at amount times multiplier even when it is
                ' custom input; only billable entries get fringe and tax.
                If Not vBillable Then
                    vContractAmountSpentByCurrentEntry = vAmount * vMultiplier
                ElseIf vBillable And Not vbCustomInput Then
                    ' Fringe and the summed taxes are applied as percentage markups: amount 100,
                    ' multiplier 1.5, fringe 10, taxes 5 + 3 + 0 gives 100 × 1.5 × 1.1 × 1.08 =
                    ' 178.2.
                    vContractAmountSpentByCurrentEntry = vAmount * vMultiplier * (1 + vEE_FringeRate / 100) * (1 + (vNoTax1 + vNoTax2 + vNoTax3) / 100)
                End If
            Else 'i.e. take only those Billable Expense Entries
                ' In billable-only mode non-billable entries count 0, and billable custom-input
                ' entries count 0 as well.
                If vBillable And Not vbCustomInput Then
                    vContractAmountSpentByCurrentEntry = vAmount * vMultiplier * (1 + vEE_FringeRate / 100) * (1 + (vNoTax1 + vNoTax2 + vNoTax3) / 100)
                End If
            End If
        End If
        Return vContractAmountSpentByCurrentEntry
    End Function

#End Region

    Protected Sub lnkAttachFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        ' The click only delegates; all the popup logic is in fp_AttachFiles.
        fp_AttachFiles()
    End Sub

    Private Sub fp_AttachFiles()
        Dim vSQL As StringBuilder = New StringBuilder()
        ' Replaces any focus target stored by validation, so a focus ID left from an earlier
        ' failure is not reused.
        Session("gs_ELFocusID") = "DoNotFocus"
        Dim vIDStr As String = txtELID.Text.Trim()
        vSQL.Append("<script language=javascript> ")
        vSQL.Append("function openWindow() {")
        ' The ID is URL-encoded for the query string, then JavaScript-string-encoded so it can sit
        ' inside the quoted window.open argument.
        vSQL.Append("var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(vIDStr)))
        ' Type is fixed at 1 and Billed is P when the bill-status box is checked, N otherwise.
        vSQL.Append("&Type=" & CStr(1) & "&Billed=" & IIf(chkBillStatus.Checked, "P", "N") & "'")
        vSQL.Append(",'FileAttach',")
        ' Window features come from session as raw script text placed after the window name.
        vSQL.Append("" & Session("FileLinkingWindowsOpenParams") & ");")
        vSQL.Append("Wnd.focus();")
        vSQL.Append("return false;")
        vSQL.Append("}")
        vSQL.Append("openWindow();")
        vSQL.Append("</script>")

        ' With an empty ID nothing is registered, so an entry without an ID opens no popup; the
        ' "MyWin" key allows one such block per request.
        If vIDStr <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(EL1), "MyWin", vSQL.ToString())
        End If
    End Sub
#End Region

End Class
