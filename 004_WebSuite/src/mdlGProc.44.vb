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
    ''' with the session's start date through 12/31/2020 (the page's own fallback), and 4, "This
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
End Module
