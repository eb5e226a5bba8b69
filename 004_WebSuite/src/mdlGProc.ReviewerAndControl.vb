Option Strict Off
Option Explicit On
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.OleDb
Partial Public Module mdlGProc
    ''' <summary>
    ''' Slots of a module's security string that the pages pass to gf_GetSingleSecuritySetting by
    ''' name, in the order gf_GetClientSecurity reads a module's slots: 0 use, 1 update, 2 delete.
    ''' </summary>
    Enum ModuleAuthority
        AccessOK = 0
        RecordUpdate = 1
        RecordDelete = 2
    End Enum

    ''' <summary>
    ''' Fills the Time and Expense Reviewer's period list with the ranges gp_selStaticDate turns into
    ''' dates. The reviewer relies on two positions: 0, "All Dates", which gp_selStaticDate answers
    ''' with the session's start date through 12/31/2099 (the page's own fallback), and 4, "This
    ''' Week", its first-load choice. The selection is left to the page.
    ''' </summary>
    Public Sub gp_FillDateRangeOptionsReviewer(ByVal pDateRangeDD As DropDownList)
        pDateRangeDD.Items.Clear()
        Dim DateRangeOptions() As String = New String() {"All Dates", "Today", "As Of", "Custom", "This Week", "This Week to Date", "Last Week", _
                                         "This Month", "This Month to Date", "Last Month", "Last 2 Months", "Last 3 Months", _
                                         "This Quarter", "This Quarter to Date", "Last Quarter", "This Year", "This Year to Date", "Last Year", _
                                         "This Fiscal Year", "This Fiscal Year To Date", "Last Fiscal Year", "This Fiscal Quarter", "Last Fiscal Quarter"}
        pDateRangeDD.DataSource = DateRangeOptions
        pDateRangeDD.DataBind()
        DateRangeOptions = Nothing
    End Sub

    ''' <summary>
    ''' AccountTypeList IDs that the pages pass to gp_fillAccountsCombo by name. The IDs are those
    ''' of gf_SetAccountOrderBy's chart order (2 bank, 1 receivable, 11 other current asset, 12
    ''' fixed asset, 7 other asset, 0 payable, 4 credit card, 13 other current liability, 9 long term
    ''' liability, 5 equity, 8 income, 3 cost of goods sold, 6 expense, ...); a retainer is held as
    ''' a current liability.
    ''' </summary>
    Enum AccountType
        AcctTypeReceivable = 1
        AcctTypeExpense = 6
        AcctTypeIncome = 8
        AcctTypeLiability = 13
    End Enum

    ''' <summary>
    ''' Gives the signed-in user the record just saved under employee control: adds the user's
    ''' EmployeeControl row for it (control type as BQWS_EmployeeControlType numbers them: 1
    ''' project, 2 activity, 3 expense) unless the row is there. An empty ID does nothing unless
    ''' DoAll is set; pType "DELETE" does nothing.
    ''' </summary>
    Public Sub gp_UpdateEmployeeControlTable(ByVal pID As String, ByVal pTable As String, Optional ByVal pType As String = "", Optional ByVal DoAll As Boolean = False)
        If pID.Trim = "" And Not DoAll Then Exit Sub
        If pTable.Trim = "" Or pType.ToUpper = "DELETE" Then Exit Sub
        Dim li_ControlType As Integer
        Select Case pTable
            Case "Project"
                li_ControlType = BQENUMS.BQWS_EmployeeControlType.Project
            Case "Activity"
                li_ControlType = BQENUMS.BQWS_EmployeeControlType.Activity
            Case "Expense"
                li_ControlType = BQENUMS.BQWS_EmployeeControlType.Expense
            Case Else
                Exit Sub
        End Select
        Try
            Dim ls_UserID As String = HttpContext.Current.Session("gs_UserID") & ""
            Dim lo_Count As Object = fp_RunWithParameters(True, Nothing, "SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = ? AND ControlType = ? AND ControlID = ?", ls_UserID, li_ControlType, pID)
            If lo_Count Is Nothing OrElse IsDBNull(lo_Count) OrElse CInt(lo_Count) = 0 Then
                fp_RunWithParameters(False, Nothing, "INSERT INTO EmployeeControl (EmployeeControlID, EmployeeID, ControlType, ControlID, LastUpdated) VALUES (?, ?, ?, ?, ?)",
                                     "{" & Guid.NewGuid.ToString & "}", ls_UserID, li_ControlType, pID, TimeZone.CurrentTimeZone.ToUniversalTime(Now))
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub
End Module
