' Serves a time-entry page in two ways. It marks each grid row with an image and a double-click
' popup when the matching f_dt row has a VendorBillID. It also refreshes the classification and
' six custom "Other" boxes after the activity code text changes. The vendor-bill pass pairs f_dt
' row c with grid item c, so both must be in the same order. It builds its lookup from the WHERE
' text kept in session under TCSV_Where. The activity handler calls
' fp_GetCustomLabelAndTypes_CustomFields, reads the per-field types Other1TypeAct to Other6TypeAct
' from session, and copies values from the matching Activity row.
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Exchange.WebServices.Data
Imports System.Data
Imports System.Data.OleDb
Imports System.DateTime
Imports Jayrock.Json

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Exits at once when f_dt is Nothing, so no image is shown or hidden. Otherwise a single query
    ''' fetches the bill numbers for all linked entries, and the loop looks each one up in memory
    ''' rather than querying per row.
    ''' </summary>
    Public Sub fp_Bind_VendorBillImage()
        If f_dt Is Nothing Then
            Exit Sub
        End If

        ' The session filter is copied into ViewState so it can be edited for this call alone,
        ' leaving Session("TCSV_Where") unchanged; the copy is cleared at the end.
        ViewState("TCSV_WHERE_CONDITION") = Session("TCSV_Where")
        If Request.QueryString("ShowTimeEntryDetails") IsNot Nothing AndAlso Request.QueryString("ShowTimeEntryDetails") <> "" Then
            If Request.QueryString("InvoiceNo") IsNot Nothing AndAlso Request.QueryString("InvoiceNo") <> "" Then
                ' When invoice details are shown, the clause that limits results to one invoice is
                ' removed by exact text match. Quotes are doubled the same way here, so the search
                ' text must equal the stored clause character for character; any difference, even
                ' in spacing, leaves the filter in place.
                ViewState("TCSV_WHERE_CONDITION") = ViewState("TCSV_WHERE_CONDITION").ToString().Replace("AND TransactionTable.TransactionInvNum='" & Request.QueryString("InvoiceNo").Replace("'", "''") & "'", "")
            End If
        End If

        Dim imgVendorBill As Image
        Dim StrSql As String
        Dim StrFrom As String = ""
        Dim c As Integer = 0
        Dim StrWhere As String = ""

        StrSql = ""
        StrFrom = ""
        StrWhere = ""

        'Break the sql into pieces for any addition later. 
        StrSql += "SELECT TimeEntry.VendorBillID, VendorBill.BillNumber FROM TimeEntry INNER JOIN VendorBill ON "
        StrSql += " TimeEntry.VendorBillID = VendorBill.VendorBillID "
        ' The stored condition text follows the join directly, and then come the test that keeps
        ' only linked entries and the employee filter text from session.
        StrSql += ViewState("TCSV_WHERE_CONDITION") & " AND (TimeEntry.VendorBillID IS NOT NULL) " & Session("gs_EmpFilter") & ";"

        Dim dtVendorBill As DataTable
        ' The result may be Nothing or have no rows; both cases are checked below, and the tooltip
        ' then shows an empty bill number.
        dtVendorBill = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), StrSql, True)
        Dim drvatb() As DataRow
        Dim StrVendorBillID As String = ""
        Dim StrVendorBill As String = ""

        For c = 0 To f_dt.Rows.Count - 1
            ' The loop runs over the f_dt rows but stops once the grid runs out of items. For
            ' example, 10 data rows and 8 grid items process c = 0 to 7 only.
            If (gridTE.Items.Count = c) Then
                Exit For
            End If

            imgVendorBill = gridTE.Items(c).FindControl("imgVendorBill")

            ' A DBNull VendorBillID means the entry is unlinked, and the else branch hides the
            ' image.
            If IsDBNull(f_dt.Rows(c).Item("VendorBillID")) = False Then
                StrVendorBillID = f_dt.Rows(c).Item("VendorBillID").ToString()
                StrVendorBill = ""

                If dtVendorBill IsNot Nothing AndAlso dtVendorBill.Rows.Count > 0 Then
                    ' DataTable.Select filters the cached rows by the ID as text, and the first
                    ' match supplies BillNumber. Concatenating with an empty string turns DBNull
                    ' into an empty string instead of failing.
                    drvatb = dtVendorBill.Select("VendorBillID='" & StrVendorBillID & "'")
                    If drvatb IsNot Nothing AndAlso drvatb.Length > 0 Then
                        StrVendorBill = drvatb(0)("BillNumber") & ""
                    End If
                End If

                If imgVendorBill IsNot Nothing Then
                    imgVendorBill.ImageUrl = "~/Theme/CustomImages/vendorlink_14x14.png"
                    ' The label in the tooltip comes from session, so its wording follows each
                    ' user's custom labels.
                    imgVendorBill.ToolTip = "Linked to a " & Session("gs_VendorCusLabels_0") & " Bill No. " & StrVendorBill

                    ' Double-click opens the vendor bill screen in a window named VendorBills,
                    ' passing the bill ID and the caller tag TEEL. Because the window name is
                    ' fixed, a later double-click reuses the same window, and focus() brings it to
                    ' the front.
                    imgVendorBill.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & f_dt.Rows(c).Item("VendorBillID").ToString() & "&VBcaldFrm=TEEL','VendorBills','status=0,top=200,left=50,toolbar=0,width=940,height=500,scrollbars=1,resizable=0');Nwnd.focus();")
                End If
            Else
                If imgVendorBill IsNot Nothing Then
                    ' Rows without a bill hide the image and drop any double-click handler, so the
                    ' item carries no link for an unlinked entry.
                    CType(gridTE.Items(c).FindControl("imgVendorBill"), Image).Visible = False

                    imgVendorBill.Attributes.Remove("ondblclick")
                End If
            End If
        Next

        ' Clearing the temporary condition keeps it out of the page's serialized ViewState.
        ViewState("TCSV_WHERE_CONDITION") = Nothing
    End Sub

    ''' <summary>
    ''' Runs when the activity code box changes. Empty boxes and values the user already typed are
    ''' treated differently, as described below.
    ''' </summary>
    Protected Sub txtActivity_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtActivity.TextChanged
        Dim dr As IDataReader = Nothing
        Dim ClientID As String
        Dim EmpID As String
        Dim selectRows As String = String.Empty

        ClientID = ""
        EmpID = ""

        fp_GetCustomLabelAndTypes_CustomFields()

        ' Indexes 0 and 2 treat the first box as client and the second as employee; index 1 swaps
        ' them. Any other index leaves both IDs blank.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            ClientID = txtEmpProj.Text.Trim()
            EmpID = txtEmpProj2.Text.Trim()
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            ClientID = txtEmpProj2.Text.Trim()
            EmpID = txtEmpProj.Text.Trim()
        End If

        ' Classification is filled only when it is blank, so a value the user entered is kept.
        ' gf_CheckSFSClassification is tried first, and an empty result falls back to
        ' gf_GetClassification. Both branches make the same call with the still-empty text.
        If txtClassification.Text.Trim() = "" Then
            Dim NewClassification As String = gf_CheckSFSClassification(EmpID, txtActivity.Text.Trim(), ClientID)

            If NewClassification = "" Then
                If cmbViewBy.SelectedIndex = 1 Then
                    txtClassification.Text = gf_GetClassification(txtClassification.Text.Trim(), EmpID, ClientID)
                Else
                    txtClassification.Text = gf_GetClassification(txtClassification.Text.Trim(), EmpID, ClientID)
                End If
            Else
                txtClassification.Text = NewClassification
            End If
        End If

        Try
            ' The trimmed activity code has its quotes doubled, and only the six custom columns
            ' are read. If no row matches, every box is left as it is.
            selectRows = "SELECT Activity.Other1,Activity.Other2,Activity.Other3,Activity.Other4,Activity.Other5,Activity.Other6 FROM Activity WHERE ActivityID = '" & txtActivity.Text.Trim().Replace("'", "''") & "';"
            dr = gf_ExecuteReader(selectRows, Session("cnGlobal"))

            If dr.Read() Then
                ' The six blocks share one rule set keyed on the session type. Text types keep
                ' existing box text and fill only an empty box. Numeric and Date keep a value that
                ' already parses; otherwise they take the activity value only when CustomLabel
                ' still lists the same type, and blank the box if not. Currency always overwrites
                ' after that same check. Any other type leaves the box untouched.
                Select Case Session("Other1TypeAct")
                    Case "String", "Text", ""
                        txtOther1.Text = IIf(txtOther1.Text <> "", txtOther1.Text, dr("Other1") & "")

                    Case "Numeric"
                        ' Example: the type is Numeric and the box holds "abc". IsNumeric fails,
                        ' so the CustomLabel type is read. If it is Numeric, the box receives
                        ' Activity.Other1, such as "12.5"; otherwise it becomes empty.
                        If txtOther1.Text <> "" AndAlso IsNumeric(txtOther1.Text) Then Exit Select
                        txtOther1.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other1'", Session("cnGlobal")).ToString() = "Numeric", dr("Other1") & "", "")

                    Case "Date"
                        If txtOther1.Text <> "" AndAlso IsDate(txtOther1.Text) Then Exit Select
                        txtOther1.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other1'", Session("cnGlobal")).ToString() = "Date", dr("Other1") & "", "")

                    Case "Currency"
                        ' Unlike Numeric and Date, Currency has no early exit, so a value the user
                        ' typed is replaced on every change.
                        txtOther1.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other1'", Session("cnGlobal")).ToString() = "Currency", dr("Other1") & "", "")
                End Select

                ' Same rules as Other1, applied to Activity.Other2 and txtOther2.
                Select Case Session("Other2TypeAct")
                    Case "String", "Text", ""
                        txtOther2.Text = IIf(txtOther2.Text <> "", txtOther2.Text, dr("Other2") & "")

                    Case "Numeric"
                        If txtOther2.Text <> "" AndAlso IsNumeric(txtOther2.Text) Then Exit Select
                        txtOther2.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other2'", Session("cnGlobal")).ToString() = "Numeric", dr("Other2") & "", "")

                    Case "Date"
                        If txtOther2.Text <> "" AndAlso IsDate(txtOther2.Text) Then Exit Select
                        txtOther2.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other2'", Session("cnGlobal")).ToString() = "Date", dr("Other2") & "", "")

                    Case "Currency"
                        txtOther2.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other2'", Session("cnGlobal")).ToString() = "Currency", dr("Other2") & "", "")
                End Select

                Select Case Session("Other3TypeAct")
                    Case "String", "Text", ""
                        txtOther3.Text = IIf(txtOther3.Text <> "", txtOther3.Text, dr("Other3") & "")

                    Case "Numeric"
                        If txtOther3.Text <> "" AndAlso IsNumeric(txtOther3.Text) Then Exit Select
                        txtOther3.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other3'", Session("cnGlobal")).ToString() = "Numeric", dr("Other3") & "", "")

                    Case "Date"
                        If txtOther3.Text <> "" AndAlso IsDate(txtOther3.Text) Then Exit Select
                        txtOther3.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other3'", Session("cnGlobal")).ToString() = "Date", dr("Other3") & "", "")

                    Case "Currency"
                        txtOther3.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other3'", Session("cnGlobal")).ToString() = "Currency", dr("Other3") & "", "")
                End Select

                Select Case Session("Other4TypeAct")
                    Case "String", "Text", ""
                        txtOther4.Text = IIf(txtOther4.Text <> "", txtOther4.Text, dr("Other4") & "")

                    Case "Numeric"
                        If txtOther4.Text <> "" AndAlso IsNumeric(txtOther4.Text) Then Exit Select
                        txtOther4.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other4'", Session("cnGlobal")).ToString() = "Numeric", dr("Other4") & "", "")

                    Case "Date"
                        If txtOther4.Text <> "" AndAlso IsDate(txtOther4.Text) Then Exit Select
                        txtOther4.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other4'", Session("cnGlobal")).ToString() = "Date", dr("Other4") & "", "")

                    Case "Currency"
                        txtOther4.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other4'", Session("cnGlobal")).ToString() = "Currency", dr("Other4") & "", "")
                End Select

                Select Case Session("Other5TypeAct")
                    Case "String", "Text", ""
                        txtOther5.Text = IIf(txtOther5.Text <> "", txtOther5.Text, dr("Other5") & "")

                    Case "Numeric"
                        If txtOther5.Text <> "" AndAlso IsNumeric(txtOther5.Text) Then Exit Select
                        txtOther5.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other5'", Session("cnGlobal")).ToString() = "Numeric", dr("Other5") & "", "")

                    Case "Date"
                        If txtOther5.Text <> "" AndAlso IsDate(txtOther5.Text) Then Exit Select
                        txtOther5.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other5'", Session("cnGlobal")).ToString() = "Date", dr("Other5") & "", "")

                    Case "Currency"
                        txtOther5.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other5'", Session("cnGlobal")).ToString() = "Currency", dr("Other5") & "", "")
                End Select

                ' Last block of the same pattern, for Activity.Other6 and txtOther6.
                Select Case Session("Other6TypeAct")
                    Case "String", "Text", ""
                        txtOther6.Text = IIf(txtOther6.Text <> "", txtOther6.Text, dr("Other6") & "")

                    Case "Numeric"
                        If txtOther6.Text <> "" AndAlso IsNumeric(txtOther6.Text) Then Exit Select
                        txtOther6.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other6'", Session("cnGlobal")).ToString() = "Numeric", dr("Other6") & "", "")

                    Case "Date"
                        If txtOther6.Text <> "" AndAlso IsDate(txtOther6.Text) Then Exit Select
                        txtOther6.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other6'", Session("cnGlobal")).ToString() = "Date", dr("Other6") & "", "")

                    Case "Currency"
                        txtOther6.Text = IIf(gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other6'", Session("cnGlobal")).ToString() = "Currency", dr("Other6") & "", "")
                End Select
            End If

            gp_CloseReader(dr)

            ' The focus target is stored in session and is set only when the lookup finishes
            ' without an exception.
            Session("gs_TC1FocusID") = "txtTEDescription"

        Catch ex As Exception

        Finally
            ' Finally closes the reader on every path. Because the empty Catch swallows any error,
            ' boxes filled before the failure keep their new values and the rest stay unchanged.
            gp_CloseReader(dr)
            selectRows = vbNullString
        End Try
    End Sub

End Class
