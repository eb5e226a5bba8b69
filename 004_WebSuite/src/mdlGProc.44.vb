Option Strict Off
Option Explicit On
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.OleDb
Partial Public Module mdlGProc
    ''' <summary>
    ''' Security bit numbers that the pages pass to gf_GetSingleSecuritySetting by name. Bit 0 is a
    ''' module's access flag and bit 1 its full access; the Utilities menu grants the employee
    ''' re-assign (its record delete) at bit 8, the bit the Project Control page checks before it
    ''' enables the Re-Assign button.
    ''' </summary>
    Enum ModuleAuthority
        AccessOK = 0
        RecordUpdate = 1
        RecordDelete = 8
    End Enum

    ''' <summary>
    ''' Counts the files linked to a record (LinkedFiles of that entry type and record ID), puts the
    ''' count in pFilesCount and returns the tooltip the pages show on their attachment links.
    ''' </summary>
    Public Function gf_GetLinkFilesCount(ByVal pEntryType As Integer, ByVal pLinkedRecordID As String, ByRef pFilesCount As Integer) As String
        pFilesCount = Math.Max(gf_GetCountofAttachments(pLinkedRecordID & "", "gf_GetLinkFilesCount", pEntryType), 0)
        Return "Attachments [" & pFilesCount & "]"
    End Function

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
