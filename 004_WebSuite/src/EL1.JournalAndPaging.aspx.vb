Option Explicit On
Imports System
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Drawing.Color
Imports System.Math
Imports System.Web
Imports System.Web.UI

Partial Public Class EL1
    Inherits BasePage
    Implements System.Web.UI.ICallbackEventHandler

    ''' <summary>
    ''' Shared by the sort and paging handlers below, this holds whichever table was last bound to
    ''' gridEL.
    ''' </summary>
    Dim dt As DataTable

    ''' <summary>
    ''' Walks the whole control tree recursively, locking text boxes with ReadOnly rather than
    ''' disabling them, so their values are still posted back. The other listed control types are
    ''' disabled. chkApproved is the one exception and stays enabled.
    ''' </summary>
    Protected Sub DisableControls(ByVal pObjControl As Control)

        For Each objControl As Control In pObjControl.Controls
            If TypeOf objControl Is WebControls.TextBox Or TypeOf objControl Is WebControls.CheckBox _
                Or TypeOf objControl Is WebControls.ImageButton Or TypeOf objControl Is WebControls.Image _
                Or TypeOf objControl Is WebControls.LinkButton Or TypeOf objControl Is WebControls.DropDownList Then
                Dim objWebCtrl As WebControls.WebControl = objControl

                ' This is an exact type test, so a subclass of TextBox is not made read-only and
                ' falls to the Enabled = False branch instead.
                If objControl.GetType Is GetType(WebControls.TextBox) Then
                    CType(objControl, WebControls.TextBox).ReadOnly = True
                ElseIf objWebCtrl.ID = "chkApproved" Then
                    objWebCtrl.Enabled = True
                Else
                    objWebCtrl.Enabled = False
                End If

            End If
            If objControl.HasControls Then
                DisableControls(objControl)
            End If

        Next
        ' This runs at every level of the recursion, not only once for the top control.
        memoTimeStamp.Disabled = True
    End Sub


    ''' <summary>
    ''' When pIsExisting is set, any type 8 journal row linked to the entry is deleted first, and
    ''' its JournalID is kept so the re-inserted row reuses it. A row is then inserted only if the
    ''' journal checkbox is ticked and pNoELMemo is False. An existing entry with the box unticked
    ''' therefore loses its journal row.
    ''' </summary>
    Private Sub fp_AddJournal(ByVal pELID As String, ByVal pNoELMemo As Boolean, Optional ByVal pIsExisting As Boolean = False)
        Dim sSQL As String
        Dim dtDate As Date
        Dim myDate As String
        Dim JournalID As String

        dtDate = txtNewDate.Text
        ' The date is split into day, month and year for gf_ConvertDateToString, and the result is
        ' then reformatted by MakeUSDATE for the SQL literal.
        myDate = gf_ConvertDateToString(dtDate.Day, CDate(txtNewDate.Text).Month, CDate(txtNewDate.Text).Year)

        If pIsExisting Then
            If pELID <> "" Then
                sSQL = "SELECT JournalID FROM ProjectJournal WHERE JType = 8 AND LinkID= '" & Replace(pELID, "'", "''") & "';"
                JournalID = gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

                sSQL = "DELETE FROM ProjectJournal WHERE JType = 8 AND LinkID= '" & Replace(pELID, "'", "''") & "';"
                gf_ExecuteQuery(Session("cnGlobal"), sSQL)
            End If
        End If

        If chkShowELMemoOnJournal.Checked And pNoELMemo = False Then

            Dim sEmployeeID As String = ""
            Dim sEmployeeIDSession As String = ""

            ' Going by the INSERT column order, sEmployeeID fills the ProjectID column and
            ' sEmployeeIDSession fills EmployeeID. Views 0 and 2 take them from txtEmpProj2 and
            ' txtEmpProj, view 1 the reverse, and any other index leaves both empty.
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                sEmployeeID = txtEmpProj2.Text.Trim
            ElseIf cmbViewBy.SelectedIndex = 1 Then
                sEmployeeID = txtEmpProj.Text.Trim
            End If

            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                sEmployeeIDSession = txtEmpProj.Text 'Date View
            ElseIf cmbViewBy.SelectedIndex = 1 Then
                sEmployeeIDSession = txtEmpProj2.Text 'Project View
            End If

            ' JournalID is still Nothing when no existing row was looked up, and VB compares
            ' Nothing equal to "", so a new GUID is made.
            If JournalID = "" Then
                JournalID = Guid.NewGuid().ToString
            End If
            'Rebuild insert query

            sSQL = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
            sSQL = sSQL & "LinkID,LastUpdated) VALUES ("

            ' JET gets a {guid {...}} literal. Every other provider gets the braced GUID as a
            ' quoted string.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                sSQL = sSQL & " {guid {" & JournalID & "}},'"
            Else
                sSQL = sSQL & " '{" & JournalID & "}','"
            End If

            sSQL = sSQL & Replace(sEmployeeID, "'", "''") & "',"
            ' Only the SQL provider quotes the date. Any other provider, JET included, gets #...#
            ' delimiters.
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                sSQL = sSQL & "'" & MakeUSDATE(myDate, False) & "','"
            Else
                sSQL = sSQL & "#" & MakeUSDATE(myDate, False) & "#,'"

            End If
            sSQL = sSQL & Replace(sEmployeeIDSession, "'", "''") & "','"

            sSQL = sSQL & gf_CleanString(txtELMemo.Text.Trim) & "',-1,8,'"
            sSQL = sSQL & Replace(pELID, "'", "''") & "',"

            ' LastUpdated is an ISO string for SQL and a decimal date for other providers.
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                sSQL = sSQL & "'" & gf_ConvertDateToISOFormat(Now()) & "')"
            Else
                sSQL = sSQL & gf_GetDecimalDate(Now()) & ")"
            End If

            gf_ExecuteQuery(Session("cnGlobal"), sSQL)
        End If
    End Sub

    ''' <summary>
    ''' In grid mode the sort is applied to the cached DataTable's DefaultView. Without a cached
    ''' table, an ORDER BY is built, stored in session, and the page is queried again.
    ''' </summary>
    Private Sub gridEL_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridEL.SortCommand
        Dim sSortExp As String = e.SortExpression.ToString
        Dim sSort As String
        Dim sSortFieldPrefix As String
        Dim bIsComputedField As Boolean = False

        ' The two computed columns are replaced by SQL expressions only when querying. They never
        ' get a table prefix.
        Select Case sSortExp.ToUpper
            Case "COSTAMT"
                If ViewState("CurrentList") Is Nothing Then
                    sSortExp = "(ELunits*ELCostForeign)"
                Else
                    sSortExp = sSortExp
                End If
                bIsComputedField = True
            Case "FOREIGNAMOUNT"
                If ViewState("CurrentList") Is Nothing Then
                    sSortExp = "((ELunits*ELCostForeign)/(1+PurchaseTaxRate/100)) * (1 + (ELMarkup/100)) * (1 + ((ELTax1 + ELTax2 + ELTax3)/100))"
                Else
                    sSortExp = sSortExp
                End If
                bIsComputedField = True
        End Select

        sSortFieldPrefix = ""
        ' With no cached table, TRANSACTIONINVNUM is qualified with TransactionTable and every
        ' other field with ExpenseLog. Cached sorts use the bare column name.
        If ViewState("CurrentList") Is Nothing Then
            If sSortExp.ToUpper = "TRANSACTIONINVNUM" Then
                sSortFieldPrefix = "TransactionTable."
            Else
                sSortFieldPrefix = "ExpenseLog."
            End If
        End If

        ' Clicking the same field again flips the direction, while a new field starts ASC.
        ' Example: two clicks on ELDate give "ExpenseLog.ELDate ASC" and then "ExpenseLog.ELDate
        ' DESC".
        If Session("EL_LastSortField") = sSortExp Then
            If Session("EL_LastSortOrder") = "ASC" Then
                If bIsComputedField Then
                    sSort = sSortExp & " DESC"
                Else
                    sSort = sSortFieldPrefix & sSortExp & " DESC"
                End If
                Session("EL_LastSortOrder") = "DESC"
            Else
                If bIsComputedField Then
                    sSort = sSortExp & " ASC"
                Else
                    sSort = sSortFieldPrefix & sSortExp & " ASC"
                End If
                Session("EL_LastSortOrder") = "ASC"
            End If
        Else
            If bIsComputedField Then
                sSort = sSortExp & " ASC"
            Else
                sSort = sSortFieldPrefix & sSortExp & " ASC"
            End If
            Session("EL_LastSortOrder") = "ASC"
        End If
        If ViewState("CurrentList") Is Nothing Then
            Session("EL_OrderByEL") = "ORDER BY " & sSort
        End If

        If obj_GetDataTable.ProjectManagerSecurity = True Then
            Session("gs_ProjManagerFilter") = " AND (Expenselog.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' OR Project.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "')"
        End If

        ' EL_sSQL is rebuilt from the session fragments and reused by the paging handler. In
        ' cached mode EL_OrderByEL is left unchanged, so this query keeps the previous order.
        Session("EL_sSQL") = Session("EL_Select") & Session("EL_Where") & Session("gs_EmpFilter") & Session("gs_ProjManagerFilter") & Session("EL_OrderByEL") & ";"

        If ViewState("CurrentList") IsNot Nothing Then
            dt = CType(ViewState("CurrentList"), DataTable)
            dt.DefaultView.Sort = sSort
        Else
            ' Only the current page is fetched, sized by ddRows, and capped by MaximumRecords.
            dt = mdlGDataAccess.gf_GetDataTable(Session("cnGlobal"), Session("EL_sSQL"), CShort(gridEL.CurrentPageIndex), _
                                  CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
        End If

        BindGrid(gridEL, dt)
        fp_Bind_VendorBillImage()

        ' The stored value is the substituted expression, so the comparison on the next click
        ' matches what was stored here.
        Session("EL_LastSortField") = sSortExp
        gridEL.SelectedIndex = -1
        ' The sort string is written under a settings name built from "EL" and the upper-cased
        ' user ID.
        gf_WriteSettings(Session("cnGlobal"), "EL_GRID_SORTFLD", sSort, True, "EL" & Session("gs_UserID").ToUpper)
    End Sub

    ''' <summary>
    ''' A cached table is rebound unchanged. Otherwise the last EL_sSQL is queried again for the new
    ''' page index.
    ''' </summary>
    Private Sub gridEL_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridEL.PageIndexChanged
        gridEL.CurrentPageIndex = e.NewPageIndex

        If ViewState("CurrentList") IsNot Nothing Then
            dt = CType(ViewState("CurrentList"), DataTable)
        Else
            dt = mdlGDataAccess.gf_GetDataTable(Session("cnGlobal"), Session("EL_sSQL"), CShort(e.NewPageIndex), _
                                  CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
        End If

        BindGrid(gridEL, dt)
        fp_Bind_VendorBillImage()
        ' The selection is cleared because a selected index refers to a row on the previous page.
        gridEL.SelectedIndex = -1

    End Sub

End Class
