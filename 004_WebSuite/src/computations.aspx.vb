Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Partial Public Class br
    Inherits BasePage

#Region "FillPeriod TextBox"
    Private Sub fp_FillDateTextBox()
        Dim ls_Date1 As Date
        Dim ls_Date2 As Date
        Dim li_Date As Integer

        ' A value matching no case leaves both dates at their Date default, and that default
        ' is still written to the boxes.
        Select Case cmbPeriod.SelectedValue.ToString.ToUpper
            Case "ALL"
                txtDateFrom.Text = Session("gd_FromDate")
                txtDateTo.Text = gf_ConvertDateToString("1", "1", "2099")
            Case "AS OF"
                ls_Date1 = Session("gd_FromDate")
                ' An empty To box, or one that holds no date, defaults to today.
                If Not IsDate(txtDateTo.Text) Then
                    ls_Date2 = Now.ToShortDateString
                Else
                    ls_Date2 = txtDateTo.Text
                End If
            Case "THIS MONTH"
                ls_Date1 = Now.ToString
                ls_Date2 = Now.ToString
                'change date to with first day of month
                li_Date = Val(DatePart(DateInterval.Day, ls_Date1)) - 1
                ls_Date1 = DateAdd(DateInterval.Day, -1 * li_Date, ls_Date1)

                'change date to last day of month   
                ls_Date2 = DateAdd(DateInterval.Month, 1, ls_Date1)
                ls_Date2 = DateAdd(DateInterval.Day, -1, ls_Date2)
            Case "LAST MONTH"
                ls_Date1 = DateAdd(DateInterval.Month, -1, Now).ToString
                ls_Date2 = DateAdd(DateInterval.Month, -1, Now).ToString
                'change date to with first day of month
                li_Date = Val(DatePart(DateInterval.Day, ls_Date1)) - 1
                ls_Date1 = DateAdd(DateInterval.Day, -1 * li_Date, ls_Date1)

                'change date to last day of month   
                ls_Date2 = DateAdd(DateInterval.Month, 1, ls_Date1)
                ls_Date2 = DateAdd(DateInterval.Day, -1, ls_Date2)
            Case "AS OF LAST MONTH"
                ls_Date1 = Session("gd_FromDate")
                ls_Date2 = DateAdd(DateInterval.Month, -1, Now).ToString

                'change date to last day of month   
                li_Date = Val(DatePart(DateInterval.Day, ls_Date2)) - 1
                ls_Date2 = DateAdd(DateInterval.Day, -1 * li_Date, ls_Date2)
                ls_Date2 = DateAdd(DateInterval.Month, 1, ls_Date2)
                ls_Date2 = DateAdd(DateInterval.Day, -1, ls_Date2)
            Case "THIS YEAR TO DATE"
                ls_Date1 = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today) 'get first day of year
                ls_Date2 = Now.ToShortDateString
            Case "THIS YEAR"
                ls_Date1 = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today) 'get first day of year
                ls_Date2 = DateAdd(DateInterval.Month, 12, ls_Date1)
                ls_Date2 = DateAdd(DateInterval.Day, -1, ls_Date2) 'get last day of year
            Case "THIS FISCAL YEAR TO DATE"
                ls_Date1 = Session("gs_CoFYBeginDate") 'get first day of fiscal year
                ls_Date2 = Now.ToShortDateString

            Case "THIS FISCAL YEAR"
                ls_Date1 = Session("gs_CoFYBeginDate") 'get first day of fiscal year
                ' A fiscal year beginning 1 July ends 30 June of the next year.
                ls_Date2 = DateAdd(DateInterval.Month, 12, ls_Date1)
                ls_Date2 = DateAdd(DateInterval.Day, -1, ls_Date2) 'get last day of fiscal year

            Case "LAST 2 MONTHS"
                ls_Date1 = DateAdd(DateInterval.Month, -1, Now).ToString
                ls_Date2 = DateAdd(DateInterval.Month, -1, Now).ToString
                'change date to with first day of month
                li_Date = Val(DatePart(DateInterval.Day, ls_Date1)) - 1
                ls_Date1 = DateAdd(DateInterval.Day, -1 * li_Date, ls_Date1)

                'change date to last day of month   
                ls_Date2 = DateAdd(DateInterval.Month, 1, ls_Date1)
                ls_Date2 = DateAdd(DateInterval.Day, -1, ls_Date2)
                ls_Date1 = DateAdd(DateInterval.Month, -1, ls_Date1).ToString

            Case "LAST 3 MONTHS"
                ls_Date1 = DateAdd(DateInterval.Month, -1, Now).ToString
                ls_Date2 = DateAdd(DateInterval.Month, -1, Now).ToString
                'change date to with first day of month
                li_Date = Val(DatePart(DateInterval.Day, ls_Date1)) - 1
                ls_Date1 = DateAdd(DateInterval.Day, -1 * li_Date, ls_Date1)

                'change date to last day of month   
                ls_Date2 = DateAdd(DateInterval.Month, 1, ls_Date1)
                ls_Date2 = DateAdd(DateInterval.Day, -1, ls_Date2)
                ' The start moves back two more months, so 17 March gives 1 December to the
                ' end of February.
                ls_Date1 = DateAdd(DateInterval.Month, -2, ls_Date1).ToString
            Case "CUSTOM"
                ' The typed text is converted to Date with the current culture. A box that holds
                ' no date (an empty one too) leaves both boxes as typed.
                If Not IsDate(txtDateFrom.Text) OrElse Not IsDate(txtDateTo.Text) Then Exit Sub
                ls_Date1 = txtDateFrom.Text
                ls_Date2 = txtDateTo.Text
        End Select
        ' ALL is skipped so its two values stay as written. Every other period is rewritten
        ' through gf_ConvertDateToString.
        If cmbPeriod.SelectedValue.ToString.ToUpper <> "ALL" Then
            txtDateFrom.Text = gf_ConvertDateToString(ls_Date1.Day, ls_Date1.Month, ls_Date1.Year)
            txtDateTo.Text = gf_ConvertDateToString(ls_Date2.Day, ls_Date2.Month, ls_Date2.Year)
        End If
    End Sub
#End Region

End Class
