' Fills the project's tax and invoice checkboxes from the Client row whose ID is typed in the
' client box, or shows a modal alert when no such client exists. This code only sets a box while
' that box is unchecked, so a tick the user already made is kept, and a client flag can add a tick
' but never clear one.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports System.Web.UI.WebControls.DataGrid
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.Configuration.ConfigurationManager
Imports System.Web.HttpServerUtility
Imports System.Math
Imports BQTimeLock2015Netx64
Partial Class Project_ProjectEdit
    Inherits BasePage

    Private Sub fp_UseClientTaxExp()
        Dim szsql As String
        szsql = "SELECT NoTax,Joint_Invoice,Email_Invoice,MSTNoItemTax,METNoItemTax "
        ' Single quotes in the typed ID are doubled so the value stays inside the SQL string
        ' literal.
        szsql = szsql & "FROM Client WHERE ClientID = '" & Replace(Trim(txtClientAjax.Text), "'", "''") & "';"
        Dim dt As DataTable
        dt = New DataTable
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), szsql, 1, 10, 10, True)
        If dt.Rows.Count > 0 Then
            If chkTaxExempted.Checked = True Then
            Else
                chkTaxExempted.Checked = dt.Rows(0)("NoTax")
            End If

            If chkJoint_Invoice.Checked = True Then
            Else
                chkJoint_Invoice.Checked = dt.Rows(0)("Joint_Invoice")
            End If

            If chkEmail_Invoice.Checked = True Then
            Else
                chkEmail_Invoice.Checked = dt.Rows(0)("Email_Invoice")
            End If

            If chkMSTExcServiceTax.Checked = True Then
            Else
                ' When MSTNoItemTax is null, the box keeps its current unchecked state instead of
                ' taking a value.
                If IsDBNull(dt.Rows(0)("MSTNoItemTax")) = False Then
                    chkMSTExcServiceTax.Checked = dt.Rows(0)("MSTNoItemTax")
                End If
            End If

            If chkMETExcExpenseTax.Checked = True Then
                Exit Sub
            Else
                ' METNoItemTax follows the same null rule as MSTNoItemTax above.
                If IsDBNull(dt.Rows(0)("METNoItemTax")) = False Then
                    chkMETExcExpenseTax.Checked = dt.Rows(0)("METNoItemTax")
                End If
            End If

        Else
            ' The alert title and the client wording come from session values, so the message uses
            ' the configured custom labels.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", CStr("<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','" & Session("Client_CustomLabel") & " ID does not Exist in database.' ); </script>"))

        End If

    End Sub

End Class
