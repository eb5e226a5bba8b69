Imports BQSecure.QueryStringProcessor
Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.Web.UI.WebControls
Imports Jayrock.Json
Imports Microsoft.Exchange.WebServices.Data

Partial Public Class frmVendorBills
    Inherits BasePage

    ''' <summary>
    ''' Does nothing when ls_report is empty. Otherwise it builds the report path from
    ''' Session("ReportsPath") and ls_report and prints it through gp_PrintReportNET in "PV" mode.
    ''' Any exception goes to gp_ExceptionHandler.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        Dim ls_Formula As String = "" : Dim d_desc As String = ""
        Dim ls_error As String = "" : Dim li_Result As Short = 0
        Dim lar_paramFields As String() = Nothing
        Dim lar_paramValues As String() = Nothing
        Dim ls_sql As String = ""
        Dim ls_FromRng1 As String = "{?PARAM"
        Dim ls_ToRng1 As String = ""

        If ls_report <> "" Then
            ' The report is filtered to the current bill only while the link reads "View Previous
            ' Bills". A ViewState ID of A gives {VendorBill.VendorBillID}='{A}'. In every other
            ' state the formula is empty and the report is unfiltered.
            If LnkBtnViewVB.Text = "View Previous Bills" Then
                ls_Formula = "{VendorBill.VendorBillID}='{" & ViewState("VendorBillGuidID") & "}'"
            Else
                ls_Formula = ""
            End If

            ' An empty formula leaves any earlier Session("ls_SelFormula") in place rather than
            ' clearing it.
            If ls_Formula <> "" Then
                Session("ls_SelFormula") = ls_Formula
            End If
            Try
                ls_sql = Session("ReportsPath") & "\" & ls_report


                gp_PrintReportNET("PV", ls_sql, ls_Formula, li_Result, lar_paramFields, lar_paramValues, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")

            Catch ex As Exception
                gp_ExceptionHandler(ex, False)
            Finally
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Every toggle rebinds the received-items grid for the vendor in txtVendorID.
    ''' </summary>
    Protected Sub chkShowItemLevelDetails_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowItemLevelDetails.CheckedChanged


        fp_displayReceivedItems(txtVendorID.Text)

    End Sub
    Private Sub gridPORecvItemDetails_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridPORecvItemDetails.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then

            ' Only the header row carries chkSelAll. Its client click passes its own ClientID, the
            ' row checkbox name "chkSel", the grid name and 2 to selectAllChk.
            If Not e.Item.FindControl("chkSelAll") Is Nothing Then
                CType(e.Item.FindControl("chkSelAll"), CheckBox).Attributes.Add("onclick", "javascript: selectAllChk('" & CType(e.Item.FindControl("chkSelAll"), CheckBox).ClientID & "','chkSel','gridPORecvItemDetails',2);")
            End If

        End If
    End Sub
    ''' <summary>
    ''' Runs one UPDATE of the bill whose ID is in ViewState("VendorBillGuidID"), built from the
    ''' header controls.
    ''' </summary>
    Private Sub lnkUpdateVB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdateVB.Click
        'Updates vendorbill header after Create Bill
        Dim ls_str As String = ""
        Dim ls_QBstr As String = ""
        Dim ls_Termstr As String = ""
        Dim ls_FormatStr As String = ""
        Dim ls_now As String = ""

        Try

            ' The privilege check runs before any date is parsed, so a refused user never reaches
            ' the database.
            If Session("giVB_AllowUpdate") = False Then
                Alert.Show("You do not have privilege to use this feature.", "", False, "", Me.Page.Title)
                Exit Sub
            End If

            ls_now = ""
            ls_Termstr = ""

            ' Each date piece ends in a comma so the next SET column can follow. JET wraps dates
            ' in #...#, and other providers quote them.
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    ' Quotes and commas are stripped before CDate. Text that still is not a date
                    ' throws, so no update runs.
                    ls_VBdate = "#" & MakeUSDATE(CDate(txtDate.Text.Replace("'", "").Replace(",", ""))) & "#,"
                    ls_VBduedate = "#" & MakeUSDATE(CDate(txtDueDate.Text.Replace("'", "").Replace(",", ""))) & "#,"
                    ' LastUpdated is stored as the current time converted to UTC.
                    ls_now = "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#,"
                    If ddVBTerm.SelectedValue <> String.Empty Then
                        ls_Termstr = "{guid {" & New Guid(ddVBTerm.SelectedValue.ToString).ToString("D") & "}}"
                    End If

                Case Else
                    ls_VBdate = "'" & MakeUSDATE(CDate(txtDate.Text.Replace("'", "").Replace(",", ""))) & "',"
                    ls_VBduedate = "'" & MakeUSDATE(CDate(txtDueDate.Text.Replace("'", "").Replace(",", ""))) & "',"
                    ls_now = "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "', "
                    ls_Termstr = "'" & ddVBTerm.SelectedValue.ToString.Replace("'", "''") & "'"

            End Select

            ls_QBstr = ""
            ls_QBstr = "UPDATE VendorBill SET "

            ls_QBstr = ls_QBstr & "BillRef = '" & gf_CleanString(txtReference.Text) & "', "
            ls_QBstr = ls_QBstr & "BillDate= " & ls_VBdate & ""
            ls_QBstr = ls_QBstr & "BillDueDate =" & ls_VBduedate & ""
            ls_QBstr = ls_QBstr & "BillMemo = '" & gf_CleanString(txtMemo.Text) & "',"
            ' The trailing comma, and for non-JET the space, is trimmed because LastUpdated may be
            ' the last SET column before WHERE.
            ls_QBstr = ls_QBstr & "LastUpdated = " & ls_now.TrimEnd(" "c, ","c) & ""

            ' TermID and APAccountID are added, each with a leading comma, only when the list has
            ' a selection.
            If ddVBTerm.SelectedValue <> String.Empty Then
                ls_QBstr = ls_QBstr & ", TermID = " & ls_Termstr & ""

            End If

            If ddAcctPayable.SelectedValue <> String.Empty Then
                ls_QBstr = ls_QBstr & ",APAccountID='" & ddAcctPayable.SelectedValue.ToString.Replace("'", "''") & "'"

            End If

            ' The key goes through gf_GetBackendCompatibleGuidString so it matches the provider's
            ' ID format.
            ls_QBstr = ls_QBstr & " WHERE VendorBillID = " & gf_GetBackendCompatibleGuidString(ViewState("VendorBillGuidID")) & ";"

            gf_ExecuteQuery(Session("cnGlobal"), ls_QBstr)

        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try
    End Sub
End Class
