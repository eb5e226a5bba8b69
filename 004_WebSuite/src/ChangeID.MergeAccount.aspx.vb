Imports System.Web
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class ChangeID
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Loads every Budget row, time budgets and estimates alike, into the BUDGETESTIMATE table of
    ''' f_dsCommon. The table is cleared first because Fill appends rows. FillSchema runs after Fill
    ''' so the column metadata is present. The adapter is disposed in the Finally as well, which
    ''' covers a failure before the Dispose in the Try.
    ''' </summary>
    Private Sub lp_BudgetEstimateCommonData()
        Dim lcmdBudgetEstimate As OleDbDataAdapter

        Try
            fs_SQL = "SELECT BudgetID, BudgetGroupDesc FROM Budget ORDER BY BudgetID;"
            lcmdBudgetEstimate = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))

            If f_dsCommon.Tables("BUDGETESTIMATE") IsNot Nothing Then
                f_dsCommon.Tables("BUDGETESTIMATE").Clear()
            End If

            lcmdBudgetEstimate.Fill(f_dsCommon, "BUDGETESTIMATE")
            lcmdBudgetEstimate.FillSchema(f_dsCommon, SchemaType.Mapped, "BUDGETESTIMATE")
            lcmdBudgetEstimate.Dispose()

        Catch exp As Exception
            gp_ExceptionHandler(exp, False, "")
        Finally
            If lcmdBudgetEstimate IsNot Nothing Then
                lcmdBudgetEstimate.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Merging is not offered for the listed types. For them the box is unchecked and disabled, so
    ''' the code falls into the "New ID:" branch. Or evaluates every comparison.
    ''' </summary>
    Protected Sub chkMerge_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMerge.CheckedChanged
        If SelectIDtoChange.SelectedValue = "SFS" Or SelectIDtoChange.SelectedValue = "EFS" Or SelectIDtoChange.SelectedValue = "Budget" Or SelectIDtoChange.SelectedValue = "Estimate" Or SelectIDtoChange.SelectedValue = "Client" Or SelectIDtoChange.SelectedValue = "Employee" Or SelectIDtoChange.SelectedValue = "Project" Or SelectIDtoChange.SelectedValue = "Vendor" Then
            chkMerge.Checked = False
            chkMerge.Enabled = False
        End If

        ' Merge mode swaps the free-text box for the CmbMergeID list and refills the selection
        ' through fp_FillSelectedID.
        If chkMerge.Checked Then
            Label3.Text = "Merge To:"
            CmbMergeID.Visible = True
            txtNewID.Visible = False
            fp_FillSelectedID()
        Else
            Label3.Text = "New ID:"
            CmbMergeID.Visible = False
            imglistNew.Visible = False
            txtNewID.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Expects "AccountID,AccountTypeID" as built by ff_GetAccountDetail. For "1000,3" it lists the
    ''' active accounts of type 3 other than 1000, shown as "ID |. name |. type", and stores them in
    ''' Session("MergeToIDs").
    ''' </summary>
    Private Sub fp_FillMergeAccountID(ByVal fs_accountDetail As String)
        Dim ls_SQL As String
        Dim ls_id As String
        Dim ls_AcctTypeID As String
        Dim ldt_CommonData As DataTable
        Try
            ls_SQL = ""
            ls_id = ""
            ls_AcctTypeID = ""
            ldt_CommonData = Nothing

            ' Input with no comma makes the index (1) throw. The Catch sends that exception to
            ' gp_ExceptionHandler.
            ls_id = Split(fs_accountDetail, ",")(0)
            ls_AcctTypeID = Split(fs_accountDetail, ",")(1)

            If ls_AcctTypeID <> "" Then
                ' Integer.Parse rejects a non-numeric type with a FormatException, so only a
                ' number is placed into the SQL. With an empty type nothing is queried, and
                ' Session("MergeToIDs") keeps its earlier value.
                ls_AcctTypeID = Integer.Parse(ls_AcctTypeID)

                ls_SQL = "SELECT AccountID AS ProjectID,AccountID + ' |. ' + AccountName + ' |. ' + AccountTypeName  AS ID "
                ls_SQL = ls_SQL & " FROM AccountList "
                ls_SQL = ls_SQL & " INNER JOIN AccountTypeList ON AccountList.AccountTypeID=AccountTypeList.AccountTypeID "
                ls_SQL = ls_SQL & " WHERE IsInActive=0 "
                ls_SQL = ls_SQL & " AND AccountTypeList.AccountTypeID=" & ls_AcctTypeID & " AND AccountID <>'" & Replace(ls_id, "'", "''") & "';"

                ldt_CommonData = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ls_SQL, 1, 15, CInt(Session("MaximumRecords")), True)
                Session("MergeToIDs") = ldt_CommonData
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' The merge list is refreshed only in merge mode.
    ''' </summary>
    Private Sub txtOldID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOldID.TextChanged
        If chkMerge.Checked Then
            fp_FillSelectedID()
        End If
    End Sub

    ''' <summary>
    ''' Merges the account in fs_accountDetail into the one typed in txtNewID. Update_ID copies
    ''' CmbMergeID into txtNewID before calling this. The source row is deleted only when
    ''' ff_UpdateCOA returns True.
    ''' </summary>
    Private Sub fp_MergeAccount(ByVal fs_accountDetail As String)
        Dim ls_ID As String
        Dim li_AcountTypeID As String
        Dim ls_SQL As String

        Try
            If txtOldID.Text Is Nothing OrElse txtNewID.Text Is Nothing Then
                Exit Sub
            End If
            ls_ID = ""
            li_AcountTypeID = ""

            ls_ID = Split(fs_accountDetail, ",")(0)
            ' li_AcountTypeID holds the target account ID from txtNewID, which is passed first to
            ' ff_UpdateCOA.
            li_AcountTypeID = txtNewID.Text

            If ff_UpdateCOA(li_AcountTypeID, ls_ID, False) Then
                ls_SQL = ""
                ls_SQL = "DELETE FROM AccountList WHERE AccountID='" & Replace(ls_ID, "'", "''") & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns "AccountID,AccountTypeID" for the account in txtOldID. For account 1000 of type 3
    ''' the result is "1000,3". JET joins the values with &amp;, and other providers use + with
    ''' CONVERT.
    ''' </summary>
    Private Function ff_GetAccountDetail() As String
        Dim ls_SQL As String
        ls_SQL = ""
        Try

            If UCase(Session("gs_DataProvider")) = "JET" Then
                ls_SQL = "SELECT AccountID & "",""" & " & AccountTypeID FROM AccountList WHERE AccountID='" & Replace(txtOldID.Text.ToString, "'", "''") & "'"
            Else
                ls_SQL = "SELECT AccountID +','+ CONVERT(varchar(10),AccountTypeID) FROM AccountList WHERE AccountID='" & Replace(txtOldID.Text.ToString, "'", "''") & "'"
            End If

            ' Any exception makes the result an empty string.
            ff_GetAccountDetail = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
        Catch ex As Exception
            ff_GetAccountDetail = ""
        End Try

    End Function

End Class
