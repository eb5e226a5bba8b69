Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.Mail
Imports System.Math
Imports System.Web.Security

Partial Public Class br
    Inherits BasePage

#Region "Main Billing Code"
    Private Sub fp_GenerateBills()
        Dim lb_GenerateBill As Boolean
        Dim ls_wClause As String = ""
        Dim ls_ErrorText As String = ""

        Try
            ' Stored percentage edits are applied first, so the bills built below use them. The
            ' flag is then reset so a later postback does not apply them again.
            If hdnPercentageChanged.Value Then
                UpdateProjectPercentages()
                hdnPercentageChanged.Value = False
            End If

            'Change everything in TimeEntry & ExpLog as Locked from the UnSaved Billing Review, to N.
            Call fp_ChangeLtoN()
            'This test will determine if we should generate a bill or not.
            'If we are viewing by Project ID, we check to see if the From Project ID field
            'and the To Project ID field are empty or not.  If they are both empty we
            'check if the 2 fields each have values.
            'Elite changes above viewing by which Bill will build. So if they opt View By Employee Manager we make sure they have given both the ID's
            lb_GenerateBill = True
            ' The case labels come from the session's custom labels. The dropdown text must match
            ' them exactly, and the first matching case wins.
            Select Case cmbViewBy.Text
                Case Session("Client_CustomLabel")

                    ' When only one ID is given it is copied to the other box, so the range holds
                    ' one value. The error is raised only when both boxes are blank. For example,
                    ' From C100 with To blank gives BETWEEN 'C100' AND 'C100'.
                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text
                    If txtIDFrom.Text.Trim = "" And txtIDTo.Text.Trim = "" Then
                        lb_GenerateBill = False
                        ls_ErrorText = "You must enter a " & Session("Client_CustomLabel") & " ID before generating bills."
                    Else
                        ' BETWEEN compares the IDs as text. For example, P10 falls between P1 and
                        ' P2.
                        ls_wClause = " (Project.ClientID BETWEEN '" & fp_EscapeSqlText(txtIDFrom.Text.Trim) & "' AND '" & fp_EscapeSqlText(txtIDTo.Text.Trim) & "') "
                    End If

                Case Session("gs_Project_CusLabels_0")

                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text
                    If txtIDFrom.Text.Trim = "" And txtIDTo.Text.Trim = "" Then
                        lb_GenerateBill = False
                        ls_ErrorText = "You must enter a " & Session("gs_Project_CusLabels_0") & " ID before generating bills."
                    Else
                        'This is a workaround for not displaying recurring projects with status of "Hold" on the view by Projects tab, and these Project Ids are sent from Calender module
                        If ls_ProjectFromReminder.Trim <> String.Empty Then
                            ls_wClause = " (Project.ProjectID in (" & fp_QuoteSqlList(ls_ProjectFromReminder) & ")) "
                            'Check for Project Status = "Hold" doesnt work for Recurring charges
                        Else
                            ' A typed range leaves out projects on Hold.
                            ls_wClause = " (Project.ProjectID BETWEEN '" & fp_EscapeSqlText(txtIDFrom.Text.Trim) & "' AND '" & fp_EscapeSqlText(txtIDTo.Text.Trim) & "') AND Project.ProjectStatus <> 'Hold' "
                        End If
                    End If
                    'Elite changes above viewing by which Bill will build. So if they opt View By Employee Manager we make sure they have given both the ID's


                Case Session("gs_Project_CusLabels_0") & " Manager"
                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text
                    If txtIDFrom.Text.Trim = "" And txtIDTo.Text.Trim = "" Then
                        lb_GenerateBill = False
                        ls_ErrorText = "You must enter an " & Session("gs_Project_CusLabels_0") & " Manager" & " before generating bills."
                    Else
                        ls_wClause = " (Project.EmployeeID BETWEEN '" & fp_EscapeSqlText(txtIDFrom.Text.Trim) & "' AND '" & fp_EscapeSqlText(txtIDTo.Text.Trim) & "') "
                    End If

                Case Session("Client_CustomLabel") & " Manager"

                    'the query should return the common Bill ID of the relative projects for the specified ' Manager
                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text
                    If txtIDFrom.Text.Trim = "" And txtIDTo.Text.Trim = "" Then
                        lb_GenerateBill = False
                        ls_ErrorText = "You must enter an " & Session("Client_CustomLabel") & " Manager" & " before generating bills."
                    Else
                        'Modified the query to fetch all the Projects belongs to the particular Client for the Selected Manager in the Range(From and To)
                        ls_wClause = " (Project.ClientID IN ( SELECT ClientID FROM Client WHERE EmployeeID BETWEEN '" & fp_EscapeSqlText(txtIDFrom.Text.Trim) & "' AND '" & fp_EscapeSqlText(txtIDTo.Text.Trim) & "')) "
                    End If

                Case "Contract Type"
                    'Elite Upgrade
                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text
                    If txtIDFrom.Text.Trim = "" And txtIDTo.Text.Trim = "" Then
                        lb_GenerateBill = False
                        ls_ErrorText = "You must enter Contract Type before generating bills."
                    Else
                        ' When both boxes hold the same value, an equality test is used instead of
                        ' a range.
                        If txtIDFrom.Text.Trim = txtIDTo.Text.Trim Then
                            ls_wClause = " (Project.ProjectConType = '" & fp_EscapeSqlText(txtIDFrom.Text.Trim) & "') "
                        Else
                            ls_wClause = " (Project.ProjectConType BETWEEN '" & fp_EscapeSqlText(txtIDFrom.Text.Trim) & "' AND '" & fp_EscapeSqlText(txtIDTo.Text.Trim) & "') "
                        End If
                    End If
                    'Elite Upgrade
                Case Session("Client_CustomLabel") & " Group"
                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text
                    If txtIDFrom.Text.Trim = "" And txtIDTo.Text.Trim = "" Then
                        lb_GenerateBill = False
                        ls_ErrorText = "You must enter a " & Session("Client_CustomLabel") & " Group before generating bills."
                    Else
                        ls_wClause = " (Project.ClientID IN ( SELECT ClientID FROM ClientGroupDetail WHERE CGID BETWEEN '" & fp_EscapeSqlText(txtIDFrom.Text.Trim) & "' AND '" & fp_EscapeSqlText(txtIDTo.Text.Trim) & "')) "
                    End If

                Case Session("gs_Project_CusLabels_0") & " Group"

                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text
                    If txtIDFrom.Text.Trim = "" And txtIDTo.Text.Trim = "" Then
                        lb_GenerateBill = False
                        ls_ErrorText = "You must enter a " & Session("gs_Project_CusLabels_0") & " Group before generating bills."
                    Else
                        ls_wClause = " (Project.ProjectID IN ( SELECT ProjectID FROM ProjectGroupDetail WHERE PGID BETWEEN '" & fp_EscapeSqlText(txtIDFrom.Text.Trim) & "' AND '" & fp_EscapeSqlText(txtIDTo.Text.Trim) & "')) "
                    End If

                Case Session("gs_Project_CusLabels_0") & " Manager Group"

                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text
                    If txtIDFrom.Text.Trim = "" And txtIDTo.Text.Trim = "" Then
                        lb_GenerateBill = False
                        ls_ErrorText = "You must enter an " & Session("gs_Project_CusLabels_0") & " Group before generating bills."
                    Else
                        ls_wClause = " (Project.EmployeeID IN ( SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID BETWEEN '" & fp_EscapeSqlText(txtIDFrom.Text.Trim) & "' AND '" & fp_EscapeSqlText(txtIDTo.Text.Trim) & "')) "
                    End If

                Case Else
                    lb_GenerateBill = False
                    ls_ErrorText = "Please select the appropriate value for the View By box before generating bills."

            End Select

            ' When validation fails, the function returns here, so no billing queries run.
            If lb_GenerateBill = False Then
                Alert.Show(ls_ErrorText, "", False, "", Me.Page.Title)
                Return
            End If

            ' A named period gives the dates it stands for; As Of and Custom take the typed ones.
            If cmbPeriod.Text <> "As Of" AndAlso cmbPeriod.Text <> "Custom" Then
                Dim ldFrom, ldTo As Date
                gp_selStaticDate(cmbPeriod.Text, ldFrom, ldTo)
                txtDateFrom.Text = ldFrom
                txtDateTo.Text = ldTo
            End If

            'RetrieveBills() appends new data to the dataset (f_dtBillingReview).
            'Here we need to make sure that the dataset has no traces of old bills
            'in case the user has generated old bills successively.
            Call fp_GetProjSettings(ls_wClause)

            ' The project settings are read before the table is cleared. The clear must come
            ' before the retrieve because the retrieve adds rows to this table.
            f_dtBillingReview.Clear()

            Call fp_RetrieveBills(ls_wClause)
            ' Recurring projects are added after the time and expense bills, under the same
            ' filter.
            Call fp_AddRecurringProjects(ls_wClause)
            ' The last invoice number is saved only after both retrievals succeed. An exception
            ' skips this line.
            strTempInvNum = gs_LastInvNum

        Catch ex As Exception
            ' Any error above, including one from reading the hidden flag, ends generation here.
            gp_ExceptionHandler(ex, False, "")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Doubles single quotes so the value stays inside one SQL string literal. Nothing is passed
    ''' back unchanged.
    ''' </summary>
    Private Shared Function fp_EscapeSqlText(ByVal value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Splits a comma list into quoted SQL literals. Items may be bare or single-quoted, and a
    ''' doubled quote inside quotes stands for one quote. Commas inside quotes stay in the item, and
    ''' whitespace outside quotes is dropped, even inside a bare item. Empty items are skipped. For
    ''' example, P1, 'A,B', 'O''Neil' gives 'P1','A,B','O''Neil'.
    ''' </summary>
    Private Shared Function fp_QuoteSqlList(ByVal value As String) As String
        Dim items As New System.Collections.Generic.List(Of String)
        Dim current As New System.Text.StringBuilder
        Dim inQuote As Boolean = False
        Dim i As Integer = 0
        While i < value.Length
            Dim c As Char = value(i)
            If inQuote Then
                If c = "'"c Then
                    If i + 1 < value.Length AndAlso value(i + 1) = "'"c Then
                        current.Append("'"c)
                        i += 1
                    Else
                        inQuote = False
                    End If
                Else
                    current.Append(c)
                End If
            ElseIf c = "'"c Then
                inQuote = True
            ElseIf c = ","c Then
                ' Each item is escaped again here, so a quote kept from the input cannot end the
                ' literal early.
                If current.Length > 0 Then items.Add("'" & fp_EscapeSqlText(current.ToString) & "'")
                current.Length = 0
            ElseIf Not Char.IsWhiteSpace(c) Then
                current.Append(c)
            End If
            i += 1
        End While
        If current.Length > 0 Then items.Add("'" & fp_EscapeSqlText(current.ToString) & "'")
        ' With no items, IN (NULL) matches no project, and the SQL stays valid.
        If items.Count = 0 Then Return "NULL"
        Return String.Join(",", items.ToArray())
    End Function

    ''' <summary>
    ''' Releases rows that this browser session's unsaved review locked. Only rows whose BRID is the
    ''' session GUID are touched. The status reset must run before BRID is cleared, because once
    ''' BRID is NULL the locked rows can no longer be found.
    ''' </summary>
    Private Sub fp_ChangeLtoN()
        Dim cn As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
        Dim ls_SQL As String

        Try
            ls_SQL = "UPDATE TimeEntry SET TEBillStatus = 'N' "
            ls_SQL = ls_SQL & "WHERE (TEBillStatus = 'L')"
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    ' Jet takes a GUID literal in this form. Other providers compare BRID against
                    ' the braced text form.
                    ls_SQL = ls_SQL & " AND BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                Case Else
                    ls_SQL = ls_SQL & " AND BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
            End Select
            gf_ExecuteQuery(cn, ls_SQL)

            ls_SQL = "UPDATE ExpenseLog SET ELBilled = 'N' "
            ls_SQL = ls_SQL & "WHERE (ELBilled = 'L')"
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    ls_SQL = ls_SQL & " AND BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                Case Else
                    ls_SQL = ls_SQL & " AND BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
            End Select
            gf_ExecuteQuery(cn, ls_SQL)

            ls_SQL = "UPDATE TimeEntry SET BRID = NULL "
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    ls_SQL = ls_SQL & " WHERE BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                Case Else
                    ls_SQL = ls_SQL & " WHERE BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
            End Select
            gf_ExecuteQuery(cn, ls_SQL)

            ls_SQL = "UPDATE ExpenseLog SET BRID = NULL "
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    ls_SQL = ls_SQL & " WHERE BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                Case Else
                    ls_SQL = ls_SQL & " WHERE BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
            End Select
            gf_ExecuteQuery(cn, ls_SQL)
        Catch ex As Exception

        Finally
        End Try

    End Sub

#End Region

End Class
