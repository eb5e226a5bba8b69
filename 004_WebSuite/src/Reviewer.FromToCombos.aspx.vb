' Fills the reviewer page's From and To range pickers according to the current "view by" choice.
' The chosen text picks a category key, and ff_Build_ddTables turns that key, the user, the record
' cap, the data provider and the shared session connection into a table of IDs. If the session is
' live, the period options are refreshed too. Then, depending on the selected index, either the
' two dropdowns get that table or they are hidden and emptied in favour of text boxes with list
' images.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
#End Region

Partial Public Class Reviewer : Inherits BasePage

    Private Sub fp_FillFromToCombos()
        Try
            Dim dt As DataTable = New DataTable
            Dim dtTo As DataTable = New DataTable

            ' Matching uses the item's display text, not its value, so each Case below must build
            ' exactly the same string the list shows.
            Dim strColumn As String = cmbViewBy.SelectedItem.Text

            ' Both dropdowns show and return the same "ID" column, so the selected value equals
            ' what the user sees.
            cmbFrom.DataValueField = "ID"
            cmbFrom.DataTextField = "ID"
            cmbTo.DataValueField = "ID"
            cmbTo.DataTextField = "ID"

            blnFilter = chkFilters.Checked

            Select Case strColumn

                ' Case texts are built at run time from session custom labels; for example, a
                ' label "Staff" yields "Staff Groups". The combined list and "Approved By" share
                ' one lookup.
                Case "All " & Session("gs_Employee_CusLabels_0") & "s and " & Session("VNDRCustonLabel") & "s",
                "Approved By"
                    dt = ff_Build_ddTables("AllEmpAndVen", blnFilter, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case Session("gs_Employee_CusLabels_0") & "s Only"
                    dt = ff_Build_ddTables("EmpOnly", blnFilter, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case Session("VNDRCustonLabel") & "s Only"
                    dt = ff_Build_ddTables("VenOnly", blnFilter, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case Session("gs_Employee_CusLabels_0") & " Groups"
                    ' Group and client lookups pass True here, so the filter checkbox affects only
                    ' the individual and project lists.
                    dt = ff_Build_ddTables("EmpGroup", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case Session("VNDRCustonLabel") & " Groups"
                    dt = ff_Build_ddTables("VenGroup", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case Session("gs_Project_CusLabels_0") & "s"
                    dt = ff_Build_ddTables("Projects", blnFilter, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case Session("gs_Project_CusLabels_0") & " Groups"
                    dt = ff_Build_ddTables("ProjectGroups", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case Session("Client_CustomLabel") & "s"
                    dt = ff_Build_ddTables("Client", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case Session("Client_CustomLabel") & " Groups"
                    dt = ff_Build_ddTables("ClientGroups", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
            End Select

            ' The comparison is against the string "False", so the controls are only rearranged
            ' while that session flag holds that text.
            If Session("SessionExpired") = "False" Then
                gp_FillDateRangeOptionsReviewer(cmbPeriod)

                ' Position, not text, chooses the mode, so reordering cmbViewBy's items changes
                ' which views get dropdowns.
                If cmbViewBy.SelectedIndex = 3 Or cmbViewBy.SelectedIndex = 4 Or cmbViewBy.SelectedIndex = 6 Then
                    cmbFrom.Visible = True
                    cmbTo.Visible = True
                    txtTo.Visible = False
                    txtFrom.Visible = False
                    imgListFrom.Visible = False
                    imgListTo.Visible = False

                    cmbFrom.DataSource = dt
                    cmbFrom.DataBind()

                    ' The To list binds the same table as the From list, so both offer identical
                    ' choices.
                    cmbTo.DataSource = dt
                    cmbTo.DataBind()

                    cmbFrom.Focus()
                Else
                    txtTo.Visible = True
                    txtFrom.Visible = True
                    cmbFrom.Visible = False
                    cmbTo.Visible = False
                    imgListFrom.Visible = True
                    imgListTo.Visible = True

                    ' Clearing the items and setting the index to -1 stops stale IDs from a
                    ' previous view being posted back while the combos are hidden.
                    cmbFrom.Items.Clear()
                    cmbTo.Items.Clear()
                    cmbFrom.SelectedIndex = -1
                    cmbTo.SelectedIndex = -1

                    txtFrom.Focus()
                End If
            End If
        Catch ex As Exception
            ' Any failure, including in data binding, is handed to the shared handler instead of
            ' escaping the page event.
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

End Class
