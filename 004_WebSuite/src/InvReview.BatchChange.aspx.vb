Imports System.Data
Imports System.Data.OleDb
Imports System.Configuration.ConfigurationManager
Imports System.IO 'Needed for Logging errors to a File: Streamwriter
Imports System.Net.Mail
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.DataGrid
Imports System.Web.UI.Page
Imports System.Web.UI
Imports System.Math
Imports Microsoft.Exchange.WebServices
Imports Microsoft.Exchange.WebServices.Data
Partial Public Class InvReview
    Inherits BasePage

    ''' <summary>
    ''' Emails the checked invoices to the client address. Passing True skips the per-invoice
    ''' EmailFlag test. The recipient is the project's client contact when that contact is set to
    ''' receive invoices, otherwise the client record.
    ''' </summary>
    Protected Sub lnkClient_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClient.Click
        fp_EmailInvoices_OrCreatePDF(True, "Client", "EMAIL")
    End Sub
    ''' <summary>
    ''' Emails the checked invoices to the employee linked to each invoice's client through
    ''' Client.EmployeeID.
    ''' </summary>
    Protected Sub lnkClientManager_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClientManager.Click
        fp_EmailInvoices_OrCreatePDF(True, "Client Manager", "EMAIL")
    End Sub
    ''' <summary>
    ''' Emails the checked invoices to the employee linked to each invoice's project through
    ''' Project.EmployeeID.
    ''' </summary>
    Private Sub lnkProjectManager_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProjectManager.Click
        fp_EmailInvoices_OrCreatePDF(True, "Project Manager", "EMAIL")
    End Sub
    ''' <summary>
    ''' Uses the same recipient lookup as the client option. The "No Preview" option also makes the
    ''' email routine pass its skip flag to gp_PrintReport and never combine several invoices into
    ''' one message.
    ''' </summary>
    Private Sub lnkSWPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSWPreview.Click
        fp_EmailInvoices_OrCreatePDF(True, "No Preview", "EMAIL")
    End Sub
    ''' <summary>
    ''' The "Other" option looks up no recipient: the To address stays empty and the routine jumps
    ''' straight to building the email content.
    ''' </summary>
    Private Sub lnkOther_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOther.Click
        fp_EmailInvoices_OrCreatePDF(True, "Other", "EMAIL")
    End Sub
    ''' <summary>
    ''' Puts the multi-invoice email state back to its defaults. With hdnMultipleSelected at 0, the
    ''' email routine's single-email test (count greater than 1) fails, so the next run handles each
    ''' invoice separately.
    ''' </summary>
    Private Sub fp_resetMultipleInvEmail()
        hdnMultipleSelected.Value = 0
        hdnAttachMultiple.Value = "false"
        ' Clears the shared report list only when it exists and holds entries, so calling this
        ' before anything was queued does nothing.
        If Not g_ReportObject Is Nothing AndAlso g_ReportObject.Count > 0 Then
            g_ReportObject.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Applies the batch-change dialog's choices to every checked grid row.
    ''' Session("InvChangeParameters") holds fields separated by Chr(254): fields 0 to 4 are flags
    ''' for date, template, memo 1, memo 2 and post/unpost, and fields 5 to 9 carry the matching
    ''' values. Each checked row is matched to its DataRow in the cached Session("dtIR") table
    ''' through the key in grid cell 27. The enabled changes then run in that fixed order.
    ''' </summary>
    Private Sub fp_change()
        Try
            Dim dtChanges As DataTable
            Dim strChangeParameters As String() = Nothing
            Dim li_ReportID, i As Integer
            Dim rowCurrent As System.Web.UI.WebControls.DataGridItem
            Dim chkSelected As CheckBox
            Dim ldrSelectInvoices() As DataRow

            dtChanges = Session("dtIR")
            'check if any row is selected
            If fp_getGridSelectedItemsCount() = 0 Then
                Alert.Show("Unable to apply changes,Please select row(s) to change first.", "", False, "", Page.Title)
                Exit Sub
            End If

            ' Indexes 0 through 9 are read below, so at least ten fields are needed. A value with
            ' fewer fields raises an exception that the Catch turns into an alert.
            strChangeParameters = Session("InvChangeParameters").ToString.Split(Chr(254))

            ' An empty parameter string means the dialog supplied nothing, so no row is touched.
            If Session("InvChangeParameters") = "" Then
                Exit Sub
            End If
            For i = 0 To gridIR.Items.Count - 1
                rowCurrent = gridIR.Items(i)
                ' The selection checkbox lives in cell 1 of each grid item.
                chkSelected = CType(gridIR.Items(i).Cells(1).FindControl("chkSelected"), CheckBox)

                If chkSelected.Checked Then
                    ' Cell 27 holds the row key. For a key of 12 the filter becomes "Row=12", and
                    ' each callee reads only the first matching DataRow.
                    li_ReportID = gridIR.Items(i).Cells(27).Text
                    ldrSelectInvoices = dtChanges.Select("Row=" & li_ReportID)

                    'which param is checked
                    If CBool(strChangeParameters(0)) = True Then
                        fp_DateBatchChange(CDate(strChangeParameters(5)), li_ReportID, rowCurrent, ldrSelectInvoices)
                    End If

                    If CBool(strChangeParameters(1)) = True Then
                        ' With no session Mode, a template change is applied only for the
                        ' Enterprise product flavour. Any non-empty Mode applies it whatever the
                        ' flavour.
                        If Session("Mode") = "" AndAlso UCase(gs_ProdFlavorFullName) = UCase("Enterprise") Then
                            fp_changeTemplate(strChangeParameters(6), li_ReportID, rowCurrent, ldrSelectInvoices)
                        ElseIf Session("Mode") <> "" Then
                            fp_changeTemplate(strChangeParameters(6), li_ReportID, rowCurrent, ldrSelectInvoices)
                        End If
                    End If
                    If CBool(strChangeParameters(2)) = True Then
                        'update changes for memo1
                        fp_ChangeMemo("TransactionMemo", strChangeParameters(7), CType(gridIR.Items(i).FindControl("txtInvoiceNo"), TextBox).Text, li_ReportID, ldrSelectInvoices)
                    End If

                    If CBool(strChangeParameters(3)) = True Then
                        'update changes for memo2
                        fp_ChangeMemo("TransactionMemo2", strChangeParameters(8), CType(gridIR.Items(i).FindControl("txtInvoiceNo"), TextBox).Text, li_ReportID, ldrSelectInvoices)
                    End If

                    If CBool(strChangeParameters(4)) = True Then
                        ' Any value other than the exact text "Post" unposts.
                        If strChangeParameters(9) = "Post" Then
                            fp_PostUnpost(True, li_ReportID, rowCurrent, ldrSelectInvoices)
                        Else
                            fp_PostUnpost(False, li_ReportID, rowCurrent, ldrSelectInvoices)
                        End If
                    End If
                End If 'endif chkSelected.Checked
            Next
        Catch ex As Exception
            ' The first exception ends the loop. Rows already processed keep their database
            ' changes.
            Alert.Show("Unable to apply changes: " & ex.Message, "", False, "", Page.Title)
        Finally

        End Try
    End Sub

#Region "Change Parameters"
    ''' <summary>
    ''' Sets InvoiceDate on every TransactionTable row sharing the grid row's invoice number. Three
    ''' cases are left alone: posted invoices (flag "B"), invoices on or before the session closing
    ''' date, and approved invoices without edit permission. The statement runs only when
    ''' AllowChangeInvoiceDate_IR is on.
    ''' </summary>
    Private Sub fp_DateBatchChange(ByVal dt_Changedate As Date, ByVal li_CurrRow As Integer, ByRef row As System.Web.UI.WebControls.DataGridItem, ByVal pldr() As DataRow)

        Dim lstrInvNo, lstrSql As String
        lstrInvNo = ""

        Dim txtInvoiceDate As TextBox
        txtInvoiceDate = row.FindControl("txtInvoiceDate")

        ' Appending "" turns a DBNull flag into an empty string, so the comparison cannot fail on
        ' a null.
        If (pldr(0).Item("TransactionInvSendBill") & "") <> "B" Then

            If Session("gs_ClosingDate").ToString <> "" Then
                ' Both the current grid date and the new date must be strictly later than the
                ' closing date. A date equal to the closing date is also blocked because the test
                ' uses <=.
                If CDate(txtInvoiceDate.Text) <= CDate(Session("gs_ClosingDate")) OrElse dt_Changedate <= CDate(Session("gs_ClosingDate")) Then
                    Exit Sub
                End If
            End If


            ' Rows whose ApprovalStatus is "2" stop here unless AllowEditingofApprovedInvoice_IR
            ' is True.
            If Session("AllowEditingofApprovedInvoice_IR") = False And pldr(0).Item("ApprovalStatus") = "2" Then
                Exit Sub
            End If

            lstrInvNo = CType(row.FindControl("txtInvoiceNo"), TextBox).Text
            ' The "SQL" provider gets a quoted date string. Any other provider gets #...# date
            ' delimiters, as Access SQL expects.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lstrSql = "UPDATE TransactionTable "
                lstrSql += "SET TransactionTable.InvoiceDate = '" & MakeUSDATE(dt_Changedate, False) & "' "
                lstrSql += "WHERE TransactionTable.TransactionInvNum='" & lstrInvNo.Replace("'", "''") & "';"
            Else
                lstrSql = "UPDATE TransactionTable "
                lstrSql += "SET TransactionTable.InvoiceDate = #" & MakeUSDATE(dt_Changedate, False) & "# "
                lstrSql += "WHERE TransactionTable.TransactionInvNum ='" & lstrInvNo.Replace("'", "''") & "';"
            End If
            ' The permission is tested last, so without it every earlier check still runs but
            ' nothing is written.
            If Session("AllowChangeInvoiceDate_IR") = True Then
                gf_ExecuteQuery(Session("cnGlobal"), lstrSql)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets TransactionInvSendBillFlag to "B" to post or "Y" to unpost. Grid cell 32 decides the
    ''' scope. When it converts to True ("-1" does), every row with the invoice number and no PayID
    ''' is updated. Otherwise only the row whose TransactionID matches, written inside braces, is
    ''' updated. Unposting needs the posted-edit permission and a Paid amount of 0 or less; posting
    ''' needs AllowToPostInvoices_IR.
    ''' </summary>
    Private Sub fp_PostUnpost(ByVal lb_Post As Boolean, ByVal li_CurrRow As Integer, ByRef row As System.Web.UI.WebControls.DataGridItem, ByVal pldr() As DataRow)

        Dim lstrSql, lstrInvNo As String
        Dim lbEstForMIInvoice As Boolean
        Dim lbTrue As Boolean
        lbTrue = True

        'If allowed to post
        If lb_Post = True AndAlso Session("AllowToPostInvoices_IR") = False Then
            Exit Sub
        End If


        lstrInvNo = CType(row.FindControl("txtInvoiceNo"), TextBox).Text
        ' non-showing estimates icon
        If lstrInvNo.StartsWith("<") Then
            Exit Sub
        End If
        Dim lbEstimate As Boolean
        Dim llOrStatement As String
        If lb_Post = False Then

            ' Only an invoice currently flagged "B" can be unposted; any other flag leaves the row
            ' unchanged.
            If (pldr(0).Item("TransactionInvSendBill") & "") = "B" Then 'Unposting a Posted invoice

                'If allowed to edit posted Invoice 
                If Session("AllowEditingOfPostedInvoice") = False Then
                    Exit Sub
                ElseIf Double.Parse(pldr(0).Item("Paid")) > 0 Then
                    Exit Sub
                End If

                lbEstimate = False
                ' Assigning the cell text to a Boolean converts it: "-1" gives True and "0" gives
                ' False.
                lbEstimate = row.Cells(32).Text

                If lbEstimate = False Then
                    llOrStatement = " WHERE (TransactionTable.TransactionID = '{" & pldr(0).Item("TransactionID") & "}') "
                ElseIf lbEstimate = lbTrue Then
                    llOrStatement = " WHERE (TransactionTable.TransactionInvNum = '" & lstrInvNo.Trim.Replace("'", "''") & "' "
                    llOrStatement = llOrStatement & " AND (TransactionTable.PayID is Null ))"
                End If

                lstrSql = "UPDATE TransactionTable "
                lstrSql = lstrSql & "SET TransactionTable.TransactionInvSendBillFlag = 'Y' "
                lstrSql = lstrSql & llOrStatement & ";"

                gf_ExecuteQueryScalar(lstrSql, Session("cnGlobal"))

                ' Returning here keeps the unpost path from falling into the post code below.
                Exit Sub
            ElseIf (pldr(0).Item("TransactionInvSendBill") & "") <> "B" Then
                Exit Sub
            End If
        End If

        Dim lbAllowEditingOfPostedInvoice As Boolean

        If lstrInvNo.StartsWith("<") Then
            lbAllowEditingOfPostedInvoice = True
        Else
            lbAllowEditingOfPostedInvoice = False
        End If

        ' The post path is reached only when lb_Post is True. It uses the same row-selection rule
        ' as unposting and does not test the current flag, so posting an already posted invoice
        ' rewrites "B".
        If lbAllowEditingOfPostedInvoice = False Then
            lbEstForMIInvoice = False
            lbEstForMIInvoice = row.Cells(32).Text

            If lbEstForMIInvoice = False Then
                llOrStatement = " WHERE (TransactionTable.TransactionID = '{" & pldr(0).Item("TransactionID") & "}') "
            ElseIf lbEstForMIInvoice = lbTrue Then
                llOrStatement = " WHERE (TransactionTable.TransactionInvNum = '" & lstrInvNo.Trim.Replace("'", "''") & "' "
                llOrStatement = llOrStatement & " AND (TransactionTable.PayID is Null ))"
            End If
            lstrSql = "UPDATE TransactionTable "
            lstrSql = lstrSql & "SET TransactionTable.TransactionInvSendBillFlag = 'B' "
            lstrSql = lstrSql & llOrStatement & ";"
            gf_ExecuteQueryScalar(lstrSql, Session("cnGlobal"))
        End If
    End Sub

    ''' <summary>
    ''' Returns the next invoice number not yet in TransactionTable. The numeric middle part is
    ''' incremented and zero-padded back to its original width, then both the padded and unpadded
    ''' forms are checked. The result marks the digits with braces. Example: "INV-", "0099", ""
    ''' tries 100, pads it to "0100", and queries "INV-100" and "INV-0100". If neither exists it
    ''' returns "INV-{0100}"; if either exists it tries 101. strMid must parse as Int64.
    ''' </summary>
    Private Function fp_CustomInvoice(ByVal strStart As String, ByVal strMid As String, ByVal strEnd As String) As String
        Dim strCurr As String
        Dim blDupInvNo As Boolean
        Dim icount As Integer
        Dim strZero As String
        Dim lenStrMid As Integer
        Dim Mid2 As String
        Dim strOpt2 As String

        lenStrMid = strMid.Length

        Do
            strMid = (Convert.ToInt64(strMid) + 1).ToString()
            strZero = ""

            ' When the number gains a digit, e.g. "999" becomes 1000, icount is negative. The
            ' padding loop then runs zero times and the result is wider than the input.
            icount = lenStrMid - strMid.Length

            For i As Int16 = 0 To icount - 1
                strZero = strZero & "0"
            Next

            strCurr = strStart & strMid & strEnd
            Mid2 = strStart & strZero & strMid & strEnd
            blDupInvNo = False
            If blDupInvNo = False Then
                strOpt2 = gf_ExecuteQueryScalar("SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum ='" & strCurr.Replace("'", "''") & "' OR TransactionInvNum ='" & Mid2.Replace("'", "''") & "';", Session("cnGlobal"))
                ' A lookup with no match ends the search. A match sets the duplicate flag, and the
                ' loop tries the next number.
                If strOpt2 = "" Then
                    fp_CustomInvoice = strStart & "{" & strZero & strMid & "}" & strEnd
                ElseIf strOpt2 <> "" Then
                    blDupInvNo = True

                End If
            End If
        Loop While blDupInvNo = True

    End Function

    ''' <summary>
    ''' Writes the template file name into a Project column chosen by grid flags. Cell 33 "-1" picks
    ''' ProjectMIFile; otherwise cell 32 "-1" picks ProjectJointInvFile; else ProjectInvoiceFile is
    ''' used. Posted invoices need AllowEditingOfPostedInvoice, while unposted ones are always
    ''' updated.
    ''' </summary>
    Private Sub fp_changeTemplate(ByVal ls_Template As String, ByVal li_CurrRow As Integer, ByRef row As System.Web.UI.WebControls.DataGridItem, ByVal pldr() As DataRow)
        Dim lstrSql As String

        If (pldr(0).Item("TransactionInvSendBill") & "") = "B" Then
            'If allowed to edit posted Invoice 
            If Session("AllowEditingOfPostedInvoice") = False Then
                Exit Sub
            End If
        End If

        Try
            If row.Cells(33).Text = "-1" Then
                lstrSql = "UPDATE Project SET ProjectMIFile='" & ls_Template.Replace("'", "''") & "'"
            ElseIf row.Cells(32).Text = "-1" Then
                lstrSql = "UPDATE Project SET ProjectJointInvFile='" & ls_Template.Replace("'", "''") & "'"
            Else
                lstrSql = "UPDATE Project SET ProjectInvoiceFile='" & ls_Template.Replace("'", "''") & "'"
            End If
            ' Cell 32 also decides which projects are updated, separately from the column chosen
            ' above.
            If row.Cells(32).Text = "-1" Then
                Dim lsProjIdjoint As String = pldr(0).Item("ProjIDJoint")
                ' ProjIDJoint lists project IDs separated by "|". After quotes are doubled,
                ' "P1|P2" becomes 'P1','P2' for the IN list.
                lsProjIdjoint = "'" & lsProjIdjoint.Replace("'", "''").Replace("|", "','") & "'"
                lstrSql = lstrSql & " WHERE ProjectID IN(" & lsProjIdjoint & ");"
            Else
                ' A non-joint row updates only the project whose ID is in grid cell 4.
                lstrSql = lstrSql & " WHERE ProjectID='" & row.Cells(4).Text.Replace("'", "''") & "';"
            End If
            gf_ExecuteQuery(Session("cnGlobal"), lstrSql)
        Catch ex As Exception
            Alert.Show("Unable to change the invoice template: " & ex.Message, "", False, "", Page.Title)

        End Try
    End Sub

    ''' <summary>
    ''' Writes ls_memo into the TransactionTable column named by ls_FieldValue, for every row
    ''' sharing the invoice number. The column name goes into the SQL as given, so callers pass a
    ''' fixed column name; the batch routine passes TransactionMemo or TransactionMemo2.
    ''' </summary>
    Private Sub fp_ChangeMemo(ByVal ls_FieldValue As String, ByVal ls_memo As String, ByVal strInvNos As String, ByVal li_CurrRow As Integer, ByVal pldr() As DataRow)

        If (pldr(0).Item("TransactionInvSendBill") & "") = "B" Then
            'If allowed to edit posted Invoice 
            If Session("AllowEditingOfPostedInvoice") = False Then
                Exit Sub
            End If
        End If

        ' An invoice with a positive Paid amount keeps its memo, whether posted or not.
        If Double.Parse(pldr(0).Item("Paid")) > 0 Then
            Exit Sub
        End If

        Try
            Dim lstrSql As String
            lstrSql = "UPDATE TransactionTable "
            lstrSql = lstrSql & "SET TransactionTable." & ls_FieldValue & "='" & ls_memo.Replace("'", "''") & "' "
            lstrSql = lstrSql & "WHERE TransactionTable.TransactionInvNum='" & strInvNos.Replace("'", "''") & "';"
            gf_ExecuteQuery(Session("cnGlobal"), lstrSql)
        Catch ex As Exception
            ' Failures alert and return, so the caller's loop keeps going.
            Alert.Show("Unable to change the memo: " & ex.Message, "", False, "", Page.Title)

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Before each render, builds a fresh clsCustomFields helper for every grid row. Each helper is
    ''' bound to that row's five txtOther text boxes under the "Invoice" module, then creates and
    ''' renders the custom fields. gi_CustomCount matches the five boxes. objCustomUIIR is a shared
    ''' field, so after the loop it refers to the last row's helper, and with an empty grid it is
    ''' left unchanged.
    ''' </summary>
    Private Sub gridIR_PreRender(sender As Object, e As EventArgs) Handles gridIR.PreRender
        'Custom Fields coding starts here
        Dim i As Integer = 0
        For i = 0 To gridIR.Items.Count - 1

            gi_CustomCount = 5
            objCustomUIIR = New clsCustomFields()
            Dim txtOther1, txtOther2, txtOther3, txtOther4, txtOther5 As TextBox
            ' TryCast leaves a box as Nothing, instead of throwing, when the row has no such
            ' control.
            txtOther1 = TryCast(gridIR.Items(i).FindControl("txtOther1"), TextBox)
            txtOther2 = TryCast(gridIR.Items(i).FindControl("txtOther2"), TextBox)
            txtOther3 = TryCast(gridIR.Items(i).FindControl("txtOther3"), TextBox)
            txtOther4 = TryCast(gridIR.Items(i).FindControl("txtOther4"), TextBox)
            txtOther5 = TryCast(gridIR.Items(i).FindControl("txtOther5"), TextBox)
            objCustomUIIR.CustomTextBoxes = {txtOther1, txtOther2, txtOther3, txtOther4, txtOther5}
            objCustomUIIR.CustomModuleID = "Invoice"

            ' The postback state is handed over so the helper can tell first load from postback.
            objCustomUIIR.IsPagePostBack = Page.IsPostBack
            If Not objCustomUIIR Is Nothing Then
                objCustomUIIR.CreateCustomList(True) 'Creating Custom List based on customfield settings
                objCustomUIIR.RenderCustomFields("")
                'Generating custom field UI
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resets every filter checkbox and text box, then stores an empty IR_DisplaySettings value for
    ''' the current user, so the cleared filters are what is saved. It then refills the dropdown
    ''' lists.
    ''' </summary>
    Private Sub fp_ClearAll()

        chkInv.Checked = False
        chkProj.Checked = False
        chkClient.Checked = False
        chkISO.Checked = False
        chkISC.Checked = False
        chkPrinted.Checked = False
        chkUnprinted.Checked = False
        chkDraftInv.Checked = False
        chkShowLateFeeInv.Checked = False
        chkShowVoidInvoices.Checked = False
        chkVoidInvoicesOnly.Checked = False
        chkPM.Checked = False
        chkPG.Checked = False
        chkCG.Checked = False
        chkDated.Checked = False

        txtInvNo.Text = ""
        txtProj.Text = ""
        txtClient.Text = ""
        txtPM.Text = ""
        txtPG.Text = ""
        txtCG.Text = ""
        txtDateFrom.Text = ""
        txtDateTo.Text = ""
        chkFilters.Checked = False
        Dim lcnGlobal As OleDbConnection = Session("cnGlobal")
        gf_WriteSettings(lcnGlobal, "IR_DisplaySettings", "", True, Session("gs_UserID").ToString)
        fp_FloodDropDownCombos()

    End Sub

    Private Sub lnkClear_Click(sender As Object, e As EventArgs) Handles lnkClear.Click
        fp_ClearAll()
    End Sub

    Private Sub lnkVoid_Click(sender As Object, e As EventArgs) Handles lnkVoid.Click
        fp_ReverseInvoice(True)
    End Sub
    ''' <summary>
    ''' Counts checked rows by scanning every grid item; an empty grid gives 0. The checkbox is
    ''' found on the item itself rather than in cell 1.
    ''' </summary>
    Private Function fpTotalSelectedRows() As Integer
        Dim lichange As Integer = 0
        Dim i As Integer
        For i = 0 To gridIR.Items.Count - 1

            Dim ldgr As DataGridItem = gridIR.Items(i)
            Dim chk As CheckBox

            chk = CType(ldgr.FindControl("chkSelected"), CheckBox)
            If chk.Checked Then
                lichange = lichange + 1
            End If
        Next
        fpTotalSelectedRows = lichange

    End Function

End Class
