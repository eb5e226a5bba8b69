' Serves the retainer invoicing, linking, report printing and account updating actions of the
' project edit page. The three retainer invoice handlers each count the child projects of the
' current ID in lblID to choose a Crystal selection formula, then print a template through
' gp_PrintReportNET. When the client confirmation is "True" they also record a RetainerHistory row
' through fp_saveRetainerHistory, which takes its number from fp_getRetainerInvNum.
' fp_UpdateAccounting decodes a delimited change list and applies each account change, keeping the
' previous account IDs in ViewState. Session carries the connection, data provider, ProjectID and
' report path used throughout.
Imports System.IO
Imports System.Web.Mail
Imports System.Data.OleDb
Imports AjaxControlToolkit
Imports System.Math
Imports Telerik.Web.UI
Imports System.Web.Services
Partial Public Class Project_ProjectEdit
    Inherits BasePage

#Region "Globals"
#End Region

#Region "Page Events"
    ''' <summary>
    ''' Builds an ID column that packs PGID, PGNAME and the inactive flag into one string joined by
    ''' " |. ", so one value carries all three; e.g. PGID 'G1', name 'Design', IsInActive -1 gives
    ''' "G1 |. Design |. -1".
    ''' </summary>
    Private Sub fp_FillProjGroups()
        Dim strSQL As String = String.Empty

        ' UCase makes the match case-insensitive; any provider other than "SQL" gets the
        ' Access-style syntax.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ' COALESCE turns a null PGNAME into an empty string so the + concatenation still
            ' yields an ID; the CASE maps the inactive flag to exactly '-1' or '0'.
            strSQL = "SELECT  PGID + ' |. ' +coalesce(PGNAME,'') + " &
                                 "' |. ' + " &
                                 "(" &
                                   "CASE " &
                                   "WHEN ProjectGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, PGNAME AS NAME from ProjectGroup ;"
        Else
            ' Access concatenates with &, and the raw IsInActive value is appended without the
            ' CASE mapping used in the SQL branch.
            strSQL = "SELECT  PGID & "" |. ""  & PGNAME& "" |. ""  & IsInActive AS ID, PGNAME AS NAME from ProjectGroup ;"
        End If

        ' On failure the exception is reported and Session keeps any earlier ProjGroupData.
        Try
            ' dt is not declared in this method, so the table it receives is also left in that
            ' shared variable after the call.
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 100, Session("MaximumRecords"), False)

            Session("ProjGroupData") = dt
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' The group list is refilled before gp_GetLstGroup runs, so the lookup for the project works
    ''' on the fresh lstGroups; without a ProjectID in the request only the refill happens.
    ''' </summary>
    Protected Sub txtProjGrp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjGrp.TextChanged

        proFillLstGroup()
        If Request.Params("ProjectID") IsNot Nothing Then
            gp_GetLstGroup(Request.Params("ProjectID").ToString.Trim, "Project", lstGroups)
        End If

    End Sub

    Protected Sub lnkMemorize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkMemorize.Click
        Dim strParams As String

        ' Every click gets a new GUID as TransactionID; the project ID, contract amount and
        ' trimmed name are URL-encoded, so an amount such as "1,500.00" is sent as "1%2c500.00".
        strParams = "TransactionID=" & Guid.NewGuid.ToString & "&TransactionInvNum=" & Server.UrlEncode(lblID.Text) & "&TransactionInvBillAmt=" & Server.UrlEncode(txtContractAmt.Text) _
        & "&CalledFrom=Project&pName=" & Server.UrlEncode(txtName.Text.Trim)

        Response.Redirect("../Billing/MemorizedInvoicesMain.aspx?" & strParams)
    End Sub


    ''' <summary>
    ''' Unlike the other two templates, this one saves the history row before printing, so the new
    ''' invoice number can narrow the report to that RetainerHistory row.
    ''' </summary>
    Protected Sub lnkRetainerInvoice1_Click(sender As Object, e As EventArgs) Handles lnkRetainerInvoice1.Click
        Dim pReportPath As String
        Dim pPage As Short
        Dim lsRetainerNumber As String = ""
        'save the retainer history and get its invoice number
        If hiddenconfirmRetainerInvoice.Value = "True" Then
            lsRetainerNumber = fp_saveRetainerHistory(lblID.Text.Trim, txtClientAjax.Text.Trim)
        End If
        ' Single-element formula arrays are passed with empty entries, so no report formula is
        ' set.
        Dim sFormulaName(0) As String
        Dim sFormulaValue(0) As String
        pPage = 0

        Dim sCriteria As String = ""
        pReportPath = ""
        Try
            Dim lcmdQuery As String
            lcmdQuery = "SELECT COUNT(*) FROM PROJECT WHERE Project.ParentProjectID='" & Replace(lblID.Text, "'", "''") & "'"
            ' A non-numeric count makes Integer.Parse throw. The Catch then reports the error and
            ' skips printing, but any history row saved above remains.
            Dim lcmd As Integer = Integer.Parse(gf_ExecuteQueryScalar(lcmdQuery, Session("cnGlobal")))
            ' If any project names this one as its parent, the report selects the children by
            ' ParentProjectID; otherwise it selects this project by ProjectID. Equal lower and
            ' upper bounds make the range an exact match, e.g. "P100" with two children gives
            ' {Project.ParentProjectID} >= 'P100' AND <= 'P100', which selects the two children
            ' and not P100 itself.
            If lcmd > 0 Then
                sCriteria = "({Project.ParentProjectID} >= '" & Replace(lblID.Text, "'", "''") & "' AND {Project.ParentProjectID} <= '" & Replace(lblID.Text, "'", "''") & "')"
            Else
                sCriteria = "({Project.ProjectID} >= '" & Replace(lblID.Text, "'", "''") & "' AND {Project.ProjectID} <= '" & Replace(lblID.Text, "'", "''") & "')"
            End If

            ' lsRetainerNumber stays empty when confirmation was not given or when the save
            ' returned "" after a failure, and then the report is not limited to one invoice
            ' number.
            If lsRetainerNumber <> "" Then
                sCriteria = sCriteria & " AND {RetainerHistory.TransactionInvNum}='" & Replace(lsRetainerNumber, "'", "''") & "'"
            End If

            ' ReportsPath is joined directly to a path that begins with a backslash.
            pReportPath = Session("ReportsPath") & "\Payment\Retainer Invoice.rpt"

            gp_PrintReportNET("PV", pReportPath, sCriteria, pPage, sFormulaName, sFormulaValue, "", False, "", False, Nothing, "", False, False, "", Nothing, "", "")

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same selection logic as the first template, but records history only after
    ''' printing, and the returned invoice number is not used.
    ''' </summary>
    Protected Sub lnkRetainerInvoice2_Click(sender As Object, e As EventArgs) Handles lnkRetainerInvoice2.Click
        Dim pReportPath As String
        Dim pPage As Short
        Dim sFormulaName(0) As String
        Dim sFormulaValue(0) As String
        pPage = 0
        Dim sCriteria As String = ""
        pReportPath = ""
        Try

            Dim lcmdQuery As String
            lcmdQuery = "SELECT COUNT(*) FROM PROJECT WHERE Project.ParentProjectID='" & Replace(lblID.Text, "'", "''") & "'"
            Dim lcmd As Integer = Integer.Parse(gf_ExecuteQueryScalar(lcmdQuery, Session("cnGlobal")))
            If lcmd > 0 Then
                sCriteria = "({Project.ParentProjectID} >= '" & Replace(lblID.Text, "'", "''") & "' AND {Project.ParentProjectID} <= '" & Replace(lblID.Text, "'", "''") & "')"
            Else
                sCriteria = "({Project.ProjectID} >= '" & Replace(lblID.Text, "'", "''") & "' AND {Project.ProjectID} <= '" & Replace(lblID.Text, "'", "''") & "')"
            End If
            pReportPath = Session("ReportsPath") & "\Payment\Retainer Invoice with memo.rpt"
            gp_PrintReportNET("PV", pReportPath, sCriteria, pPage, sFormulaName, sFormulaValue, "", False, "", False, Nothing, "", False, False, "", Nothing, "", "")
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
        ' This sits after the Try block, so the history row is recorded even if the count query or
        ' the print threw.
        If hiddenconfirmRetainerInvoice.Value = "True" Then
            fp_saveRetainerHistory(lblID.Text.Trim, txtClientAjax.Text.Trim)
        End If
    End Sub
    ''' <summary>
    ''' Same flow as the memo template with a different report file: select by parent or project,
    ''' print, then record history outside the Try.
    ''' </summary>
    Protected Sub lnkRetainerInvoice3_Click(sender As Object, e As EventArgs) Handles lnkRetainerInvoice3.Click
        Dim pReportPath As String
        Dim pPage As Short
        Dim sFormulaName(0) As String
        Dim sFormulaValue(0) As String
        pPage = 0
        Dim sCriteria As String = ""
        pReportPath = ""
        Try

            Dim lcmdQuery As String
            lcmdQuery = "SELECT COUNT(*) FROM PROJECT WHERE Project.ParentProjectID='" & Replace(lblID.Text, "'", "''") & "'"
            Dim lcmd As Integer = Integer.Parse(gf_ExecuteQueryScalar(lcmdQuery, Session("cnGlobal")))
            If lcmd > 0 Then
                sCriteria = "({Project.ParentProjectID} >= '" & Replace(lblID.Text, "'", "''") & "' AND {Project.ParentProjectID} <= '" & Replace(lblID.Text, "'", "''") & "')"
            Else
                sCriteria = "({Project.ProjectID} >= '" & Replace(lblID.Text, "'", "''") & "' AND {Project.ProjectID} <= '" & Replace(lblID.Text, "'", "''") & "')"
            End If
            pReportPath = Session("ReportsPath") & "\Payment\Retainer Invoice (Template-2).rpt"
            gp_PrintReportNET("PV", pReportPath, sCriteria, pPage, sFormulaName, sFormulaValue, "", False, "", False, Nothing, "", False, False, "", Nothing, "", "")
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
        If hiddenconfirmRetainerInvoice.Value = "True" Then
            fp_saveRetainerHistory(lblID.Text.Trim, txtClientAjax.Text.Trim)
        End If
    End Sub

    ''' <summary>
    ''' Reads the stored counter, increments it, wraps it in the prefix and suffix settings, and
    ''' probes RetainerHistory until the full number is unused. E.g. counter "1005", prefix "R-",
    ''' empty suffix: candidate "R-1006"; if that exists, "R-1007" is tried; when free, 1007 is
    ''' written back and "R-1007" returned. With ls_UpdateInvNum False nothing is persisted, so
    ''' repeated calls yield the same number.
    ''' </summary>
    Private Function fp_getRetainerInvNum(Optional ls_UpdateInvNum As Boolean = True) As String
        Dim ls_RetainerPrefix As String = ""
        Dim ls_RetainerSuffix As String = ""
        Dim ls_RetainerNumber As String = ""
        Dim lsScalar
        Dim ls_TmpRetainerNumber As String
        Dim ls_result As String
        Dim ls_ExecuteQueryScalar As String
        'create a new Retainer Invoice Number
        ls_RetainerNumber = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "RETAINER_INV_NUMBER", "", False, "")
        ' A blank setting becomes "1000", so the first invoice number issued is 1001; a
        ' non-numeric setting makes CInt throw, and with no handler here the exception goes to the
        ' caller.
        If ls_RetainerNumber.Trim = "" Then ls_RetainerNumber = 1000
        ls_RetainerPrefix = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "RETAINER_INV_NUMBER_PREFIX", "", False, "")
        ls_RetainerSuffix = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "RETAINER_INV_NUMBER_SUFIX", "", False, "")
        ls_RetainerNumber = CInt(ls_RetainerNumber) + 1 'get next invoice number 
        ' ViewState holds only the numeric part, refreshed on every bump so it matches the number
        ' finally returned.
        Me.ViewState("ls_RetainerNumber") = ls_RetainerNumber
        ls_TmpRetainerNumber = ls_RetainerPrefix & ls_RetainerNumber & ls_RetainerSuffix
        Do 'check it isnt an invoice already
            'we need to get ready by checking if the current Number exists
            ls_ExecuteQueryScalar = "SELECT COUNT(TransactionInvNum) FROM RetainerHistory WHERE TransactionInvNum='" & Replace(ls_TmpRetainerNumber, "'", "''") & "';"
            ' The count comes back untyped and is compared as text; "" or "0" means the candidate
            ' is free, any other value means it is taken.
            lsScalar = gf_ExecuteQueryScalar(ls_ExecuteQueryScalar, Session("cnGlobal"))
            If lsScalar.ToString <> "" And lsScalar.ToString <> "0" Then
                'Duplicated
                'increase number
                ls_RetainerNumber = CInt(ls_RetainerNumber) + 1
                Me.ViewState("ls_RetainerNumber") = ls_RetainerNumber
                ls_TmpRetainerNumber = ls_RetainerPrefix & ls_RetainerNumber & ls_RetainerSuffix
            Else
                'Available
                Exit Do
            End If
        Loop
        ' Only the numeric part is saved, so the next call starts from the number just issued.
        If ls_UpdateInvNum = True Then
            'update RetainerInv Number for the Company
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "RETAINER_INV_NUMBER", ls_RetainerNumber, False, "")
        End If
        ls_result = ls_TmpRetainerNumber
        Return ls_result
    End Function
    ''' <summary>
    ''' Inserts one RetainerHistory row with an empty memo, the retainer amount, the new number, a
    ''' new GUID and three current UTC timestamps, returning the number or "" on failure. The
    ''' counter is advanced before the insert, so a failed insert still uses up that number.
    ''' </summary>
    Private Function fp_saveRetainerHistory(pProjectID As String, pClientID As String) As String
        Dim ls_result As String
        Dim ls_Sql As String = ""
        Dim ls_RetainerNumber As String = ""

        'Get New Retainer Invoice Number
        ls_RetainerNumber = fp_getRetainerInvNum(True)
        Try
            'save retainerhistory
            ls_Sql = "INSERT INTO RetainerHistory (ProjectID, ClientID, "
            ls_Sql = ls_Sql & "TransactionMemo, TransactionInvBillAmt, TransactionInvNum, "
            ls_Sql = ls_Sql & "TransactionID, TransactionDate, InvoiceDate, LastUpdated"
            ls_Sql = ls_Sql & " ) VALUES ("
            ls_Sql = ls_Sql & "'" & Replace(pProjectID, "'", "''") & "', "
            ls_Sql = ls_Sql & "'" & Replace(pClientID, "'", "''") & "', "
            ls_Sql = ls_Sql & "''" & ", "
            ' The amount is inserted unquoted as a numeric literal after conversion by
            ' gf_ConvertNumToUSDecimal.
            ls_Sql = ls_Sql & "" & gf_ConvertNumToUSDecimal(mskRetainerAmt.Text) & ", "
            ls_Sql = ls_Sql & "'" & Replace(ls_RetainerNumber, "'", "''") & "', "

            ' Jet gets a {guid {...}} literal and #-delimited dates; other providers get quoted
            ' strings. LastUpdated passes True to MakeUSDATE, while TransactionDate and
            ' InvoiceDate pass False.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ls_Sql = ls_Sql & " {guid {" & Guid.NewGuid.ToString & "}}, "
                ls_Sql = ls_Sql & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), False) & "#,"
                ls_Sql = ls_Sql & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), False) & "#,"
                ls_Sql = ls_Sql & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#)"
            Else
                ls_Sql = ls_Sql & " '{" & Guid.NewGuid.ToString & "}', "
                ls_Sql = ls_Sql & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), False) & "',"
                ls_Sql = ls_Sql & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), False) & "',"
                ls_Sql = ls_Sql & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "')"
            End If
            gf_ExecuteQuery(Session("cnGlobal"), ls_Sql)
            ' The number is returned only if gf_ExecuteQuery completes without throwing; the Catch
            ' returns "".
            ls_result = ls_RetainerNumber
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            ls_result = ""
        End Try
        Return ls_result
    End Function
    Protected Sub lnkViewTasks_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkViewTasks.Click
        fp_RedirecttoToDo()
    End Sub


#Region "Process Pages"
    Private Sub fp_RedirecttoToDo()
        '******************************************************
        ' Purpose: To view the existing tasks for a given record.
        '
        ' Accepts: none
        ' Returns: none
        '******************************************************

        Dim strParam As String

        ' The session project goes in ProjectID and the displayed record ID in
        ' pParticularLinkedRecordID, both URL-encoded; EntryType is the numeric value of the
        ' Projects enum member.
        If gf_GetSingleSecuritySetting(SecurityModuleID.ToDoTasks, 0) = True Then
            strParam = "../ToDo/Tasks.aspx?ProjectID=" & Server.UrlEncode(Session("ProjectID")) & "&pParticularLinkedRecordID=" & Server.UrlEncode(lblID.Text) & "&EntryType=" & mdlGProc.enTables.Projects
            Response.Redirect(strParam)
        Else
            Alert.Show("You need a higher level of permissions to access this feature.", "", False, "", Page.Title)
        End If

    End Sub
    Private Function fp_CheckPhasedProject() As Boolean
        '******************************************************
        ' Purpose: To Ensure that a project in phase, cannot have two parents 
        ' in succession.
        '
        ' Accepts: none
        ' Returns: True if the phase can be assigned
        '******************************************************
        Dim lsSql As String
        ' Walks up to three ParentProjectID lookups from the chosen phase parent. E.g. chosen X
        ' with parent Y, Y's parent Z, and Z's parent W: all three found, so the phase is
        ' rejected; if Z has no parent, it is allowed.
        Dim lEntryID As String
        Dim lRetVal As Boolean = True
        ' With the box unchecked or the phase field blank, no query runs and the result stays
        ' True.
        If chkProjectIsPhase.Checked = True Then
            If txtProjPhase.Text <> "" Then
                'check if the Phased Project has a parent...
                lsSql = "SELECT ParentProjectID FROM Project WHERE ProjectID = " & "'" & Replace(txtProjPhase.Text, "'", "''") & "' ;"
                lEntryID = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
                If lEntryID <> "" Then
                    'yes..
                    'check if this parent has a parent...
                    lsSql = "SELECT ParentProjectID FROM Project WHERE ProjectID = " & "'" & Replace(lEntryID, "'", "''") & "' ;"
                    lEntryID = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
                    If lEntryID <> "" Then
                        'yes..
                        'check if this parent has a parent...
                        lsSql = "SELECT ParentProjectID FROM Project WHERE ProjectID = " & "'" & Replace(lEntryID, "'", "''") & "' ;"
                        lEntryID = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
                        If lEntryID <> "" Then
                            'yes..
                            'We can't go more than level 3 deep
                            chkProjectIsPhase.Checked = False
                            txtProjPhase.Text = ""
                            lRetVal = False
                            ' The custom project label from Session is put into the script as both
                            ' the alert title and the message prefix.
                            Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','" & Session("gs_Project_CusLabels_0") & " cannot be assigned as a Phase at this level.'); </script>")
                        Else
                            'No... then we can allow the current phased project to be assigned!
                            lRetVal = True
                        End If
                    Else
                        'No... then we can allow the current phased project to be assigned!
                        lRetVal = True
                    End If
                Else
                    'No... then we can allow the current phased project to be assigned!
                    lRetVal = True
                End If
            End If
        End If
        Return lRetVal
    End Function


    ''' <summary>
    ''' The filter switch is written as a per-user setting before the table is repopulated, so the
    ''' refill sees the new value.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(sender As Object, e As EventArgs) Handles chkFilters.CheckedChanged

        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FILTER_SWITCH_PROJECT", chkFilters.Checked.ToString, True, Session("gs_UserID").ToString)
        fp_PopulateAjaxTable(False)
        Session("dblPostBack") = True

    End Sub
    Protected Sub imgClientContact_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles imgClientContact.Click

        Response.Redirect("../Client/ClientContact.aspx?pIsCallingPage=ProjectEdit")

    End Sub

    Private Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        fp_AttachFiles()
    End Sub

    ''' <summary>
    ''' Script is registered only when lblID holds an ID; the ID is escaped with
    ''' Uri.EscapeDataString, and naming the window 'FileAttach' makes repeat clicks reuse the same
    ''' browser window.
    ''' </summary>
    Private Sub fp_AttachFiles()
        Dim lsID As String 'used to pass the id to the filelinks window
        Dim lsScript As String = ""

        lsID = lblID.Text 'Set the id

        lsScript = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & Uri.EscapeDataString(lsID)
        lsScript = lsScript & "&Type=" & FileAttachmentEntryType.Project & "'"

        'if there is a valid ID send it to the attach files window
        If lsID <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "MyWin", (lsScript & ",'FileAttach'," & Session("FileLinkingWindowsOpenParams") & ");Wnd.focus()</script>"))
        End If
    End Sub

    ''' <summary>
    ''' Prints with empty criteria and no extra arguments, leaving filtering to
    ''' gp_PrintReportWithFilters; reportName must begin with a backslash because it is appended
    ''' directly to ReportsPath.
    ''' </summary>
    Private Sub fp_PrintReport(reportName As String)
        Dim pReportPath As String
        Dim pCriteria As String

        pReportPath = Session("ReportsPath") & reportName
        pCriteria = ""

        gp_PrintReportWithFilters(pReportPath, pCriteria, Nothing, Nothing)
    End Sub

#Region "Print Report Button"

    ''' <summary>
    ''' Each print handler only supplies a report path relative to ReportsPath and delegates to
    ''' fp_PrintReport.
    ''' </summary>
    Private Sub lnkPrintProjectDetailList_Click(sender As Object, e As System.EventArgs) Handles lnkPrintProjectDetailList.Click
        fp_PrintReport("\Project\Project Master File(detail).rpt")

    End Sub
    Private Sub lnkPrintProjectAcctTranDetails_Click(sender As Object, e As System.EventArgs) Handles lnkPrintProjectAcctTranDetails.Click
        fp_PrintReport("\Billing\Account Transaction.rpt")

    End Sub

    Private Sub lnkPrintProjectTEAcct_Click(sender As Object, e As System.EventArgs) Handles lnkPrintProjectTEAcct.Click
        fp_PrintReport("\Project\Project Account Details.rpt")

    End Sub

    Private Sub lnkPrintProjectExpenseByExp_Click(sender As Object, e As System.EventArgs) Handles lnkPrintProjectExpenseByExp.Click
        fp_PrintReport("\Project\\Project Expense By Expense Code.rpt")

    End Sub

    Private Sub lnkPrintProjectGrps_Click(sender As Object, e As System.EventArgs) Handles lnkPrintProjectGrps.Click
        fp_PrintReport("\Project\Project Groups.rpt")

    End Sub

    Private Sub lnkPrintProjectMgrBillngAnalys_Click(sender As Object, e As System.EventArgs) Handles lnkPrintProjectMgrBillngAnalys.Click
        fp_PrintReport("\Project\Project Manager Billing Analysis.rpt")

    End Sub

    Private Sub lnkPrintProjectTE_Click(sender As Object, e As System.EventArgs) Handles lnkPrintProjectTE.Click
        fp_PrintReport("\Project\Project Time & Expense.rpt")

    End Sub

    Private Sub lnkPrintProjectTimeRecords_Click(sender As Object, e As System.EventArgs) Handles lnkPrintProjectTimeRecords.Click
        fp_PrintReport("\Project\Project Time Records.rpt")

    End Sub

    Private Sub lnkPrintProjectDueDate_Click(sender As Object, e As System.EventArgs) Handles lnkPrintProjectDueDate.Click
        fp_PrintReport("\Project\Project Due Date.rpt")

    End Sub
#End Region

#End Region

    '*******************************************************************
    '
    ' Purpose : populates the Account Combo boxes (The ones in this Tab)
    '
    '   Inputs  : None
    '
    '   Returns : None
    '
    '*******************************************************************
    Private Sub fp_BindAccountCombo()
        'Accounts Receivable Account ....
        gp_fillAccountsCombo(ddAccountsReceivable, AccountType.AcctTypeReceivable, "", False, False)
        'Income and Expense Accounts ....
        gp_fillAccountsCombo(ddIncomeAccount, AccountType.AcctTypeIncome, "", False, False)
        ' fp_UpdateAccounting later reads SelectedValue from these four lists plus ddClassList.
        gp_fillAccountsCombo(ddExpenseAccount, AccountType.AcctTypeExpense, "", False, False)
        'Retainer Liability Account ....
        gp_fillAccountsCombo(ddRetLiabilityAcct, AccountType.AcctTypeLiability, "", False, False)


    End Sub

    ''' <summary>
    ''' Expects "key=value" entries each ending in Chr(254): keys 1–5 are AR, income, expense,
    ''' retainer liability and class. AR and liability are skipped on "No", the others on "Skip
    ''' All". Each applied change stores the new selection as the old ID in ViewState, and any
    ''' applied change triggers one orphan invoice and payment pass at the end.
    ''' </summary>
    Sub fp_UpdateAccounting(trackchangeInAccounts As String)
        Try
            Dim ls_Values = trackchangeInAccounts.Split(Chr(254)) '++ got all the changes in array
            Dim changeInAccounts As New Dictionary(Of String, String) 'fill finally in Dictionary to make it Key values based colloections
            ' The loop stops one short of the last piece because the trailing delimiter leaves an
            ' empty final element; e.g. "1=Yes" & Chr(254) & "3=Skip All" & Chr(254) splits into
            ' three pieces and uses the first two. A repeated key or an entry without "=" throws
            ' before any update runs, and the Catch reports it.
            For checker = 0 To ls_Values.Count - 2
                changeInAccounts.Add(ls_Values(checker).Split("=")(0), ls_Values(checker).Split("=")(1))
            Next
            'Updating AccountReceivable
            If changeInAccounts.ContainsKey("1") = True Then
                If changeInAccounts.Item("1") <> "No" Then
                    gp_UpdateARAccountID(Session("ProjectID"), ddAccountsReceivable.SelectedValue, changeInAccounts.Item("1"), ViewState("OldARAccountID"))
                    ViewState("OldARAccountID") = ddAccountsReceivable.SelectedValue
                End If
            End If

            'Updating Income Account
            If changeInAccounts.ContainsKey("2") = True Then
                If changeInAccounts.Item("2") <> "Skip All" Then
                    gp_UpdateProjectIncomeExpenseAccount(Session("ProjectID"), ddIncomeAccount.SelectedValue, changeInAccounts.Item("2"), ViewState("OldIncomeAccountID"), False)
                    ViewState("OldIncomeAccountID") = ddIncomeAccount.SelectedValue
                End If
            End If
            'Updating Expense Account
            If changeInAccounts.ContainsKey("3") = True Then
                If changeInAccounts.Item("3") <> "Skip All" Then
                    gp_UpdateProjectIncomeExpenseAccount(Session("ProjectID"), ddExpenseAccount.SelectedValue, changeInAccounts.Item("3"), ViewState("OldExpenseAccountID"), True)
                    ViewState("OldExpenseAccountID") = ddExpenseAccount.SelectedValue
                    ' The expense change alone also runs the orphan VB account pass immediately
                    ' after updating.
                    gp_CreateAccountInforForOrphanVBs(Session("ProjectID"))
                End If
            End If
            'Updating Retainer Liability Account
            If changeInAccounts.ContainsKey("4") = True Then
                If changeInAccounts.Item("4") <> "No" Then
                    gp_UpdateProjectLiabilityAccount(Session("ProjectID"), ddRetLiabilityAcct.SelectedValue, changeInAccounts.Item("4"), ViewState("OldLiabilityAccountID"))
                    ViewState("OldLiabilityAccountID") = ddRetLiabilityAcct.SelectedValue
                End If
            End If
            'Updating ClassID
            If changeInAccounts.ContainsKey("5") = True Then
                If changeInAccounts.Item("5") <> "Skip All" Then
                    gp_UpdateProjectClassID(Session("ProjectID"), ddClassList.SelectedValue, changeInAccounts.Item("5"), ViewState("OldClassID").ToString())
                    ViewState("OldClassID") = ddClassList.SelectedValue
                End If
            End If
            'Fetch invoices created under this project that still have no Account info filled
            If changeInAccounts.ContainsKey("1") = True Then
                If changeInAccounts.Item("1") <> "No" Then
                    GoTo FetchOrphanVBs
                End If
            End If
            If changeInAccounts.ContainsKey("2") = True Then
                If changeInAccounts.Item("2") <> "Skip All" Then
                    GoTo FetchOrphanVBs
                End If
            End If
            If changeInAccounts.ContainsKey("3") = True Then
                If changeInAccounts.Item("3") <> "Skip All" Then
                    GoTo FetchOrphanVBs
                End If
            End If
            If changeInAccounts.ContainsKey("4") = True Then
                If changeInAccounts.Item("4") <> "No" Then
                    GoTo FetchOrphanVBs
                End If
            End If
            If changeInAccounts.ContainsKey("5") = True Then
                If changeInAccounts.Item("5") <> "Skip All" Then
                    GoTo FetchOrphanVBs
                End If
            End If
            Exit Sub
FetchOrphanVBs:
            ' Runs at most once per call, however many accounts changed.
            gp_CreateAccountInforForOrphanInvoicesPayments(Session("ProjectID"), False)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    Private Sub RetainOldInvTemplateValues()
        ' The four template file fields are joined with no separator into one hidden value, which
        ' persists across postbacks.
        hdnPrevInvTempVal.Value = txtInvFile.Text & txtJointFile.Text & txtStatFile.Text & txtMIFile.Text
    End Sub
#End Region

End Class
