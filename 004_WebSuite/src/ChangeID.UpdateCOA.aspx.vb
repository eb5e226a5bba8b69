Imports System.Web
Imports System.Web.UI.WebControls

Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Public Class ChangeID
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Moves every reference to one account ID onto another. With pNewID empty it renames: the IDs
    ''' come from txtOldID and txtNewID, and the AccountList row itself gets the new key. With
    ''' pNewID given it merges into an existing account: the IDs come from the parameters and are
    ''' copied into the text boxes, which every later statement reads. With no As clause the
    ''' function returns Object, holding True on success or False when refused or failed.
    ''' </summary>
    Private Function ff_UpdateCOA(Optional ByVal pNewID As String = "", Optional ByVal pOldID As String = "", Optional ByVal bDonotUpdateAccountList As Boolean = False)
        Try

            Dim vSQLStmt As String = ""
            Dim strActualBudgetBalance As String

            ' Don't proceed if there are transactions in APTransactionDetails table for the new accountid
            If pNewID <> "" Then
                vSQLStmt = "SELECT Count(AD.APTransactionID) FROM APTransactionDetails AD " &
                      "INNER JOIN APTransactionDetails AD1 " &
                      "ON AD.APTransactionID=AD1.APTransactionID "
                vSQLStmt &= " WHERE AD1.APTransDetailID<>AD.APTransDetailID " &
                      "AND AD.ThisAccountID='" & gf_CleanString(pOldID) & "' " &
                      "AND AD1.ThisAccountID='" & gf_CleanString(pNewID) & "';"
                ' A refusal returns False before any table is written and before the text boxes
                ' are overwritten, so the page still shows what the user entered.
                If gf_ExecuteQueryScalar(vSQLStmt, Session("cnGlobal")) <> 0 Then
                    ' Both IDs are JavaScript-encoded because they sit inside single-quoted
                    ' strings in the script. The block is registered under the type ChangeID and
                    ' the key "Alert Message", so it is added once per page for that pair.
                    Dim sOldIDJs As String = HttpUtility.JavaScriptStringEncode(pOldID)
                    Dim sNewIDJs As String = HttpUtility.JavaScriptStringEncode(pNewID)
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ChangeID), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','You cannot merge account " & sOldIDJs & " into account " & sNewIDJs & ". Please replace account " & sOldIDJs & " manually where ever it is associated with account " & sNewIDJs & " in a transaction.'); </script>")
                    Return False
                End If

                ' Every statement below reads the text boxes, so overwriting them makes the merge
                ' use the parameter values and makes the history record at the end log them.
                txtOldID.Text = pOldID
                txtNewID.Text = pNewID

            End If
            ' Recorded as the table name in the change history written just before returning True.
            sBQTableName = "AccountList"
            ' Rename mode only: the AccountList row gets its new key first, and a negative result
            ' from gf_ExecuteQuery returns False before any reference is moved. In merge mode the
            ' target row already exists and is not renamed.
            If pNewID = "" Then
                vSQLStmt = "UPDATE AccountList " &
                "SET AccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "', "
                ' LastUpdated is the server's current time converted to UTC, between # signs for
                ' Jet and as quoted text for other providers; the same pattern repeats in the
                ' UPDATEs below.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                End If
                vSQLStmt &= " WHERE AccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
                If gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt) < 0 Then Return False
            End If

            ' Merge only: the target account's OpenBalance becomes the sum of both balances, e.g.
            ' target 500 and old 200 give 700. The old account's own balance is not changed by
            ' this step.
            If pNewID <> "" And chkMerge.Checked Then
                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                    vSQLStmt = "SELECT a.OpenBalance + (SELECT b.OpenBalance FROM AccountList b " &
                    " WHERE b.AccountID='" & gf_CleanString(txtOldID.Text.Trim) & "') AS Bal FROM AccountList a WHERE a.AccountID='" & gf_CleanString(pNewID) & "';"
                    ' Under Jet the sum is read first with a scalar query, then written back in a
                    ' second statement, where the returned value is concatenated straight into the
                    ' SQL as a number literal.
                    strActualBudgetBalance = gf_ExecuteQueryScalar(vSQLStmt, HttpContext.Current.Session("cnGlobal"))

                    vSQLStmt = "UPDATE AccountList SET OpenBalance=" & strActualBudgetBalance & ","
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                    Else
                        vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    End If
                    vSQLStmt &= " WHERE AccountID = '" & gf_CleanString(pNewID) & "';"
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)
                Else
                    vSQLStmt = "UPDATE AccountList "
                    ' Other providers compute the sum inside the UPDATE itself through nested
                    ' subqueries, so read and write happen in one statement.
                    vSQLStmt &= " SET OpenBalance = (SELECT a.OpenBalance + (SELECT b.OpenBalance FROM AccountList b " &
                " WHERE b.AccountID='" & gf_CleanString(txtOldID.Text.Trim) & "') AS Bal FROM AccountList a WHERE a.AccountID='" & gf_CleanString(pNewID) & "'),"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                    Else
                        vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    End If
                    vSQLStmt &= " WHERE AccountID = '" & gf_CleanString(pNewID) & "';"
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)
                End If

            End If

            ' From here every reference is moved in both modes, always from the trimmed txtOldID
            ' to the trimmed txtNewID. Each statement runs whatever the previous one returned;
            ' only an exception stops the sequence.
            vSQLStmt = "UPDATE APTransactionTable "
            vSQLStmt &= "SET ParentAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "', "
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= " WHERE ParentAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            ' Rows whose DebitAccountID is the old ID also get ThisAccountID set to the new ID,
            ' whatever ThisAccountID held before.
            vSQLStmt = "UPDATE APTransactionDetails "
            vSQLStmt &= "SET DebitAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "',"
            vSQLStmt &= "ThisAccountID='" & gf_CleanString(txtNewID.Text.Trim) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= " WHERE DebitAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            ' Same for the credit side: rows whose CreditAccountID is the old ID get both
            ' CreditAccountID and ThisAccountID set to the new ID.
            vSQLStmt = "UPDATE APTransactionDetails "
            vSQLStmt &= "SET CreditAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "',"
            vSQLStmt &= "ThisAccountID='" & gf_CleanString(txtNewID.Text.Trim) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= " WHERE CreditAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            ' Deposits are repointed on both sides: the header by DepositToAccountID, the detail
            ' lines below by DepositFromAccountID.
            vSQLStmt = "UPDATE Deposit "
            vSQLStmt &= "SET DepositToAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= " WHERE DepositToAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            vSQLStmt = "UPDATE DepositDetails "
            vSQLStmt &= "SET DepositFromAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= " WHERE DepositFromAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            ' Activity, Project, Expense, TimeEntry, ExpenseLog and ManInvDetail get one UPDATE
            ' per account column, each matched on that column alone, so a row holding the old ID
            ' in two columns is changed by two separate statements.
            vSQLStmt = "UPDATE Activity "
            vSQLStmt &= "SET IncomeAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= " WHERE IncomeAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            vSQLStmt = "UPDATE Activity "
            vSQLStmt &= "SET ExpenseAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= " WHERE ExpenseAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            ' Project carries four account columns: income, receivable, liability and expense,
            ' each replaced by its own statement.
            vSQLStmt = "UPDATE Project "
            vSQLStmt &= "SET IncomeAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "', "
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= "WHERE IncomeAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            vSQLStmt = "UPDATE Project "
            vSQLStmt &= "SET ARAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= "WHERE ARAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            vSQLStmt = "UPDATE Project "
            vSQLStmt &= "SET LiabilityAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= "WHERE LiabilityAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            vSQLStmt = "UPDATE Project "
            vSQLStmt &= "SET ExpenseAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= "WHERE ExpenseAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            vSQLStmt = "UPDATE Project "
            vSQLStmt &= "SET ExpenseAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= "WHERE ExpenseAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            ' Employees whose APAccountID was the old account move to the new one.
            vSQLStmt = "UPDATE Employee "
            vSQLStmt &= "SET APAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= "WHERE APAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            ' Expense rows hold both an income and an expense account, handled by separate
            ' statements.
            vSQLStmt = "UPDATE Expense "
            vSQLStmt &= "SET IncomeAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= " WHERE IncomeAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            vSQLStmt = "UPDATE Expense "
            vSQLStmt &= "SET ExpenseAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "', "
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= " WHERE ExpenseAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            ' Time entries keep their own copies of income and expense accounts, so those are
            ' moved as well, not only the activity and project defaults above.
            vSQLStmt = "UPDATE TimeEntry "
            vSQLStmt &= "SET IncomeAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= " WHERE IncomeAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            vSQLStmt = "UPDATE TimeEntry "
            vSQLStmt &= "SET ExpenseAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "', "
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= " WHERE ExpenseAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            vSQLStmt = "UPDATE ExpenseLog "
            vSQLStmt &= "SET IncomeAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "', "
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= " WHERE IncomeAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            vSQLStmt = "UPDATE ExpenseLog "
            vSQLStmt &= "SET ExpenseAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "', "
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= " WHERE ExpenseAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            ' Manual invoice detail lines are matched on their account columns alone, with no item
            ' type filter.
            vSQLStmt = "UPDATE ManInvDetail "
            vSQLStmt &= "SET IncomeAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "', "
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= " WHERE IncomeAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            vSQLStmt = "UPDATE ManInvDetail "
            vSQLStmt &= "SET ExpenseAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "', "
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= " WHERE ExpenseAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            ' Child accounts whose parent was the old account now sit under the new one, so the
            ' account tree keeps its links after the rename or merge.
            vSQLStmt = "UPDATE AccountList "
            vSQLStmt &= "SET ParentAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                vSQLStmt &= " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                vSQLStmt &= " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            vSQLStmt &= " WHERE ParentAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            ' The four Reconciliation account columns are updated without setting LastUpdated,
            ' unlike the statements above.
            vSQLStmt = "UPDATE Reconciliation "
            vSQLStmt &= "SET AccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "'"
            vSQLStmt &= " WHERE AccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            vSQLStmt = "UPDATE Reconciliation "
            vSQLStmt &= "SET FCAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "'"
            vSQLStmt &= " WHERE FCAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            vSQLStmt = "UPDATE Reconciliation "
            vSQLStmt &= "SET InterestAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "'"
            vSQLStmt &= " WHERE InterestAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            vSQLStmt = "UPDATE Reconciliation "
            vSQLStmt &= "SET ServiceAccountID = '" & gf_CleanString(txtNewID.Text.Trim) & "'"
            vSQLStmt &= " WHERE ServiceAccountID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), vSQLStmt)

            ' Logs the change with sBQTableName, the trimmed old and new IDs (the parameter values
            ' in merge mode) and the session user; it runs only when nothing before it threw.
            gp_ChangeIDHistoryAddRecord(0, sBQTableName.Trim, txtOldID.Text.Trim, txtNewID.Text.Trim, Session("gs_UserID"))

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
