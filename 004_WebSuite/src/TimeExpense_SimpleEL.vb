' Builds the column layout of the page's in-memory table and moves the page's selected date back
' by one week. DefineDataTable gives dtNew nine shared columns, followed by seven identically
' shaped groups of ten columns that differ only by the suffixes 0 through 6. fp_PreviousWeek reads
' the date text box, moves its date seven days earlier, writes it back, and only then calls
' fp_Refresh.
Imports System.Data.SqlClient
Imports System.Drawing

Partial Public Class TimeExpense_SimpleEL
    Inherits BasePage

    ''' <summary>
    ''' Holds the selected date as text. fp_PreviousWeek both reads and overwrites it, so its
    ''' content must be parseable by CDate.
    ''' </summary>
    Protected WithEvents txtSimpleELDate As System.Web.UI.WebControls.TextBox

#Region "Subroutines & Functions"

    ''' <summary>
    ''' Columns are added without a type, so each one is a String column. Calling this again on the
    ''' same table would throw, because the column names would already exist.
    ''' </summary>
    Private Sub DefineDataTable()
        'Add Columns parameters to datatable
        dtNew.Columns.Add("ProjectID")
        dtNew.Columns.Add("ProjectName")
        dtNew.Columns.Add("ExpID")
        dtNew.Columns.Add("ELDescription")
        dtNew.Columns.Add("RowTotal")
        dtNew.Columns.Add("RowTotalCost")
        dtNew.Columns.Add("IncomeAccountID")
        dtNew.Columns.Add("ExpenseAccountID")
        dtNew.Columns.Add("ClassID")

        ' begin static list - 0
        dtNew.Columns.Add("H0")
        dtNew.Columns.Add("A0")
        dtNew.Columns.Add("ELID0")
        dtNew.Columns.Add("ELBillable0")
        dtNew.Columns.Add("ELBilled0")
        dtNew.Columns.Add("ApprovalStatus0")
        dtNew.Columns.Add("ELPosted0")
        dtNew.Columns.Add("ELMemo0")
        dtNew.Columns.Add("ELMoreOptions0")
        dtNew.Columns.Add("HasLinkedFiles0")

        ' begin static list - 1
        dtNew.Columns.Add("H1")
        dtNew.Columns.Add("A1")
        dtNew.Columns.Add("ELID1")
        dtNew.Columns.Add("ELBillable1")
        dtNew.Columns.Add("ELBilled1")
        dtNew.Columns.Add("ApprovalStatus1")
        dtNew.Columns.Add("ELPosted1")
        dtNew.Columns.Add("ELMemo1")
        dtNew.Columns.Add("ELMoreOptions1")
        dtNew.Columns.Add("HasLinkedFiles1")

        ' begin static list - 2
        dtNew.Columns.Add("H2")
        dtNew.Columns.Add("A2")
        dtNew.Columns.Add("ELID2")
        dtNew.Columns.Add("ELBillable2")
        dtNew.Columns.Add("ELBilled2")
        dtNew.Columns.Add("ApprovalStatus2")
        dtNew.Columns.Add("ELPosted2")
        dtNew.Columns.Add("ELMemo2")
        dtNew.Columns.Add("ELMoreOptions2")
        dtNew.Columns.Add("HasLinkedFiles2")

        ' begin static list - 3
        dtNew.Columns.Add("H3")
        dtNew.Columns.Add("A3")
        dtNew.Columns.Add("ELID3")
        dtNew.Columns.Add("ELBillable3")
        dtNew.Columns.Add("ELBilled3")
        dtNew.Columns.Add("ApprovalStatus3")
        dtNew.Columns.Add("ELPosted3")
        dtNew.Columns.Add("ELMemo3")
        dtNew.Columns.Add("ELMoreOptions3")
        dtNew.Columns.Add("HasLinkedFiles3")

        ' begin static list - 4
        dtNew.Columns.Add("H4")
        dtNew.Columns.Add("A4")
        dtNew.Columns.Add("ELID4")
        dtNew.Columns.Add("ELBillable4")
        dtNew.Columns.Add("ELBilled4")
        dtNew.Columns.Add("ApprovalStatus4")
        dtNew.Columns.Add("ELPosted4")
        dtNew.Columns.Add("ELMemo4")
        dtNew.Columns.Add("ELMoreOptions4")
        dtNew.Columns.Add("HasLinkedFiles4")

        ' begin static list - 5
        dtNew.Columns.Add("H5")
        dtNew.Columns.Add("A5")
        dtNew.Columns.Add("ELID5")
        dtNew.Columns.Add("ELBillable5")
        dtNew.Columns.Add("ELBilled5")
        dtNew.Columns.Add("ApprovalStatus5")
        dtNew.Columns.Add("ELPosted5")
        dtNew.Columns.Add("ELMemo5")
        dtNew.Columns.Add("ELMoreOptions5")
        dtNew.Columns.Add("HasLinkedFiles5")

        ' begin static list - 6
        dtNew.Columns.Add("H6")
        dtNew.Columns.Add("A6")
        dtNew.Columns.Add("ELID6")
        dtNew.Columns.Add("ELBillable6")
        dtNew.Columns.Add("ELBilled6")
        dtNew.Columns.Add("ApprovalStatus6")
        dtNew.Columns.Add("ELPosted6")
        dtNew.Columns.Add("ELMemo6")
        dtNew.Columns.Add("ELMoreOptions6")
        dtNew.Columns.Add("HasLinkedFiles6")

    End Sub

    Private Sub fp_PreviousWeek()
        Dim r_dtDate As Date
        Dim s_StartDate As String

        r_dtDate = CDate(txtSimpleELDate.Text)
        ' DateValue on the next line must be able to read whatever string this helper returns.
        s_StartDate = mdlGProc.gf_ConvertDateToString(CStr(r_dtDate.Day), CStr(CDate(txtSimpleELDate.Text).Month), CStr(CDate(txtSimpleELDate.Text).Year))
        ' DateAdd carries across month and year boundaries, so the first day of a month steps back
        ' into the previous month.
        r_dtDate = DateAdd(DateInterval.Day, -7, DateValue(s_StartDate))
        ' CStr formats the date with the current culture, which matches the culture CDate uses to
        ' read it back.
        txtSimpleELDate.Text = CStr(r_dtDate)

        ' Runs after the text box is updated, so the refresh sees the new date.
        fp_Refresh()
    End Sub

#End Region

End Class
