' Code-behind for a time and expense entry grid: adding blank rows, checking an entry date against
' day limits held in Session, and looking up a fee schedule classification for a project and
' expense. The two add-row routines share the page-level table dtNew and hand their result to
' fp_bindGrid, which redraws gridELSimple. fp_AddNewRow2 rebuilds a table from what is currently
' on screen, while fp_AddNewRow grows dtNew directly. The validation and classification functions
' return an empty string when there is nothing to report.
Imports BQCore.WebDataAccess
Imports BQCore.DataAccess
Imports BQCore
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Convert
Imports System.Data.DataTableExtensions
Imports Jayrock.Json
Imports System.Data
Imports System.Web.Services
Imports System.Web.Script.Services
Imports BQTimeLock2015Netx64

Partial Public Class TimeExpense_SimpleEL
    Inherits BasePage

#Region "Add New Row"

    Protected Sub fp_AddNewRow2()

        'Used to add new row button

        Dim dt As New DataTable

        ' Clone copies only the schema of dtNew, so every row in dt comes from the grid controls
        ' read below.
        dt = dtNew.Clone
        Dim dr As DataRow

        ' The loop runs one past the last grid row on purpose. With 3 grid rows it makes 4 passes:
        ' indices 0 to 2 copy the on-screen values, and index 3 builds the new blank row.
        For loopIntRow As Integer = 0 To gridELSimple.Rows.Count
            dr = dt.NewRow
            For loopIntCol As Integer = 0 To gridELSimple.Columns.Count - 1
                'add rows to datatable
                If loopIntRow = gridELSimple.Rows.Count Then
                    ' Column positions here index dt, so only the first Columns.Count table
                    ' columns are set to null on the blank row.
                    dr(loopIntCol) = DBNull.Value
                Else
                    Dim hdnField As HiddenField
                    ' Each of grid columns 0 to 6 carries a hidden field whose value is copied to
                    ' the same-numbered table column. For example, column 2 reads
                    ' hdnELMoreOptions2 into ELMoreOptions2.
                    If loopIntCol < 7 Then
                        Dim strValue As String = String.Empty
                        hdnField = CType(gridELSimple.Rows(loopIntRow).FindControl("hdnELMoreOptions" & loopIntCol), HiddenField)
                        strValue = hdnField.Value
                        dr("ELMoreOptions" & (loopIntCol)) = strValue
                    End If
                    'keep a value in the appropriate control, working on text and label
                    Dim strVarID As String
                    ' The ID of the second control in the cell decides which table column receives
                    ' the value.
                    strVarID = gridELSimple.Rows(loopIntRow).Cells(loopIntCol).Controls(1).ID

                    Select Case strVarID.ToLower
                        Case "txtprojectid"
                            dr("ProjectID") = CType(gridELSimple.Rows(loopIntRow).FindControl(strVarID), TextBox).Text
                        Case "txtprojectname"
                            dr("ProjectName") = CType(gridELSimple.Rows(loopIntRow).FindControl(strVarID), TextBox).Text
                        Case "txtexpid"
                            dr("ExpID") = CType(gridELSimple.Rows(loopIntRow).FindControl(strVarID), TextBox).Text
                        Case "txteldescription"
                            dr("ELDescription") = CType(gridELSimple.Rows(loopIntRow).FindControl(strVarID), TextBox).Text
                        ' Any other control ID must match a dt column name exactly, and the
                        ' control is cast to TextBox or else to Label.
                        Case Else
                            If TypeOf gridELSimple.Rows(loopIntRow).Cells(loopIntCol).Controls(1) Is TextBox Then
                                dr(strVarID) = CType(gridELSimple.Rows(loopIntRow).Cells(loopIntCol).Controls(1), TextBox).Text
                            Else
                                dr(strVarID) = CType(gridELSimple.Rows(loopIntRow).Cells(loopIntCol).Controls(1), Label).Text
                            End If
                    End Select
                End If
            Next
            dt.Rows.Add(dr)
        Next

        fp_bindGrid(dt)

        ' Focus is set only when the grid has at least one row. With no rows the stored
        ' focus ID is left as it was.
        If gridELSimple.Rows.Count > 0 Then
            ' The focus target is taken from the last grid row, which is the blank row just added.
            If txtEmpProj.Text <> "" AndAlso chkMatchByName.Checked Then
                Session("gs_STFocusID") = CType(gridELSimple.Rows(gridELSimple.Rows.Count - 1).FindControl("txtProjectName"), TextBox).ClientID
            ElseIf txtEmpProj.Text <> "" Then
                Session("gs_STFocusID") = CType(gridELSimple.Rows(gridELSimple.Rows.Count - 1).FindControl("txtProjectID"), TextBox).ClientID
            Else
                Session("gs_STFocusID") = ""
            End If
        End If
    End Sub


    ''' <summary>
    ''' Adds an empty row straight to dtNew without reading the grid, so edits not yet stored in
    ''' dtNew are replaced by the rebind.
    ''' </summary>
    Private Sub fp_AddNewRow()
        Dim dr As DataRow

        dr = dtNew.NewRow()
        dtNew.Rows.Add(dr)
        fp_bindGrid(dtNew)
    End Sub


#End Region

#Region "Validate before saving"
    ''' <summary>
    ''' Returns an error message when the date breaks a configured limit. Otherwise it returns an
    ''' empty string.
    ''' </summary>
    Private Function fp_ValidatebeforeSave(ByVal pdate As String, ByVal pELUnits As String, ByVal pELAmount As String) As String


        Dim pErrorMsg As String
        ' The result is negative for past dates. A date ten days back gives -10, and one three
        ' days ahead gives 3.
        Dim dateDiffNow As Integer = CInt(DateDiff(DateInterval.Day, Now, CDate(pdate)))
        Try
            ' Both day limits are enforced only when this Session flag is set.
            If Session("giELAdjustDateBeyondSystemSettings") Then
                Try
                    ' A limit of 0 turns that check off. Each check has its own Try, so an
                    ' exception skips only that check and the next one still runs.
                    If Session("DATE_ENT_OLDER_EXP") <> 0 Then
                        ' With a limit of 7, a date ten days back gives 10 > 7 and is rejected,
                        ' while a date seven days back passes.
                        If -dateDiffNow > CInt(Session("DATE_ENT_OLDER_EXP")) Then
                            pErrorMsg = "You are not allowed to record more than " & Session("DATE_ENT_OLDER_EXP") & " days past."
                            Return pErrorMsg
                        End If
                    End If
                Catch ex As Exception
                End Try

                Try
                    If Session("DATE_ENT_GREATER_EXP") <> 0 Then
                        If dateDiffNow > CInt(Session("DATE_ENT_GREATER_EXP")) Then
                            pErrorMsg = "You are not allowed to record more than " & Session("DATE_ENT_GREATER_EXP") & " days ahead."
                            Return pErrorMsg
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
            ' An exception outside the inner blocks is treated as a pass.
            pErrorMsg = ""
            Return pErrorMsg
        End Try
        Return ""

    End Function

#End Region

    ''' <summary>
    ''' Returns the matching classification, or an empty string when the project has no fee
    ''' schedule.
    ''' </summary>
    Private Function fp_CheckEFSClassification(ByVal pProjectID As String, ByVal pExpenseID As String) As String
        'If there is classification on Project side, use that one
        'Otherwise search thru the hierarchy; Expense Group - Expense
        Dim mFSExpID As String = ""
        Dim mSQLString As String = ""
        Dim mCheckClassification As String = ""
        Dim lvEmpProjC As String

        ' Only view index 0 supplies the project ID and the employee. Any other view searches with
        ' empty strings.
        If Me.cmbViewBy.SelectedIndex = 0 Then
            lvEmpProjC = Me.txtEmpProj.Text
            mCheckClassification = pProjectID
        Else
            lvEmpProjC = ""
            mCheckClassification = ""
        End If

        ' Single quotes are doubled so the value stays inside the SQL string literal.
        mFSExpID = gf_ExecuteQueryScalar("SELECT FSExpID FROM Project WHERE ProjectID='" & Replace(mCheckClassification, "'", "''") & "';", Session("cnGlobal"))

        'Hierarchy Check
        If mFSExpID <> "" Then
            ' A fee schedule line matches when its expense is given directly or through an expense
            ' group, and its employee directly or through an employee group.
            mSQLString = "SELECT fsd.Classification"
            mSQLString = mSQLString & " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
            mSQLString = mSQLString & "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
            mSQLString = mSQLString & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
            mSQLString = mSQLString & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
            mSQLString = mSQLString & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
            mSQLString = mSQLString & " WHERE ((FSExpID = '" & Replace(mFSExpID, "'", "''") & "') "
            mSQLString = mSQLString & " AND ((fsd.ExpID = '" & Replace(pExpenseID, "'", "''") & "' OR "
            mSQLString = mSQLString & "ExpenseGroupDetail.ExpID = '" & Replace(pExpenseID, "'", "''") & "') AND "
            mSQLString = mSQLString & "(fsd.EmployeeID = '" & Replace(lvEmpProjC, "'", "''") & "' OR "
            mSQLString = mSQLString & "EmployeeGroupDetail.EmployeeID = '" & Replace(lvEmpProjC, "'", "''") & "'))) ORDER BY PriorityNumber ASC;"

            ' The scalar call keeps the first row of the result. Because the query sorts by
            ' PriorityNumber ascending, the line with the lowest priority number wins.
            mSQLString = gf_ExecuteQueryScalar(mSQLString, Session("cnGlobal"))
            Return mSQLString
        End If

        Return ""
    End Function

End Class
