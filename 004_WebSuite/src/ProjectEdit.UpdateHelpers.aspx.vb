Option Strict Off
Option Explicit On

Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class Project_ProjectEdit
    Inherits BasePage

    ''' <summary>
    ''' Helper routines for the project edit page write the user's edits to the database by building
    ''' SQL text and running it on the connection held in Session("cnGlobal"). One routine scales a
    ''' contract amount by a percent and repeats the change down the project's phases. Others push
    ''' custom invoice numbering or a status to a list of project IDs, turn time entries billable or
    ''' not billable, and copy a new client ID across transaction, project and payment rows. The
    ''' journal routine reads before-values and change flags from hidden page fields, writes a note
    ''' describing the changes, and then resets those fields for the next save.
    ''' </summary>
    Protected WithEvents txtPONumber As TextBox
    ''' <summary>
    ''' When not empty, the journal routine parses this text with CDate and compares the result with
    ''' the tracked previous due date.
    ''' </summary>
    Protected WithEvents txtProjDueDate As TextBox

#Region "Functions"
#Region "JournalEntry"
    ''' <summary>
    ''' Sets the project's contract amount to percent of the given amount and splits it into labor
    ''' and expense parts. When the hidden flag is "True", it recurses into each child phase. Each
    ''' child call receives curContAmt, the amount this call received, not the scaled result. For
    ''' example, with a top amount of 10000, a phase at 25% gets 2500, and that phase's own children
    ''' also take their percent of 10000.
    ''' </summary>
    Private Sub fp_ChangeContAmtForPhases(ByVal strProject As String, ByVal strContractAmountParent As String, ByVal percent As Integer)
        Dim strSQL As String = ""
        Dim i As Integer
        Dim curContAmt As Decimal = CDec(strContractAmountParent)
        Dim newCostContAmt As Decimal = curContAmt * percent / 100
        ' A zero or negative result skips every update, including the phase recursion, so percent
        ' 0 leaves the project and its phases unchanged.
        If newCostContAmt > 0 Then
            strSQL = "Update Project set ProjectConAmt = " & gf_CleanNumber(newCostContAmt) & " where ProjectID = '" & strProject.Replace("'", "''") & "'"
            gf_ExecuteQuery(Session("cnGlobal"), strSQL)
            Try
                strSQL = "SELECT ContractExpAmount FROM Project WHERE ProjectID = '" & strProject.Replace("'", "''") & "';"
                Dim curContExpAmt As String = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                ' A NULL or missing expense amount comes back empty and counts as zero.
                If (curContExpAmt = "") Then
                    curContExpAmt = "0"
                End If

                ' Labor is the new contract amount less the stored expense. For example, 2500 -
                ' 400 = 2100. The result is held as a String and turned back into a number with
                ' CDec below, and it goes negative when expense exceeds the amount.
                Dim newCostContLaborAmt As String = newCostContAmt - CDec(curContExpAmt)

                'Projects
                strSQL = "UPDATE Project SET ContractLaborAmount = " & _
                    gf_CleanNumber(CDec(newCostContLaborAmt)) & "," & _
                    "ContractExpAmount = " & _
                    gf_CleanNumber(CDec(curContExpAmt)) & " " & _
                    "WHERE ProjectID = '" & strProject.Replace("'", "''") & "';"
                ' The expense value is written back unchanged. An exception anywhere in this block
                ' is caught with no action, so control still reaches the phase step.
                gf_ExecuteQuery(Session("cnGlobal"), strSQL)
            Catch ex As Exception
            End Try

            If hdnContAmtChangeForPhases.Value = "True" Then

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ' Children are rows whose ParentProjectID is this project and whose
                    ' PhasePercent is set. Rows without a percent are left alone.
                    strSQL = "SELECT * FROM Project where ParentProjectID = '" & strProject.Replace("'", "''") & "' and PhasePercent IS NOT NULL"
                Else
                    strSQL = "SELECT * FROM Project where ParentProjectID = '" & strProject.Replace("'", "''") & "' and PhasePercent IS NOT NULL"
                End If
                Dim dt As New DataTable
                Dim da As New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                Try
                    da.Fill(dt)
                    If dt.Rows.Count > 0 Then
                        For i = 0 To dt.Rows.Count - 1
                            ' PhasePercent is converted to Integer when passed, so a fractional
                            ' percent is rounded by the language's conversion rules.
                            fp_ChangeContAmtForPhases(dt.Rows(i)("ProjectID"), curContAmt, dt.Rows(i)("PhasePercent"))
                        Next
                    End If
                Catch e As Exception
                Finally
                    ' The adapter and table are disposed in Finally even when the fill or a
                    ' recursive call throws.
                    da.Dispose()
                    dt.Dispose()
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' pHierarchyData is placed into the IN list as given, so the caller must pass it already
    ''' quoted and comma-separated. CInt of a checked box is -1 and of an unchecked box is 0, which
    ''' matches the -1/0 flag style used for TEBill below.
    ''' </summary>
    Private Sub fp_UpdatetProjectPhasesCustInvNo(ByVal pHierarchyData As String)
        Dim strSQL As String
        strSQL = "UPDATE Project SET "
        strSQL = strSQL & "UseCustomInvNum = " & CInt(chkCustInvoiceNo.Checked) & ","
        strSQL = strSQL & gf_AppendSQLUpdateString("InvNum", txtLastInvNo.Text, "String", "JET") & ","
        strSQL = strSQL & gf_AppendSQLUpdateString("InvPrefix", txtLastInvNoPrefix.Text, "String", "JET") & ","
        strSQL = strSQL & gf_AppendSQLUpdateString("InvPostFix", txtLastInvNoSuffix.Text, "String", "JET") & ""

        strSQL = strSQL & " WHERE ProjectID IN (" & pHierarchyData & ");"
        ' Any failure of the update is caught and not reported to the caller.
        Try
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
        Catch ex As Exception
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Applies the selected status to every ID in the list. There is no Try here, so a database
    ''' error reaches the caller.
    ''' </summary>
    Private Sub fp_UpdatetProjectPhasesStatus(ByVal pHierarchyData As String)
        Dim strSQL As String
        strSQL = "UPDATE Project SET "
        strSQL = strSQL & "ProjectStatus = '" & cmbStatus.SelectedValue.Replace("'", "''") & "'"
        strSQL = strSQL & " WHERE ProjectID IN (" & pHierarchyData & ");"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
    End Sub
    ''' <summary>
    ''' Builds one ProjectJournal INSERT whose Notes column describes what changed on this save. The
    ''' GUID and date literals change form with the data provider: JET uses {guid {...}} and #date#,
    ''' SQL uses quoted text, and other providers take the quoted GUID with the # date.
    ''' </summary>
    Private Sub fp_InsertProjectJournalEntery()

        Dim s As String = String.Empty
        Dim oGuid As System.Guid = System.Guid.NewGuid
        Dim strGuid As String = oGuid.ToString
        Dim strNotes As String
        Dim dtDueDate As String
        s = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
        s += "LinkID,LastUpdated) VALUES("
        If UCase(Session("gs_DataProvider")) = "JET" Then
            s = s & " {guid {" & strGuid & "}},"
        Else
            s = s & " '{" & strGuid & "}',"
        End If
        s = s & "'" & Session("ProjectID").ToString.Trim.Replace("'", "''") & "',"
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            s = s & "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "',"
        Else
            s = s & "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#,"
        End If
        s = s & "'" & Session("gs_UserID").ToString.Replace("'", "''") & "',"
        strNotes = ""
        dtDueDate = ""

        ' Produces two lines for a changed contract amount. For example, a change from 1000 to
        ' 1500 reports both values and a difference of 500. Math.Abs makes the difference positive
        ' in either direction.
        If hdnContractAmountChanged.Value = "True" Then
            Dim strPrevContAmtValue As String = FormatCurrency(CDec(hdnPrevContractAmtValue.Value), gs_DecimalPlacesForAmounts)
            Dim strNewContAmtValue As String = FormatCurrency(CDec(txtContractAmt.Text.Trim()), gs_DecimalPlacesForAmounts)
            strNotes = "Contract Amount Modified from " & strPrevContAmtValue & " to " & strNewContAmtValue & vbCrLf
            Dim changedContAmount As Decimal = Math.Abs(CDec(hdnPrevContractAmtValue.Value) - CDec(txtContractAmt.Text.Trim()))
            strNotes += Session("gs_Project_CusLabels_0") + " contract amount has been increased/decreased from " & strPrevContAmtValue & " to " & strNewContAmtValue & " by " & FormatCurrency(changedContAmount, gs_DecimalPlacesForAmounts) & vbCrLf
            ' Each flag is set back to "False" once used, so the next save does not repeat the
            ' note.
            hdnContractAmountChanged.Value = "False"
        End If
        If hdnContractTypeChanged.Value = "True" Then
            strNotes = strNotes & "Contract Type Modified from " & hdnPrevContractType.Value & " to " & cmbContractType.SelectedValue.Trim() & vbCrLf
            hdnContractTypeChanged.Value = "False"
        End If
        If hdnProjectStatusChanged.Value = "True" Then
            strNotes = strNotes & "Project Status Modified from " & hdnPrevProjectStatus.Value & " to " & cmbStatus.SelectedValue.Trim() & vbCrLf
            hdnProjectStatusChanged.Value = "False"
        End If
        ' Both hidden fields are split on Chr(254). The previous values are positional: 0 client,
        ' 1 manager, 2 PO number, 3 service fee schedule, 4 expense fee schedule, 5 term, 6 due
        ' date. Any field listed here needs an entry at its index.
        Dim changedFields As String() = hdnProjectChangeTrackFields.Value.Split(Chr(254))
        Dim changedPreviousValues As String() = hdnProjectChangeTrackPrevValues.Value.Split(Chr(254))

        ' A field adds a line only when it is listed and its value really differs from the
        ' previous one.
        If changedFields.Contains("Client") AndAlso Not changedPreviousValues(0) = txtClientAjax.Text Then
            strNotes = strNotes & "Project Client Changed from " & changedPreviousValues(0) & " to " & txtClientAjax.Text.Trim() & vbCrLf
        End If
        If changedFields.Contains("ProjectManager") AndAlso Not changedPreviousValues(1) = txtMangr.Text Then
            strNotes = strNotes & "Project Manager Changed from " & changedPreviousValues(1) & " to " & txtMangr.Text.Trim() & vbCrLf
        End If
        If changedFields.Contains("PONumber") AndAlso Not changedPreviousValues(2) = txtPONumber.Text Then
            strNotes = strNotes & "Purchase Order Number Modified from " & changedPreviousValues(2) & " to " & txtPONumber.Text.Trim() & vbCrLf
        End If
        If changedFields.Contains("SFS") AndAlso Not changedPreviousValues(3) = cmbFS2.SelectedValue Then
            strNotes = strNotes & "Service Fee Schedule Modified from " & changedPreviousValues(3) & " to " & cmbFS2.SelectedValue.Trim() & vbCrLf
        End If
        If changedFields.Contains("EFS") AndAlso Not changedPreviousValues(4) = cmbFSExp2.SelectedValue Then
            strNotes = strNotes & "Expense Fee Schedule Modified from " & changedPreviousValues(4) & " to " & cmbFSExp2.SelectedValue.Trim() & vbCrLf
        End If
        If changedFields.Contains("Term") AndAlso Not changedPreviousValues(5) = ddProjectTerm.SelectedValue Then
            strNotes = strNotes & "Payment Term Modified from " & changedPreviousValues(5) & " to " & ddProjectTerm.SelectedValue.Trim() & vbCrLf
        End If

        If Not txtProjDueDate.Text = "" Then
            ' dtDueDate is a String, so the parsed date, or Today below, is turned back into text
            ' in the current culture before it is compared with the stored previous value.
            dtDueDate = CDate(txtProjDueDate.Text)
        Else
            dtDueDate = Today
        End If

        If changedFields.Contains("ProjectDueDate") AndAlso Not changedPreviousValues(6) = dtDueDate Then
            ' The placeholder "MM/DD/YYYY" as the previous value means no earlier date existed, so
            ' the note leaves out the "from" part.
            If changedPreviousValues(6) = "MM/DD/YYYY" Then
                strNotes = strNotes & "Project Due Date has been Changed to " & dtDueDate
            Else
                strNotes = strNotes & "Project Due Date has been Changed  from " & changedPreviousValues(6) & " to " & dtDueDate
            End If
        End If

        ' The tracked-field list is set to "False" rather than emptied. After the split on the
        ' next save, it holds no real field name, so no field lines are written until the page
        ' fills it again.
        hdnProjectChangeTrackFields.Value = "False"
        hdnProjectChangeTrackPrevValues.Value = ""

        hdnPrevContractType.Value = ""
        ' The current selections are stored as the new before-values, so the next change is
        ' described against what is being saved now.
        hdnPrevContractType.Value = cmbContractType.SelectedValue.Trim()
        hdnPrevProjectStatus.Value = ""
        hdnPrevProjectStatus.Value = cmbStatus.SelectedValue.Trim()

        s = s & "'" & strNotes.Replace("'", "''") & "',"
        ' Status, JType and LinkID get fixed values. LastUpdated uses the same UTC timestamp
        ' format as JDate.
        s = s & -1 & ","
        s = s & 4 & ","
        s = s & "'" & 0 & "',"
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            s = s & "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "')"
        Else
            s = s & "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#)"
        End If

        gf_ExecuteQuery(Session("cnGlobal"), s)
        ' The event log entry is written only after the insert call returns.
        Call WriteToEventLogFile(Session("gs_UserID").ToString, "Project Notes", "New", Session("ProjectID").ToString.Trim)

    End Sub
    Private Sub fp_MarkTEBillableStatus(ByVal blnBillable As Boolean)
        'Mark TE records with task/OE categories that are Billable as Billable This
        'step is a user definable option.
        Dim strSQL As String = String.Empty
        ' When true, only entries now at 0 whose activity is marked billable (-1) become -1. When
        ' false, every -1 entry of the project goes to 0, whatever its activity.
        If blnBillable = True Then
            'Mark Labor items billable - those set to be Billable

            ' This code updates any cost entries that are already marked as totally billable
            strSQL = "UPDATE TimeEntry SET TEBill = -1 WHERE ((ProjectID = '" & Replace(CStr(Session("ProjectID")), "'", "''")
            strSQL = strSQL & "') AND (TEBill = 0) " & " AND (ActivityID IN (SELECT ActivityID FROM "
            strSQL = strSQL & "Activity WHERE ActivityBillable = -1)));"

        ElseIf blnBillable = False Then

            strSQL = "UPDATE TimeEntry SET TEBill = 0 WHERE ((ProjectID = '" & Replace(CStr(Session("ProjectID")), "'", "''")
            strSQL = strSQL & "') AND (TEBill = -1));"
        End If
        ' A Boolean is always True or False, so one of the branches above always sets strSQL
        ' before it runs.
        gf_ExecuteQuery(Session("cnGlobal"), strSQL)
    End Sub
    'this update the time transactions and Project table 
    Private Sub fp_UpdatedClientID()
        'This is to update the ClientID in transaction tables
        Dim strSQL As String
        ' Runs three separate updates that copy the typed client ID into the project's
        ' transactions, both client columns of the project, and the payments linked through those
        ' transactions. The payment subquery picks rows by ProjectID, so the earlier transaction
        ' update does not change which payments match.
        strSQL = "UPDATE TransactionTable SET TransactionTable.ClientID = '" & txtClientAjax.Text.Replace("'", "''") & "' "
        strSQL = strSQL & "WHERE TransactionTable.ProjectID = '" & Replace(CStr(Session("ProjectID")), "'", "''") & "';"
        gf_ExecuteQuery(Session("cnGlobal"), strSQL)

        'This is to update both the CliConID and ClientID in project table
        strSQL = "UPDATE Project SET Project.CliConID = '" & txtClientAjax.Text.Replace("'", "''") & "',Project.ClientID='" & txtClientAjax.Text.Replace("'", "''") & "' "
        strSQL = strSQL & "WHERE Project.ProjectID = '" & Replace(CStr(Session("ProjectID")), "'", "''") & "';"
        gf_ExecuteQuery(Session("cnGlobal"), strSQL)

        'This is to update the ClientID in payment tables
        strSQL = "UPDATE Payment SET Payment.ClientID = '" & txtClientAjax.Text.Replace("'", "''") & "' "
        strSQL = strSQL & "WHERE Payment.PayID IN "
        strSQL = strSQL & "(SELECT TransactionTable.PayID FROM TransactionTable WHERE "
        ' Only payments whose PayID appears on one of this project's transaction rows are updated.
        strSQL = strSQL & "TransactionTable.ProjectID = '" & Replace(CStr(Session("ProjectID")), "'", "''") & "');"
        gf_ExecuteQuery(Session("cnGlobal"), strSQL)

    End Sub
#End Region

#End Region

End Class
