Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class Billing_MemorizedInvoicesList
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared connection for the helper methods. fp_ProcessInvoices sets it from
    ''' Session("cnGlobal") before any invoice, retainer or totals helper runs, so those helpers
    ''' depend on being reached through that method.
    ''' </summary>
    Dim fcn_Connection As OleDbConnection
    ''' <summary>
    ''' Adapter that fp_AddNewInvoice creates for the source invoice rows. fp_CalcInvTotals later
    ''' uses it again to write the computed totals back onto the new row, so the two methods must
    ''' run in that order.
    ''' </summary>
    Dim fda_TransactionTable As OleDbDataAdapter
    ''' <summary>
    ''' DataSet that fp_AddNewInvoice fills and appends the copied invoice rows to. fp_CalcInvTotals
    ''' checks HasChanges on it to decide whether a second write-back is needed.
    ''' </summary>
    Dim fds_TransactionTable As DataSet

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID differs from the live session ID counts as expired.
        ' Response.End stops the request here, so nothing below runs and no grid is built.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False

            gp_DisplaySessionTimeOutMessage("")

            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Setup runs only on the first request. On postbacks the grid keeps its rows and checkbox
        ' states from view state, and those states are what the process and confirm buttons read.
        If Not Page.IsPostBack Then
            ' The process link is hidden when security is on, the user is not SUPERVISOR, and any
            ' one of the three checked security settings is off. Hiding the link stops manual
            ' processing only, because fp_ProcessInvoices still runs two lines below.
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" And (gf_GetSingleSecuritySetting(SecurityModuleID.Main, 4) = False Or gf_GetSingleSecuritySetting(SecurityModuleID.BillingFunction, 0) = False Or gf_GetSingleSecuritySetting(SecurityModuleID.BillingFunction, 2) = False) Then
                lnkProcess.Visible = False
            End If

            ' Columns 3 and 4 are given the labels configured in the session, so their headers
            ' follow the custom project and client names.
            gridMI.Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
            gridMI.Columns(4).HeaderText = Session("Client_CustomLabel") & " ID"
            ' The grid must be bound before fp_ProcessInvoices runs, because that method walks
            ' gridMI.Items. On a first load no box is ticked yet, so only rows whose cell 11 reads
            ' "2" get processed here without any user action.
            fp_fillGrid()
            fp_ProcessInvoices()
        End If
    End Sub

    Protected Sub gridMI_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridMI.ItemDataBound
        ' Only data rows are changed here. Header, footer and pager rows have no imgType or
        ' chkDraft control, and FindControl would return Nothing for them.
        If e.Item.ItemType = ListItemType.Item Or _
           e.Item.ItemType = ListItemType.EditItem Or _
           e.Item.ItemType = ListItemType.AlternatingItem Then
            ' The draft box starts disabled on every data row and is turned on again only for the
            ' general billing case further down. fp_ProcessInvoices reads it only for rows whose
            ' cell 10 is "2".
            CType(e.Item.FindControl("chkDraft"), CheckBox).Enabled = False

            ' Cell 10 carries the invoice kind: "0" selects the manual icon, "1" the retainer
            ' icon, and any other value falls into general billing. fp_ProcessInvoices branches on
            ' the same cell with the same codes.
            If e.Item.Cells(10).Text.Trim() = "0" Then 'Manual Invoice
                CType(e.Item.FindControl("imgType"), Image).ImageUrl = "../Theme/CustomImages/ManualInvoice.png"
                CType(e.Item.FindControl("imgType"), Image).ToolTip = "Manual Invoice"
            ElseIf e.Item.Cells(10).Text.Trim() = "1" Then 'Retainer Invoice
                CType(e.Item.FindControl("imgType"), Image).ImageUrl = "../Theme/CustomImages/Retainer.png"
                CType(e.Item.FindControl("imgType"), Image).ToolTip = "Retainer Invoice"
            Else 'General Billing
                CType(e.Item.FindControl("imgType"), Image).ImageUrl = "../Theme/CustomImages/project.png"
                ' The tooltip reuses the custom project label from the session, the same text used
                ' as the column 3 header.
                CType(e.Item.FindControl("imgType"), Image).ToolTip = Session("gs_Project_CusLabels_0")

                ' Only general billing rows may be marked as draft. The box's value travels to
                ' br.aspx as the ProcessAsDraft query value.
                CType(e.Item.FindControl("chkDraft"), CheckBox).Enabled = True
            End If
        End If
    End Sub

    Protected Sub lnkProcess_Click(sender As Object, e As System.EventArgs) Handles lnkProcess.Click
        ' Processing goes through the skip check first. It may run straight away, or it may wait
        ' for the confirm panel's Yes button.
        fp_StartInvoiceProcessing()
    End Sub

    Protected Sub lnkClose_Click(sender As Object, e As System.EventArgs) Handles lnkClose.Click
        ' The close action happens entirely in the browser. The script block calls the page's
        ' LogoutNavigator function with true on the next render.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesList), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
    End Sub

    ''' <summary>
    ''' Yes on the skip warning undoes the lock-out that fp_StartInvoiceProcessing applied, then
    ''' processes the ticked rows as they stand.
    ''' </summary>
    Protected Sub btnYesConfirm_Click(sender As Object, e As System.EventArgs) Handles btnYesConfirm.Click
        PnlConfirmPanel.Visible = False
        pnlTB.Enabled = True
        gridMI.Enabled = True
        fp_ProcessInvoices()
    End Sub

    ''' <summary>
    ''' No restores the toolbar and grid without processing anything, so the user can change the
    ''' ticks and try again.
    ''' </summary>
    Protected Sub btnNoConfirm_Click(sender As Object, e As System.EventArgs) Handles btnNoConfirm.Click
        PnlConfirmPanel.Visible = False
        pnlTB.Enabled = True
        gridMI.Enabled = True
    End Sub

    ''' <summary>
    ''' Builds the grid of occurrences that are due. The query returns one row per active schedule
    ''' at its current counter position. The loop below then clones extra rows for every later
    ''' occurrence that is already due, so a schedule that is several periods behind shows one row
    ''' per missed date.
    ''' </summary>
    Protected Sub fp_fillGrid()
        Dim lsSql As String = ""
        Dim ldt_RecurringSchedules As DataTable = Nothing
        Dim liStartDate As Integer
        Dim lcProcessCounter As Integer
        Dim lcFrequency As Int16

        Try
            ' Adding ProcessCounter to Startdate in the database counts that many days from the
            ' start. The sum is therefore the date of the next unprocessed occurrence, and it is
            ' exposed as ScheduledDate.
            lsSql = "SELECT RecurringSchedules.*, " & _
                    "(RecurringSchedules.Startdate + RecurringSchedules.ProcessCounter) AS ScheduledDate, "


            ' The SQL provider needs CASE expressions and the other provider needs IIF. Both
            ' branches must produce the same column names, because later code reads the rows by
            ' name.
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                ' The LEFT JOINs leave the TransactionTable columns null when a schedule points at
                ' a retainer entry, so the client falls back to RetainerHistory.
                lsSql &= "(SELECT CASE WHEN(TransactionTable.ClientID IS NULL) THEN RetainerHistory.ClientID ELSE TransactionTable.ClientID END) AS ClientID, "

                lsSql &= "(SELECT CASE WHEN(TransactionTable.TransactionInvNum IS NULL) THEN RetainerHistory.TransactionInvNum " &
                         "ELSE TransactionTable.TransactionInvNum END) AS InvoiceNumber, "

                ' The project is taken from the schedule itself when it has one. Otherwise it
                ' comes from the linked transaction, and failing that from the retainer entry.
                lsSql &= "(SELECT CASE WHEN(RecurringSchedules.ProjectID IS NULL) THEN (SELECT CASE WHEN(TransactionTable.ProjectID IS NULL) THEN RetainerHistory.ProjectID " &
                         "ELSE TransactionTable.ProjectID END) ELSE RecurringSchedules.ProjectID END) AS ProjID "
            Else
                lsSql &= "IIF(TransactionTable.ClientID IS NULL, RetainerHistory.ClientID, TransactionTable.ClientID) AS ClientID, "

                lsSql &= "IIF(TransactionTable.TransactionInvNum IS NULL, RetainerHistory.TransactionInvNum, TransactionTable.TransactionInvNum) AS InvoiceNumber, "

                lsSql &= "IIF(RecurringSchedules.ProjectID IS NULL,IIF(TransactionTable.ProjectID IS NULL, RetainerHistory.ProjectID, TransactionTable.ProjectID),RecurringSchedules.ProjectID) " & _
                         "AS ProjID "
            End If

            ' ForProcess starts at 0 on every row. FrequencyCounter begins as ProcessCounter + 1,
            ' and the loop below turns it into the counter value of the following occurrence.
            lsSql &= ", 0 AS ForProcess, (RecurringSchedules.ProcessCounter + 1) AS FrequencyCounter " &
                     "FROM (RecurringSchedules LEFT JOIN TransactionTable ON RecurringSchedules.TransactionID = TransactionTable.TransactionID) "

            ' Both joins are outer joins, so a schedule is listed whether its template invoice
            ' sits in TransactionTable or in RetainerHistory. Only the signed-in user's active
            ' schedules with a non-negative counter are kept, and the user ID is quoted through
            ' fp_SqlText.
            lsSql += "LEFT JOIN RetainerHistory ON RecurringSchedules.TransactionID = RetainerHistory.TransactionID " &
                     "WHERE ProcessCounter >= 0 AND isInActive=0 AND RecurringSchedules.EmployeeID='" & fp_SqlText(Session("gs_UserID")) & "' "

            ' Only occurrences whose date has already arrived are fetched. The SQL branch compares
            ' against today's date as a yyyy-mm-dd string, while the other branch compares against
            ' Now().
            lsSql &= "AND (RecurringSchedules.Startdate + RecurringSchedules.ProcessCounter)<= " & If(Session("gs_DataProvider").ToUpper = "SQL", "CONVERT(VARCHAR(10),GETDATE(),126)", "Now()") & " AND "


            If Session("gs_DataProvider").ToUpper = "SQL" Then
                ' RecurOption 1 never ends. Option 2 ends at a date held in RecurValue. Option 3
                ' ends after RecurValue days of counter. RecurValue is read with Date.FromOADate
                ' further down, so it is an OLE Automation day number, and that scale starts two
                ' days earlier than SQL Server's datetime scale; the SQL branch subtracts 2 so
                ' both sides count from the same day.
                lsSql &= "(1=CASE WHEN(RecurOption = 1) THEN 1 " &
                                "ELSE CASE WHEN(RecurOption = 2 AND (StartDate+ProcessCounter)<= RecurValue-2) THEN 1 " &
                                "ELSE CASE WHEN(RecurOption = 3 AND ProcessCounter < RecurValue) THEN 1 ELSE 0 END END END);"
            Else
                lsSql &= "(1=IIF(RecurOption=1, 1," &
                                "IIF(RecurOption=2 AND (StartDate+ProcessCounter)<= RecurValue, 1, " &
                                        "IIF(RecurOption=3 AND ProcessCounter < RecurValue, 1,0))));"
            End If


            ' Gets the base rows for the schedules that are due. Clones are added to this same
            ' table, and the same table is the grid's data source.
            ldt_RecurringSchedules = gf_GetDataTable2(CType(Session("CnGlobal"), OleDbConnection), lsSql, True)

            If ldt_RecurringSchedules.Rows.Count > 0 Then

                ' The loop runs over a copy returned by GetChanges(Unchanged). That copy holds
                ' only the fetched rows, so the clones added to the real table inside the loop are
                ' never iterated or cloned again.
                For Each dr As DataRow In ldt_RecurringSchedules.GetChanges(DataRowState.Unchanged).Rows
                    lcProcessCounter = dr("ProcessCounter")

                    ' Counts the days from the start date up to today, with the start day
                    ' included. For example, a schedule that started 19 days ago gives 20. The
                    ' time of day does not matter because DateDiff with DateInterval.Day counts
                    ' day boundaries.
                    liStartDate = DateDiff(DateInterval.Day, DateAdd(DateInterval.Day, -1, dr("StartDate")), Now)

                    ' The period in days depends on the occurrence date for the month-based
                    ' frequencies. That is why the period is worked out again for each cloned date
                    ' below.
                    lcFrequency = fp_GetFrequency(dr("Frequency").ToString, dr("ScheduledDate"))

                    Dim drAdd() As DataRow
                    ' Finds the table's own row for this schedule, because changes made to dr
                    ' would only touch the GetChanges copy and would never reach the grid.
                    drAdd = ldt_RecurringSchedules.Select("RecurringID='" & dr("RecurringID").ToString & "'")

                    If Not drAdd Is Nothing AndAlso drAdd.Length > 0 Then
                        ' With / as floating division this works out to ProcessCounter +
                        ' frequency. For example, ProcessCounter 14 on a weekly schedule gives
                        ' ((15-1)/7+1)*7 = 21. This is the counter value that the base row will
                        ' store once it is processed.
                        drAdd(0)("FrequencyCounter") = (((dr("FrequencyCounter") - 1) / lcFrequency) + 1) * lcFrequency
                    End If

                    ' Forward processing for a single record
                    Try
                        ' For end-date schedules the day count is replaced by the number of days
                        ' from this occurrence up to the end date, with both days included. If the
                        ' occurrence already sits on or after the end date, no clones are made for
                        ' it.
                        If dr("RecurOption") = 2 Then
                            Dim ldlastDate As Date = Date.FromOADate(dr("RecurValue"))
                            If dr("ScheduledDate") >= ldlastDate Then Continue For

                            liStartDate = DateDiff(DateInterval.Day, DateAdd(DateInterval.Day, -1, dr("ScheduledDate")), ldlastDate) + 1
                        ElseIf dr("RecurOption") = 3 Then
                            If dr("RecurValue") > lcProcessCounter Then
                                ' For count-limited schedules the day count is capped at
                                ' RecurValue, so no clone goes past the last allowed counter
                                ' position. When the counter has already reached RecurValue, no
                                ' clones are made.
                                liStartDate = If(liStartDate > dr("RecurValue"), dr("RecurValue"), liStartDate)
                            Else
                                Continue For
                            End If
                        End If

                    Catch ex As Exception

                    End Try

                    ' Add rows for the scheduled dates that are due
                    If liStartDate > lcProcessCounter Then
                        ' From here on the value is the number of days still uncovered beyond the
                        ' current counter. The counter then steps to the next occurrence, which is
                        ' the position of the first clone.
                        liStartDate = liStartDate - lcProcessCounter

                        lcProcessCounter = lcProcessCounter + lcFrequency

                        ' VB works out the Step value once, when the loop starts. The period
                        ' changes inside the loop only move the counter; they do not change the
                        ' iteration count. Worked example, weekly schedule, counter 0, 20 days
                        ' elapsed: the span is 20 and the loop runs for 0, 7 and 14, producing
                        ' clones at days 7, 14 and 21 from the start. Only the first two are
                        ' already due, so only those two are added.
                        For liCount As Integer = 0 To liStartDate - 2 Step lcFrequency
                            Dim newdr As DataRow = ldt_RecurringSchedules.NewRow()
                            ' The clone copies every column from the base row, including
                            ' RecurringID, so a clone is processed against the same schedule
                            ' record.
                            newdr.ItemArray = dr.ItemArray
                            newdr("ScheduledDate") = CDate(newdr("StartDate")).AddDays(lcProcessCounter)

                            lcFrequency = fp_GetFrequency(dr("Frequency").ToString, newdr("ScheduledDate"))
                            lcProcessCounter = lcProcessCounter + lcFrequency

                            ' Each clone carries the counter value of the occurrence after it.
                            ' Processing that clone therefore moves the schedule's ProcessCounter
                            ' past its own date.
                            newdr("FrequencyCounter") = lcProcessCounter

                            ' A clone that falls in the future is dropped. The last step of the
                            ' loop can overshoot today when month lengths differ from the span
                            ' used to size the loop.
                            If newdr("ScheduledDate") <= DateTime.Now Then
                                ldt_RecurringSchedules.Rows.Add(newdr)
                            End If
                        Next
                    End If
                Next
            End If


            '------------------------------------------------------------------

            ldt_RecurringSchedules.AcceptChanges()
            ' Sorting by schedule and then by date keeps each schedule's occurrences next to each
            ' other, oldest first. fp_StartInvoiceProcessing depends on this order when it
            ' compares adjacent rows, and fp_ProcessInvoices depends on it when it raises counters
            ' in date order.
            ldt_RecurringSchedules.DefaultView.Sort = "RecurringID, ScheduledDate"

            gridMI.DataSource = ldt_RecurringSchedules
            gridMI.DataBind()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Turns a frequency name, in any letter case, into the number of days to the next occurrence
    ''' counted from pScheduledDate. An unknown or empty name gives 1, which means daily.
    ''' </summary>
    Private Function fp_GetFrequency(ByVal pFrequency As String, ByVal pScheduledDate As DateTime) As Integer
        Dim lcFrequency As Int16 = 1

        Select Case pFrequency.ToUpper
            Case "WEEKLY"
                lcFrequency = 7

            Case "BIWEEKLY"
                ' Adding a fixed number of days always gives the same span: 14 days here and 15
                ' for SEMIMONTHLY. Only the month-based cases depend on the date.
                lcFrequency = DateDiff(DateInterval.Day, pScheduledDate, pScheduledDate.AddDays(14))

            Case "SEMIMONTHLY"
                lcFrequency = DateDiff(DateInterval.Day, pScheduledDate, pScheduledDate.AddDays(15))

            Case "MONTHLY"
                ' AddMonths clamps to the end of a shorter month. From the 31st of a 31-day month
                ' the next month may have 30 days, giving a span of 30, while from the 15th the
                ' span is the length of the current month.
                lcFrequency = DateDiff(DateInterval.Day, pScheduledDate, pScheduledDate.AddMonths(1))

            Case "BIMONTHLY"
                lcFrequency = DateDiff(DateInterval.Day, pScheduledDate, pScheduledDate.AddMonths(2))

            Case "QUARTERLY"
                lcFrequency = DateDiff(DateInterval.Day, pScheduledDate, pScheduledDate.AddMonths(3))

            Case "SEMI-ANNUALLY"
                lcFrequency = DateDiff(DateInterval.Day, pScheduledDate, pScheduledDate.AddMonths(6))

            Case "ANNUALLY"
                lcFrequency = DateDiff(DateInterval.Day, pScheduledDate, pScheduledDate.AddMonths(12))
        End Select

        Return lcFrequency
    End Function

    Private Function fp_SqlText(ByVal pValue As Object) As String
        ' Doubles each single quote so that the value can be placed inside a quoted SQL literal.
        ' Nothing or DBNull becomes an empty string.
        Return Convert.ToString(pValue).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Creates the invoices for the selected grid rows and moves each schedule's counter forward.
    ''' It then reports the count to the browser, stores a message listing the rows processed
    ''' without a tick, and rebuilds the grid so the processed occurrences disappear.
    ''' </summary>
    Private Sub fp_ProcessInvoices()
        Dim lsSql As String = ""
        Dim lsMessage As String = ""
        Dim liRowPointer As Integer = 0
        Dim liRecordAutoSavedCount As Integer = 0
        Dim lblnRefreshGrid As Boolean = False
        Dim lcProcessCounter As Integer = 0
        Dim lcFreqCounter As Integer = 0
        Dim ldecNewInvoice As Decimal

        Dim lintSuccessCount As Integer = 0
        Dim lstrLogMessage As String = ""

        ' Every helper below reads this field, so it has to be set before the loop begins.
        fcn_Connection = Session("cnGlobal")

        For liCount As Integer = 0 To gridMI.Items.Count - 1
            Try
                ' A row is processed when its box is ticked or when its cell 11 reads "2". The
                ' second kind needs no user action and is the only kind recorded in the message
                ' log further down.
                If CType(gridMI.Items(liRowPointer).FindControl("chkB"), CheckBox).Checked Or gridMI.Items(liRowPointer).Cells(11).Text = "2" Then
                    Dim dgItem As DataGridItem = gridMI.Items(liRowPointer)
                    Dim lsNewInvoiceNumber As String = ""
                    ldecNewInvoice = 0

                    ' Manual invoices copy an existing transaction. Cells 12 and 11 choose which
                    ' unbilled work is attached to the copy: codes 10/11 attach both time and
                    ' expenses, 4/5 attach only expenses, and 7/8 attach only time.
                    If dgItem.Cells(10).Text = "0" Then 'Manual Invoice
                        Dim IsManualInvoice As Boolean = False
                        Dim IsGeneralBilling As Boolean = False
                        If dgItem.Cells(12).Text = "10" Or dgItem.Cells(11).Text = "11" Then
                            IsManualInvoice = True
                            IsGeneralBilling = True
                        ElseIf dgItem.Cells(12).Text = "4" Or dgItem.Cells(11).Text = "5" Then
                            IsGeneralBilling = True
                        ElseIf dgItem.Cells(12).Text = "7" Or dgItem.Cells(11).Text = "8" Then
                            IsManualInvoice = True
                        End If
                        ' The number may come back with Chr(254) between prefix, number and
                        ' postfix when the schedule uses its own custom numbering.
                        lsNewInvoiceNumber = fp_GetNewInvoiceNumber(dgItem.Cells(3).Text, dgItem.Cells(12).Text, dgItem.Cells(13).Text)
                        ' The separators are removed before the number is stored on the invoice.
                        ' Cell 2 names the invoice that serves as template, cell 8 gives the new
                        ' invoice date, and cells 15 and 14 supply the memo choice and the memo
                        ' text.
                        ldecNewInvoice = fp_AddNewInvoice(dgItem.Cells(2).Text, lsNewInvoiceNumber.Replace(Chr(254).ToString(), ""), dgItem.Cells(8).Text, IsManualInvoice, IsGeneralBilling, CBool(dgItem.Cells(15).Text), dgItem.Cells(14).Text)
                    ElseIf dgItem.Cells(10).Text = "1" Then 'Retainer Invoice
                        ' Retainer numbers come from their own sequence. They are returned with
                        ' separators, which are removed before saving.
                        lsNewInvoiceNumber = fp_GetRetainerInvoiceNumber(dgItem.Cells(12).Text, dgItem.Cells(13).Text)
                        ldecNewInvoice = fp_SaveToRetainerHistory(dgItem.Cells(2).Text, lsNewInvoiceNumber.Replace(Chr(254), ""), dgItem.Cells(8).Text, CBool(dgItem.Cells(15).Text), dgItem.Cells(14).Text)
                    ElseIf dgItem.Cells(10).Text = "2" Then 'General Billing
                        Try
                            Dim sTextWriter As System.IO.StringWriter
                            sTextWriter = New System.IO.StringWriter()
                            ' General billing is handled by running br.aspx inside this request.
                            ' Its HTML output is captured and thrown away. CInt of a Boolean gives
                            ' -1 for True and 0 for False, so a ticked draft box is sent as
                            ' ProcessAsDraft=-1.
                            Server.Execute("br.aspx?pCalledFromMI=MI&ID=" & Server.UrlEncode(dgItem.Cells(3).Text) & "&ProcessAsDraft=" & CInt(CType(dgItem.FindControl("chkDraft"), CheckBox).Checked) & "&ScheduledDate=" & Server.UrlEncode(dgItem.Cells(8).Text), sTextWriter, False)
                            sTextWriter.Close()
                            sTextWriter.Dispose()
                            sTextWriter = Nothing
                        Catch ex As Exception

                        End Try
                    End If

                    ' Cell 16 holds the counter of the occurrence after this row. Storing it moves
                    ' the schedule past this date.
                    lcFreqCounter = dgItem.Cells(16).Text

                    lsSql = ""
                    ' The extra condition ProcessCounter <= new value means the counter can only
                    ' move forward. A later occurrence processed earlier in the same run is
                    ' therefore never overwritten by an older one.
                    lsSql = "UPDATE RecurringSchedules SET ProcessCounter =  " & lcFreqCounter

                    If dgItem.Cells(12).Text = "2" Then
                        ' Custom-numbered schedules keep their last number with its separators, so
                        ' the next run can split it again into prefix, number and postfix.
                        lsSql &= ", NextInvNo = '" & fp_SqlText(lsNewInvoiceNumber) & "'"
                    End If

                    ' The Jet provider needs a {guid {...}} literal to compare GUID columns. Other
                    ' providers take the braced GUID as a quoted string.
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        lsSql &= " WHERE RecurringID= {guid {" & dgItem.Cells(0).Text & "}} "
                    Else
                        lsSql &= " WHERE RecurringID= '{" & fp_SqlText(dgItem.Cells(0).Text) & "}'"
                    End If

                    lsSql &= " AND ProcessCounter <=" & lcFreqCounter & ";"

                    gf_ExecuteQuery(fcn_Connection, lsSql)

                    ' A general billing row counts as done only if br.aspx has left an amount in
                    ' the session. Manual and retainer rows always count once they get this far.
                    If Not (dgItem.Cells(10).Text = "2" And Session("TransactionInvBillAmtForMI") Is Nothing) Then
                        If dgItem.Cells(11).Text = "2" Then
                            ' Each record name gets one heading in the log, so several occurrences
                            ' of the same schedule are listed under a single heading.
                            If Not lstrLogMessage.Contains("Record Name: " & dgItem.Cells(5).Text.ToString) Then
                                lstrLogMessage &= vbCrLf & vbCrLf & "Record Name: " & dgItem.Cells(5).Text.ToString & vbCrLf & "=============================================" & vbCrLf & vbCrLf
                            End If

                            lstrLogMessage += "Invoice Type: " & IIf(dgItem.Cells(10).Text = "0", "Manual Invoice", IIf(dgItem.Cells(10).Text = "1", "Retainer Invoice", "General Billing")) & vbCrLf
                            lstrLogMessage += "Invoice Number: " & IIf(dgItem.Cells(10).Text = "2", Session("TransactionInvNumForMI"), lsNewInvoiceNumber.Replace(Chr(254).ToString(), "")) & vbCrLf

                            Dim AmountStr As String = ""
                            ' The session amount and number are removed once they have been read,
                            ' so the next general billing row cannot pick up this row's values.
                            If dgItem.Cells(10).Text = "2" Then AmountStr = Format(Session("TransactionInvBillAmtForMI").ToString(), "Currency") : Session.Remove("TransactionInvBillAmtForMI") : Session.Remove("TransactionInvNumForMI") Else AmountStr = Format(ldecNewInvoice.ToString(), "Currency")
                            lstrLogMessage += "Amount: " & AmountStr & vbCrLf & vbCrLf
                        End If

                        lintSuccessCount += 1
                    End If

                    liRowPointer += 1
                    ' The grid is rebuilt only when at least one row was processed.
                    lblnRefreshGrid = True

                    dgItem = Nothing
                Else
                    liRowPointer += 1
                End If
            Catch ex As Exception
            End Try
        Next

        ' The count goes to the browser through a client script that shows an update message
        ' tagged MID.
        If lintSuccessCount > 0 Then Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesList), "Conformation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & lintSuccessCount & " invoice(s) processed','MID'); </script>")

        If lstrLogMessage.Trim() <> "" Then
            ' The log is written only when some row was processed without a tick. It is sent from
            ' the current user to the same user.
            lstrLogMessage = "Following memorized invoice(s) were successfully processed." & lstrLogMessage

            Dim lstrSQLEventLog As String = ""

            lstrSQLEventLog = "INSERT INTO MessageTable (MessageID,MessageDate,LastUpdated,MessageFrom,MessageTo,MessageAction,MessageReaded,Message)"
            lstrSQLEventLog += " VALUES("

            ' Both dates are the current time converted to UTC. The Jet provider needs #-delimited
            ' date literals, while other providers take quoted strings.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lstrSQLEventLog = lstrSQLEventLog + " {guid {" & Guid.NewGuid().ToString() & "}}, "
                lstrSQLEventLog = lstrSQLEventLog + "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#, "
                lstrSQLEventLog = lstrSQLEventLog + "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#, "
            Else
                lstrSQLEventLog = lstrSQLEventLog + " '{" & Guid.NewGuid().ToString() & "}', "
                lstrSQLEventLog = lstrSQLEventLog + "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "', "
                lstrSQLEventLog = lstrSQLEventLog + "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "', "
            End If

            lstrSQLEventLog = lstrSQLEventLog + "'" & fp_SqlText(Session("gs_UserID")) & "', "
            lstrSQLEventLog = lstrSQLEventLog + "'" & fp_SqlText(Session("gs_UserID")) & "', "
            ' Message action 6 and read flag 0 are the values with which this page files its
            ' processing log.
            lstrSQLEventLog = lstrSQLEventLog + "6, "               'Message Action
            lstrSQLEventLog = lstrSQLEventLog + "0, "
            ' The whole log is quoted as a single SQL string, so its apostrophes are doubled here
            ' just as fp_SqlText would do.
            lstrSQLEventLog = lstrSQLEventLog + "'" & lstrLogMessage.Replace("'", "''") & "')"

            gf_ExecuteQuery(fcn_Connection, lstrSQLEventLog)
        End If

        ' The grid is rebuilt from the updated counters, so the processed occurrences drop out and
        ' newly due ones appear.
        If lblnRefreshGrid Then fp_fillGrid()
    End Sub

    ''' <summary>
    ''' Reserves the next free invoice number for a manual invoice. An empty project ID returns an
    ''' empty string. Rows(0) assumes the project exists, and if it does not, the exception is
    ''' caught by the calling loop.
    ''' </summary>
    Private Function fp_GetNewInvoiceNumber(ByVal pProjectID As String, ByVal pTransactionOption As String, ByVal pCustomInvoiceNumber As String) As String
        Dim lsInvoiceNumber As String = ""

        pProjectID = pProjectID.Trim()

        If pProjectID <> "" Then
            Dim dr As DataRow = gf_GetDataTable2(fcn_Connection, "SELECT UseCustomInvNum, InvPrefix, InvNum, InvPostFix FROM Project WHERE ProjectID = '" & fp_SqlText(pProjectID) & "';", True).Rows(0)
            Dim ls_Number As String = ""
            Dim ls_Postfix As String = ""
            Dim ls_Prefix As String = ""

            If pTransactionOption = "2" Then
                ' Custom-numbered schedules carry their own prefix, number and postfix joined by
                ' Chr(254). The project's own numbering is ignored in that case.
                Dim invParts() As String = pCustomInvoiceNumber.Split(Chr(254))

                ls_Prefix = invParts(0)         'this is the prefix
                ls_Number = invParts(1)         'this is the invoice number
                ls_Postfix = invParts(2)        'this is the postfix
            Else
                ' A project uses its own numbering only when UseCustomInvNum holds -1, the stored
                ' form of True. Otherwise the global sequence further down is used.
                If dr("UseCustomInvNum") = -1 Then
                    ls_Prefix = dr("InvPrefix").ToString       'this is the prefix
                    ls_Number = dr("InvNum").ToString          'this is the invoice number
                    ls_Postfix = dr("InvPostfix").ToString     'this is the postfix
                End If
            End If


            If pTransactionOption = "2" OrElse dr("UseCustomInvNum") = -1 Then
                Dim llNumber As Long

                ' The number is raised by one until the combined text is no longer used by any
                ' transaction. For example, prefix "P-" with number 41 tries "P-42" first; if it
                ' is taken, "P-43" is tried next. A number part that is not numeric makes
                ' Convert.ToInt64 throw.
                Do
                    llNumber = Convert.ToInt64(ls_Number) + 1
                    ls_Number = llNumber.ToString
                    ' lsInvoiceNumber is overwritten by the lookup result, and the loop ends once
                    ' that result is an empty string. The free number is therefore rebuilt again
                    ' after the loop.
                    lsInvoiceNumber = ls_Prefix & ls_Number & ls_Postfix

                    'check if the invoice number is currently not being used
                    lsInvoiceNumber = gf_ExecuteQueryScalar("SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum ='" & fp_SqlText(lsInvoiceNumber) & "';", Session("cnGlobal"))

                Loop Until lsInvoiceNumber = ""

                'assign the invoice number
                lsInvoiceNumber = ls_Prefix & ls_Number & ls_Postfix

                ' Custom numbers go back to the caller with separators so the schedule can store
                ' them. Project numbering instead saves the number it used back onto the project,
                ' so the next invoice continues from there.
                If pTransactionOption = 2 Then
                    lsInvoiceNumber = ls_Prefix & Chr(254) & ls_Number & Chr(254) & ls_Postfix
                Else
                    gf_ExecuteQuery(fcn_Connection, "UPDATE Project SET InvNum='" & fp_SqlText(ls_Number) & "' WHERE ProjectID='" & fp_SqlText(pProjectID) & "';")
                End If
            Else
                ' Without custom numbering the global invoice sequence is advanced. The result is
                ' cut to 95 characters and has any braces removed.
                lsInvoiceNumber = gf_AutoIncrement(Session, gs_LastInvNum, "LastInvNum", False, "INV")

                If lsInvoiceNumber.Trim() <> "" AndAlso lsInvoiceNumber.Length > 95 Then
                    lsInvoiceNumber = lsInvoiceNumber.Substring(0, 95)
                End If

                lsInvoiceNumber = lsInvoiceNumber.Replace("{", "").Replace("}", "")
            End If
        End If

        Return lsInvoiceNumber
    End Function

    ''' <summary>
    ''' Makes a new invoice for each unpaid line of the template invoice and returns the bill amount
    ''' of the last line copied. It works out fixed-fee caps, tax, accounts and currency from the
    ''' project, inserts the row, updates its running totals, copies the manual detail lines and
    ''' attaches unbilled work. Any exception ends the copying quietly and returns whatever amount
    ''' had been reached.
    ''' </summary>
    Private Function fp_AddNewInvoice(ByVal pBasedOnInvoiceNumber As String, ByVal pTransactionInvNum As String, ByVal pInvoiceDate As Date,
                                      Optional ByVal pAssociateTE As Boolean = False, Optional ByVal pAssociateEL As Boolean = False,
                                      Optional ByVal pUseMemoOnInvoice As Boolean = False, Optional ByVal pInvocieMemo As String = "") As Decimal

        Dim ldecTransactionInvBillAmt As Decimal = 0

        Try
            Dim cbStatements As OleDbCommandBuilder
            Dim cm As OleDbCommand

            ' Only rows with no PayID are copied, which leaves payments recorded against the
            ' template invoice behind.
            Dim lsSQL As String = "SELECT * FROM TransactionTable WHERE TransactionInvNum = ? AND PayID IS NULL;"
            Dim drTarget As DataRow
            Dim liRowPointer As Integer

            fda_TransactionTable = New OleDbDataAdapter(lsSQL, fcn_Connection)
            fda_TransactionTable.SelectCommand.Parameters.AddWithValue("?", pBasedOnInvoiceNumber)
            fds_TransactionTable = New DataSet()

            ' The command builder generates the INSERT used when the new rows are written. It
            ' relies on the SELECT reading a single table.
            cbStatements = New OleDbCommandBuilder(fda_TransactionTable)
            cm = New OleDbCommand

            'Associate command object with connection object
            cm.Connection = fcn_Connection

            'Associate the update command with the dataadapter
            fda_TransactionTable.UpdateCommand = cm

            fda_TransactionTable.Fill(fds_TransactionTable, "TransactionTable")

            ' VB evaluates the upper bound once, so the rows added to this table inside the loop
            ' are never visited again.
            For liRowPointer = 0 To fds_TransactionTable.Tables("TransactionTable").Rows.Count - 1
                drTarget = fds_TransactionTable.Tables("TransactionTable").NewRow()

                drTarget.Item("TransactionID") = Guid.NewGuid()
                drTarget.Item("TransactionDate") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                drTarget.Item("InvoiceDate") = pInvoiceDate
                drTarget.Item("TransactionInvNum") = pTransactionInvNum
                drTarget.Item("TransactionInvSendBillFlag") = "Y"
                drTarget.Item("InvSendStatementFlag") = "Y"
                drTarget.Item("isLateFeeInvoice") = 0
                drTarget.Item("LastUpdated") = DateTime.UtcNow
                drTarget.Item("EmployeeID") = Session("gs_UserID")
                drTarget.Item("HasLinkedFiles") = 0
                drTarget.Item("ApprovalStatus") = 0
                ' A template invoice with a single line gives a plain invoice (0). Two or more
                ' lines mark every copy as joint (-1), because the row count is already above one
                ' by the second pass.
                drTarget.Item("TransactionJointInv") = IIf(fds_TransactionTable.Tables(0).Rows.Count = 1, 0, -1)

                With fds_TransactionTable.Tables(0).Rows(liRowPointer)
                    drTarget.Item("ProjectID") = .Item("ProjectID").ToString()

                    drTarget.Item("TransactionInvBillAmt") = .Item("TransactionInvBillAmt")

                    Try
                        If .Item("InvRetainerAmtApplied").ToString() <> "" AndAlso drTarget.Item("TransactionInvBillAmt").ToString() <> "" Then
                            ' The retainer amount that was applied to the template is added back
                            ' into the bill, because the copy starts with no retainer applied. For
                            ' example, 800 billed with 200 applied gives 1000.
                            drTarget.Item("TransactionInvBillAmt") = CDec(drTarget.Item("TransactionInvBillAmt")) + CDec(.Item("InvRetainerAmtApplied"))
                        End If
                    Catch ex As Exception

                    End Try

                    drTarget.Item("TransactionManInv") = .Item("TransactionManInv")
                    drTarget.Item("TransactionManInvMiscAmt") = .Item("TransactionManInvMiscAmt")
                    drTarget.Item("TransactionInvDiscount") = .Item("TransactionInvDiscount")
                    drTarget.Item("MainServiceTaxAmt") = .Item("MainServiceTaxAmt")
                    drTarget.Item("MainExpenseTaxAmt") = .Item("MainExpenseTaxAmt")
                    drTarget.Item("Fixedfee") = .Item("Fixedfee")
                    drTarget.Item("ClientID") = .Item("ClientID")
                    drTarget.Item("ServiceAmt") = .Item("ServiceAmt")
                    drTarget.Item("ServiceTaxAmt") = .Item("ServiceTaxAmt")
                    drTarget.Item("ExpAmt") = .Item("ExpAmt")
                    drTarget.Item("ExpTaxAmt") = .Item("ExpTaxAmt")
                    drTarget.Item("IsDraft") = .Item("IsDraft")
                    drTarget.Item("CurrentMultiplier") = .Item("CurrentMultiplier")
                    drTarget.Item("CurrencyDataFormat") = .Item("CurrencyDataFormat")

                    ' Payment, retainage and extra-amount tracking fields are reset to zero, so
                    ' the new invoice starts unpaid.
                    drTarget.Item("UsedWUD") = 0
                    drTarget.Item("RetainageAmount") = 0
                    drTarget.Item("InvRetainerAmtApplied") = 0
                    drTarget.Item("TransactionManInvPaidToday") = 0
                    drTarget.Item("CRA") = 0
                    drTarget.Item("PRA") = 0
                    drTarget.Item("RetainagePayAmt") = 0
                    drTarget.Item("ExtraTaxAmount") = 0
                    drTarget.Item("calcExtraTaxAmtBilledToDate") = 0
                    drTarget.Item("ExtraExpAmount") = 0
                    drTarget.Item("calcExtraExpAmountBilledToDate") = 0
                    drTarget.Item("ExtraExpTaxAmount") = 0
                    drTarget.Item("calcExtraExpTaxAmtBilledToDate") = 0

                    drTarget.Item("ReferenceNum") = gf_GETReferenceNum(pTransactionInvNum)
                    drTarget.Item("RFNumber") = gf_GetRFNumber(pTransactionInvNum)

                    ' When the schedule asks for its own memo, that memo is cleaned and used in
                    ' place of the template's memo.
                    If pUseMemoOnInvoice Then
                        drTarget.Item("TransactionMemo") = gf_CleanString(pInvocieMemo)
                    Else
                        drTarget.Item("TransactionMemo") = .Item("TransactionMemo")
                    End If

                    Dim lsSQLPrj As String = "SELECT MessageOnInvoice, ProjectConType, FixedFee, MSTNoItemTax, MainServiceTax, TermID, CurrencyID, ProjectStatus, ProjectConAmt,IncomeAccountID,ARAccountID ,ClassID "
                    lsSQLPrj += "FROM Project WHERE ProjectID='" & fp_SqlText(.Item("ProjectID").ToString()) & "';"

                    Dim ldt_Project As DataTable = gf_GetDataTable2(fcn_Connection, lsSQLPrj, True)

                    If Not ldt_Project Is Nothing AndAlso ldt_Project.Rows.Count > 0 Then
                        drTarget.Item("MessageOnInvoice") = ldt_Project.Rows(0).Item("MessageOnInvoice").ToString()

                        ' For "Cost + Fixed Fee" projects the fixed fee is capped so that total
                        ' billing never exceeds the project's fixed fee. The sum covers only saved
                        ' invoices, so this new row is not counted yet.
                        If ldt_Project.Rows(0)("ProjectConType").ToString() = "Cost + Fixed Fee" Then
                            lsSQLPrj = "SELECT Sum(TransactionTable.FixedFee) AS SumfixedfeeAmountToDate From TransactionTable "
                            lsSQLPrj += "WHERE TransactionTable.TransactionInvNum <> '0' GROUP BY TransactionTable.ProjectID "
                            lsSQLPrj += "HAVING TransactionTable.ProjectID= '" & fp_SqlText(.Item("ProjectID").ToString()) & "';"

                            Dim sumfixedfeeAmountToDate As String = gf_ExecuteQueryScalar(lsSQLPrj, fcn_Connection)
                            If sumfixedfeeAmountToDate.ToString.Trim() = "" Then sumfixedfeeAmountToDate = "0"

                            Dim totFixedFeeAmount As String = ldt_Project.Rows(0)("FixedFee").ToString()
                            If totFixedFeeAmount.ToString.Trim() = "" Then totFixedFeeAmount = "0"
                            Dim tmpFixedFeeAmount As String = .Item("Fixedfee")

                            If tmpFixedFeeAmount.ToString.Trim() = "" Then tmpFixedFeeAmount = "0"

                            ' Worked example: project fee 10000, billed so far 9000, template fee
                            ' 2000. Since 11000 is more than 10000, the fee becomes the 1000 that
                            ' remains, and ServiceAmt drops by 2000 and rises by 1000.
                            If CDbl(sumfixedfeeAmountToDate) + CDbl(tmpFixedFeeAmount) > CDbl(totFixedFeeAmount) Then
                                Dim tmpFixedFeeAmountRemainder As Double = totFixedFeeAmount - sumfixedfeeAmountToDate
                                Dim drNewServiceAmt As Double = .Item("ServiceAmt") - .Item("FixedFee") + tmpFixedFeeAmountRemainder
                                Dim drNewServiceTaxAmt As Double = 0

                                drTarget.Item("Fixedfee") = tmpFixedFeeAmountRemainder
                                drTarget.Item("ServiceAmt") = drNewServiceAmt

                                ' Item-level service tax is counted in the taxable base unless the
                                ' project's MSTNoItemTax flag is -1.
                                If ldt_Project.Rows(0)("MSTNoItemTax") <> -1 Then drNewServiceTaxAmt = .Item("ServiceTaxAmt")

                                Dim lsApplyDiscountToPreTax As String = gf_GetSettings(fcn_Connection, "GENERAL_APPLYDISCOUNTTOPRETAXAMOUNT", "0", False, "")

                                ' When the setting to discount the pre-tax amount is on, tax is
                                ' charged on the amount after the discount, and a discount at or
                                ' above the amount gives zero tax. For example, 1000 minus a
                                ' discount of 100 at a rate of 8 gives (900*8)/100 = 72.
                                If Not (lsApplyDiscountToPreTax = "" Or lsApplyDiscountToPreTax = "0") Then
                                    If drNewServiceAmt + drNewServiceTaxAmt > .Item("TransactionInvDiscount") Then
                                        drTarget.Item("MainServiceTaxAmt") = ((drNewServiceAmt + drNewServiceTaxAmt - .Item("TransactionInvDiscount")) * ldt_Project.Rows(0)("MainServiceTax")) / 100
                                    Else
                                        drTarget.Item("MainServiceTaxAmt") = 0
                                    End If
                                Else
                                    drTarget.Item("MainServiceTaxAmt") = ((drNewServiceAmt + drNewServiceTaxAmt) * ldt_Project.Rows(0)("MainServiceTax")) / 100
                                End If

                                drTarget.Item("TransactionInvBillAmt") = (-1) * (.Item("ServiceAmt") + .Item("MainServiceTaxAmt"))
                                ' The capped bill is the reduced service amount plus the
                                ' recomputed main service tax.
                                drTarget.Item("TransactionInvBillAmt") = drNewServiceAmt + drTarget.Item("MainServiceTaxAmt")
                            End If
                        End If

                        If ldt_Project.Rows(0).Item("TermID").ToString.Trim() <> "" Then
                            ' The term is copied only when the project has one set. It is stored
                            ' as a Guid parsed from its text form.
                            drTarget.Item("TermID") = New Guid(ldt_Project.Rows(0)("TermID").ToString())
                        End If

                        If ldt_Project.Rows(0).Item("CurrencyID").ToString.Trim() <> "" Then
                            Dim lgCurrencyID As Guid = New Guid(ldt_Project.Rows(0)("CurrencyID").ToString())
                            Dim lcCur As Guid = lgCurrencyID

                            Dim lcCurMultiplier As Single
                            Dim lsDataFormat As String

                            ' gp_subGetCurMF fills the multiplier and format through its ByRef
                            ' arguments. They replace the values copied from the template, so the
                            ' invoice follows the project's current currency.
                            gp_subGetCurMF(lcCur.ToString, lcCurMultiplier, lsDataFormat)

                            drTarget.Item("CurrentMultiplier") = lcCurMultiplier
                            drTarget.Item("CurrencyDataFormat") = lsDataFormat
                        End If

                        ' A project with no income account falls back to the default income
                        ' account. The AR account below follows the same rule.
                        If String.IsNullOrEmpty(Convert.ToString(ldt_Project.Rows(0)("IncomeAccountID"))) Then
                            drTarget.Item("IncomeAccountID") = ccDefaultIncomeAccount
                        ElseIf Not String.IsNullOrEmpty(Convert.ToString(ldt_Project.Rows(0)("IncomeAccountID"))) Then
                            drTarget.Item("IncomeAccountID") = ldt_Project.Rows(0)("IncomeAccountID")
                        End If


                        If String.IsNullOrEmpty(Convert.ToString(ldt_Project.Rows(0)("ARAccountID"))) Then
                            drTarget.Item("ARAccountID") = ccARAccount
                        ElseIf Not String.IsNullOrEmpty(Convert.ToString(ldt_Project.Rows(0)("ARAccountID"))) Then
                            drTarget.Item("ARAccountID") = ldt_Project.Rows(0)("ARAccountID")
                        End If

                        If Not String.IsNullOrEmpty(Convert.ToString(ldt_Project.Rows(0)("ClassID"))) Then
                            drTarget.Item("ClassID") = ldt_Project.Rows(0)("ClassID")
                        End If

                        If Not String.IsNullOrEmpty(Convert.ToString(ldt_Project.Rows(0)("ProjectConAmt"))) Then
                            drTarget.Item("ProjectConAmt") = ldt_Project.Rows(0)("ProjectConAmt")
                        End If

                    End If

                    fds_TransactionTable.Tables("TransactionTable").Rows.Add(drTarget)
                    ' This writes the new row through the builder's INSERT. After that the row
                    ' stands as unchanged, so later edits to it count as updates.
                    fda_TransactionTable.Update(fds_TransactionTable.Tables("TransactionTable"))

                    ' When the auto-complete setting is "1", a project whose total service plus
                    ' service tax now reaches its contract amount is marked Completed. The sums
                    ' already include the invoice just inserted.
                    If gf_GetSettings(fcn_Connection, "FRMBILLREV_AUTO_COMPLETED", "0", False, "") = "1" Then
                        lsSQL = "SELECT SUM(TransactionTable.ServiceAmt), SUM(TransactionTable.ServiceTaxAmt) FROM TransactionTable WHERE ProjectID ='" & fp_SqlText(.Item("ProjectID").ToString()) & "';"
                        Dim ldt_Trans As DataTable = gf_GetDataTable2(fcn_Connection, lsSQL, True)
                        Dim ldblServiceAmount As String = ""
                        Dim ldblServiceTaxAmt As String = ""
                        Dim ls_projectBillAmount As String = ""
                        If Not ldt_Trans Is Nothing AndAlso ldt_Trans.Rows.Count > 0 Then
                            ldblServiceAmount = ldt_Trans.Rows(0).Item(0).ToString.Trim()
                            ldblServiceTaxAmt = ldt_Trans.Rows(0).Item(1).ToString.Trim()
                        End If

                        ldt_Trans.Dispose()

                        ' A project that is already Completed leaves its contract amount at "0",
                        ' so the check that follows skips it.
                        If Not ldt_Project Is Nothing AndAlso ldt_Project.Rows.Count > 0 AndAlso ldt_Project.Rows(0)("ProjectStatus").ToString <> "Completed" Then
                            ls_projectBillAmount = ldt_Project.Rows(0)("ProjectConAmt")
                        End If
                        If ls_projectBillAmount.ToString.Trim() = "" Then ls_projectBillAmount = "0"
                        If ldblServiceAmount = "" Then ldblServiceAmount = "0"
                        If ldblServiceTaxAmt = "" Then ldblServiceTaxAmt = "0"

                        If CDbl(ls_projectBillAmount) > 0 AndAlso CDbl(ldblServiceAmount) + CDbl(ldblServiceTaxAmt) >= CDbl(ls_projectBillAmount) Then
                            Dim lsMessage As String = "One or More of your projects has been billed 100%." & vbLf
                            lsMessage += "Would you like to change the Status of those Project to 'Completed'?"

                            gf_ExecuteQuery(fcn_Connection, "UPDATE Project SET ProjectStatus ='Completed' WHERE ProjectID ='" & fp_SqlText(.Item("ProjectID").ToString()) & "';")

                            WriteToEventLogFile(Session("gs_UserID").ToString(), "Memorized Invoices", "Modify", .Item("ProjectID").ToString())
                        End If
                    End If

                    ' The running to-date figures for the new invoice are computed from all other
                    ' invoices of the project and written onto the row inside this DataSet.
                    fp_CalcInvTotals(drTarget.Item("TransactionID"), .Item("ProjectID"), fds_TransactionTable.Tables(0), 0)

                    ' Manual invoices bring their detail lines along. Each detail line of the
                    ' template is copied under the new transaction ID with a fresh detail ID.
                    If .Item("TransactionManInv") <> 0 Then
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            lsSQL = "SELECT * FROM ManInvDetail WHERE TransactionID = '{" & .Item("TransactionID").ToString() & "}' ;"
                        Else
                            lsSQL = "SELECT * FROM ManInvDetail WHERE TransactionID = {guid {" & .Item("TransactionID").ToString() & "}} ;"
                        End If

                        Dim fda_Manuals As OleDbDataAdapter
                        Dim fds_Manuals As DataSet
                        Dim cbManuals As OleDbCommandBuilder

                        fda_Manuals = New OleDbDataAdapter(lsSQL, fcn_Connection)
                        fds_Manuals = New DataSet()

                        cbManuals = New OleDbCommandBuilder(fda_Manuals)
                        Dim drManDetails As DataRow

                        fda_Manuals.Fill(fds_Manuals, "ManInvDetail")
                        Dim liManRowPointer As Integer

                        ' The row count is taken once when the loop starts, so only the template's
                        ' own detail lines are copied, never the copies added here.
                        For liManRowPointer = 0 To fds_Manuals.Tables(0).Rows.Count - 1
                            With fds_Manuals
                                drManDetails = .Tables("ManInvDetail").NewRow()

                                drManDetails.Item("ManInvDetailID") = Guid.NewGuid()
                                drManDetails.Item("TransactionID") = drTarget.Item("TransactionID")
                                drManDetails.Item("LastUpdated") = DateTime.UtcNow
                                drManDetails.Item("ManInvDetailDesc") = fds_Manuals.Tables("ManInvDetail").Rows(liManRowPointer)("ManInvDetailDesc")
                                drManDetails.Item("ManInvDetailAmt") = fds_Manuals.Tables("ManInvDetail").Rows(liManRowPointer)("ManInvDetailAmt")
                                drManDetails.Item("ManInvDetailTaxPerc") = fds_Manuals.Tables("ManInvDetail").Rows(liManRowPointer)("ManInvDetailTaxPerc")
                                drManDetails.Item("ManInvDetailTaxAmt") = fds_Manuals.Tables("ManInvDetail").Rows(liManRowPointer)("ManInvDetailTaxAmt")
                                drManDetails.Item("ManInvDetailTot") = fds_Manuals.Tables("ManInvDetail").Rows(liManRowPointer)("ManInvDetailTot")
                                drManDetails.Item("ExpFlag") = fds_Manuals.Tables("ManInvDetail").Rows(liManRowPointer)("ExpFlag")
                                drManDetails.Item("ManInvLineNum") = fds_Manuals.Tables("ManInvDetail").Rows(liManRowPointer)("ManInvLineNum")
                                drManDetails.Item("PercentComplete") = fds_Manuals.Tables("ManInvDetail").Rows(liManRowPointer)("PercentComplete")
                                drManDetails.Item("ManInvItemID") = fds_Manuals.Tables("ManInvDetail").Rows(liManRowPointer)("ManInvItemID")
                                drManDetails.Item("ManInvItemType") = fds_Manuals.Tables("ManInvDetail").Rows(liManRowPointer)("ManInvItemType")
                                drManDetails.Item("ItemUnits") = fds_Manuals.Tables("ManInvDetail").Rows(liManRowPointer)("ItemUnits")
                                drManDetails.Item("ItemRate") = fds_Manuals.Tables("ManInvDetail").Rows(liManRowPointer)("ItemRate")

                                fds_Manuals.Tables("ManInvDetail").Rows.Add(drManDetails)
                            End With
                        Next
                        fda_Manuals.Update(fds_Manuals.Tables("ManInvDetail"))

                        ' The time entries are pro-rated against the invoice amount without
                        ' expenses and expense tax, so only the service part is spread over the
                        ' hours.
                        If pAssociateTE Then fp_TEProcessedForB(.Item("ProjectID"), drTarget.Item("TransactionID"), drTarget.Item("TransactionInvBillAmt") - (drTarget.Item("ExpAmt") + drTarget.Item("ExptaxAmt")))
                        If pAssociateEL Then fp_ExpProcessedForB(.Item("ProjectID"), drTarget.Item("TransactionID"))

                    End If

                    ' With several template lines the returned amount is that of the last line
                    ' copied, not a total.
                    ldecTransactionInvBillAmt = drTarget.Item("TransactionInvBillAmt")

                End With

                ' Each new transaction is entered into receivables one at a time, inside the loop.
                gp_InsertInvoicesIntoAR(drTarget.Item("TransactionID").ToString, False, Nothing)

            Next liRowPointer

            WriteToEventLogFile(Session("gs_UserID").ToString(), "Memorized Invoices", "Bill", pTransactionInvNum & ": Manual Invoice")

        Catch ex As Exception

        End Try

        Return ldecTransactionInvBillAmt
    End Function

    ''' <summary>
    ''' Fills the to-date totals of one new invoice. It walks all other invoices and payment rows of
    ''' the project, adds up billed, paid, credited, written-off and retainage amounts, finds the
    ''' last invoice and last payment, and stores the results in the matching row of pDtTrans2. That
    ''' row is then saved through the shared adapter.
    ''' </summary>
    Private Sub fp_CalcInvTotals(ByRef guidTransaction As Guid, ByRef project As String, ByRef pDtTrans2 As DataTable, ByVal pPaidToday As Decimal)
        Dim da As OleDbDataAdapter
        Dim drpmts() As DataRow
        Dim dbyTransactionPayID As Guid
        Dim datePayDate As String
        Dim dayFLSD As String
        Dim drInv() As DataRow
        Dim liCount As Integer

        Dim lcAmtBilledToDate As Double
        Dim lcAmtPaidToDate As Double
        Dim lcAmtCreditedToDate As Double
        Dim lcAmtWriteOffToDate As Double
        Dim lcAmtOwedToDate As Double

        Dim lcHoursWorked As Double
        Dim lcHoursBillable As Double
        Dim lcLastBillAmt As Double
        Dim lcLastBillPayAmt As Double
        Dim RetainageAmtToDate As Double
        Dim RetainagePaidAmtToDate As Double

        Dim ldTransDateT As String
        Dim lcTmpInvoiceDate As String
        Dim lcRetainerAmtApplied As Double
        Dim lcServiceAmt As Double
        Dim lcExpAmt As Double
        Dim lcServiceTaxAmt As Double
        Dim lcMSTBilledToDate As Double
        Dim lcMETBilledToDate As Double
        Dim lcExpTaxAmt As Double

        Dim dpayMethodT As String
        Dim datePayDateT As String
        Dim liHours As Long
        Dim ldsToGeneric As DataSet = New DataSet()
        Dim cm As OleDbCommand = New OleDbCommand
        Dim lsSQL As String = ""

        Try
            lcAmtBilledToDate = 0
            lcAmtPaidToDate = 0
            lcAmtCreditedToDate = 0
            lcAmtWriteOffToDate = 0
            lcAmtOwedToDate = 0
            RetainageAmtToDate = 0
            lcServiceAmt = 0
            lcServiceTaxAmt = 0
            lcMSTBilledToDate = 0
            lcMETBilledToDate = 0
            lcExpTaxAmt = 0
            lcHoursBillable = 0
            lcHoursWorked = 0
            lcLastBillAmt = 0
            lcRetainerAmtApplied = 0
            lcLastBillPayAmt = 0
            ldTransDateT = 0
            lcExpAmt = 0
            lcTmpInvoiceDate = 0
            RetainagePaidAmtToDate = 0

            ' The global connection is refreshed before any queries run. The queries that follow
            ' go through both fcn_Connection and Session("cnGlobal").
            gp_cnGlobal(True)


            With cm
                .CommandType = CommandType.Text
                .Connection = fcn_Connection
                ' A command timeout stored in the session takes precedence over the default for
                ' the query run through cm.
                If System.Web.HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then cm.CommandTimeout = CInt(System.Web.HttpContext.Current.Session("BQCommandTimeOut"))
            End With

            'CALCULATE INVOICE TOTALS
            liHours = -1
            ' Payment method "5" is the starting value and the fallback when a payment has no
            ' method. It is counted as money paid.
            dpayMethodT = "5"
            lcTmpInvoiceDate = 0

            ' 1/1/1900 is the floor for both the last-invoice date and the last-payment date, so
            ' any real date replaces it.
            dayFLSD = "1/1/1900"
            datePayDateT = "1/1/1900"

            'get all payments
            ldTransDateT = ""


            ' Every payment is loaded once, so that each transaction's PayID can be matched to its
            ' method and date in memory.
            lsSQL = "SELECT PayID, PayMethod, PayDate FROM Payment;"

            da = New OleDbDataAdapter(lsSQL, fcn_Connection)
            da.Fill(ldsToGeneric, "Payment")

            ' new lines added to get other then currentinvoice and manual invoice from project.
            lsSQL = "SELECT * FROM TransactionTable"
            lsSQL += " WHERE ProjectID = '" & fp_SqlText(project) & "' And "
            ' The new invoice itself and rows with invoice number '0' are left out, so the totals
            ' reflect only the project's other billing.
            lsSQL += "(TransactionID <> '{" & guidTransaction.ToString & "}') And TransactionInvNum <> '0';"

            cm.CommandText = lsSQL

            da.SelectCommand = cm

            da.Fill(ldsToGeneric, "Trans")

            With ldsToGeneric.Tables("Trans")
                For liCount = 0 To ldsToGeneric.Tables("Trans").Rows.Count - 1
                    Dim lsPayID As String = ""

                    'create payment id for current line
                    lsPayID = If(IsDBNull(.Rows(liCount)("PayID")), "", CType(.Rows(liCount)("PayID"), Guid).ToString())

                    ' A row without a PayID, or with PayID "0", is an invoice line and adds to the
                    ' billed totals. Any other row is a payment application and adds to the paid,
                    ' credited or written-off totals.
                    Select Case lsPayID
                        Case "", "0"
                            'if no payment id
                            Dim lsCurrentServiceAmount As String = ""

                            ' Add service,expense and tax amount billed for current row
                            lsCurrentServiceAmount = .Rows(liCount)("TransactionInvBillAmt") & ""

                            ' A null amount becomes an empty string through the & "" concatenation
                            ' and then counts as 0. Every amount below follows the same pattern.
                            If lsCurrentServiceAmount = "" Then lsCurrentServiceAmount = "0"
                            lcAmtBilledToDate = CType(lcAmtBilledToDate, Double) + CType(lsCurrentServiceAmount, Double)

                            lsCurrentServiceAmount = .Rows(liCount)("ServiceAmt") & ""
                            If lsCurrentServiceAmount = "" Then lsCurrentServiceAmount = "0"
                            lcServiceAmt = CType(lcServiceAmt, Double) + CType(lsCurrentServiceAmount, Double)

                            lsCurrentServiceAmount = .Rows(liCount)("ExpAmt") & ""
                            If lsCurrentServiceAmount = "" Then lsCurrentServiceAmount = "0"
                            lcExpAmt = CType(lcExpAmt, Double) + CType(lsCurrentServiceAmount, Double)

                            lsCurrentServiceAmount = .Rows(liCount)("ServiceTaxAmt") & ""
                            If lsCurrentServiceAmount = "" Then lsCurrentServiceAmount = "0"
                            lcServiceTaxAmt = CType(lcServiceTaxAmt, Double) + CType(lsCurrentServiceAmount, Double)

                            lsCurrentServiceAmount = .Rows(liCount)("MainServiceTaxAmt") & ""
                            If lsCurrentServiceAmount = "" Then lsCurrentServiceAmount = "0"
                            lcMSTBilledToDate = CType(lcMSTBilledToDate, Double) + CType(lsCurrentServiceAmount, Double)

                            lsCurrentServiceAmount = .Rows(liCount)("MainExpenseTaxAmt") & ""
                            If lsCurrentServiceAmount = "" Then lsCurrentServiceAmount = "0"
                            lcMETBilledToDate = CType(lcMETBilledToDate, Double) + CType(lsCurrentServiceAmount, Double)

                            lsCurrentServiceAmount = .Rows(liCount)("ExpTaxAmt") & ""
                            If lsCurrentServiceAmount = "" Then lsCurrentServiceAmount = "0"
                            lcExpTaxAmt = CType(lcExpTaxAmt, Double) + CType(lsCurrentServiceAmount, Double)

                            ' The latest invoice wins by invoice date. On the same date the higher
                            ' invoice number, compared without regard to case, wins.
                            ' lcTmpInvoiceDate holds that invoice number, and it starts as "0".
                            If CType(dayFLSD, Date) < ldsToGeneric.Tables("Trans").Rows(liCount)("InvoiceDate") Or (dayFLSD = CStr(ldsToGeneric.Tables("Trans").Rows(liCount)("InvoiceDate")) And UCase(lcTmpInvoiceDate) <= UCase(ldsToGeneric.Tables("Trans").Rows(liCount)("TransactionInvNum"))) Then
                                lcTmpInvoiceDate = .Rows(liCount)("TransactionInvNum")
                                dayFLSD = .Rows(liCount)("InvoiceDate")

                                lsCurrentServiceAmount = CType(.Rows(liCount)("TransactionInvBillAmt"), String) & ""

                                If lsCurrentServiceAmount = "" Then lsCurrentServiceAmount = "0"
                                lcLastBillAmt = CType(lsCurrentServiceAmount, Double)
                                ldTransDateT = dayFLSD
                            End If

                            lsCurrentServiceAmount = .Rows(liCount)("RetainageAmount") & ""
                            If lsCurrentServiceAmount = "" Then lsCurrentServiceAmount = "0"
                            RetainageAmtToDate = RetainageAmtToDate + CType(lsCurrentServiceAmount, Double)
                        Case Else
                            'no ckeck or check
                            Dim lsPayAmtApplied As String = ""
                            'RetainerAmtApplied
                            lsPayAmtApplied = .Rows(liCount)("InvRetainerAmtApplied") & ""

                            If lsPayAmtApplied = "" Then lsPayAmtApplied = "0"
                            lcRetainerAmtApplied = lcRetainerAmtApplied + CType(lsPayAmtApplied, Double)

                            ' The method and date are looked up again only when the PayID changes
                            ' from the row before. Consecutive rows for the same payment reuse the
                            ' last result.
                            If dbyTransactionPayID.Equals(.Rows(liCount)("PayID")) = False Then
                                dbyTransactionPayID = CType(.Rows(liCount)("PayID"), Guid)
                                drpmts = ldsToGeneric.Tables("Payment").Select("PayID = '" & dbyTransactionPayID.ToString & "'")
                                If drpmts.Length > 0 Then
                                    'find the oldest pay id

                                    dpayMethodT = drpmts(0)("PayMethod") & ""
                                    If dpayMethodT = "" Then dpayMethodT = "5"
                                    datePayDate = drpmts(0)("PayDate")
                                End If
                            End If

                            ' The latest payment date decides which applied amount is reported as
                            ' the last payment.
                            If CType(datePayDateT, Date) <= datePayDate Then
                                datePayDateT = datePayDate
                                dbyTransactionPayID = CType(.Rows(liCount)("PayID"), Guid)
                                lcLastBillPayAmt = .Rows(liCount)("TransactionPayAmtApplied")
                            End If

                            lsPayAmtApplied = .Rows(liCount)("TransactionPayAmtApplied") & ""
                            If lsPayAmtApplied = "" Then lsPayAmtApplied = "0"

                            ' Methods 1, 2, 5, 7, 8, 9, A and 6 count as paid, 3 counts as credit
                            ' and 4 as write-off. Any other code adds to none of the three.
                            Select Case dpayMethodT
                                Case "1", "2", "5", "7", "8", "9", "A" 'regular checks
                                    lcAmtPaidToDate = CType(lcAmtPaidToDate, Double) + CType(lsPayAmtApplied, Double)
                                Case "3" 'credit
                                    lcAmtCreditedToDate = lcAmtCreditedToDate + CType(lsPayAmtApplied, Double)
                                Case "4" 'write off
                                    lcAmtWriteOffToDate = lcAmtWriteOffToDate + CType(lsPayAmtApplied, Double)
                                Case "6" 'retainer
                                    lcAmtPaidToDate = CType(lcAmtPaidToDate, Double) + CType(lsPayAmtApplied, Double)
                            End Select

                            lsPayAmtApplied = .Rows(liCount)("RetainagePayAmt") & ""
                            If lsPayAmtApplied = "" Then lsPayAmtApplied = "0"

                            RetainagePaidAmtToDate = RetainagePaidAmtToDate + CType(lsPayAmtApplied, Double)
                    End Select

                Next
            End With

            ' Worked example: billed 5000, paid 3000, credited 200, written off 100 gives 1700
            ' owed. pPaidToday is taken off the paid total before the subtraction.
            lcAmtPaidToDate = lcAmtPaidToDate - CType(pPaidToday, Double)
            lcAmtOwedToDate = lcAmtBilledToDate - (lcAmtPaidToDate + lcAmtCreditedToDate + lcAmtWriteOffToDate)

            '*************Calculate Hours and Time Totals*****************
            lsSQL = "SELECT Sum(TimeEntry.TEHours) AS SumOfTEHours "
            lsSQL = lsSQL + "From Timeentry "
            lsSQL = lsSQL + "WHERE (((TimeEntry.TransactionID)= '" & guidTransaction.ToString & "') AND "
            lsSQL = lsSQL + "((TimeEntry.TEBillStatus)='P'));"

            ' Only time entries already tied to this transaction with status 'P' are counted.
            ' fp_TEProcessedForB sets them that way, but it runs after this method.
            liHours = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"), "Double")
            lcHoursWorked = 0.0

            If liHours Then
                lcHoursWorked = liHours
            Else
                lcHoursWorked = 0.0
            End If

            'calc Time billable to date
            lsSQL = "SELECT Sum(TEHours*TEBillRate) AS AmtBillabletoDate "
            lsSQL = lsSQL + "From TimeEntry "
            lsSQL = lsSQL + "WHERE (((TimeEntry.TransactionID)= '" & guidTransaction.ToString & "') AND "
            lsSQL = lsSQL + "((TimeEntry.TEBillStatus)='P'));"

            cm.CommandText = lsSQL
            liHours = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"), "Double")

            If liHours Then
                lcHoursBillable = liHours
            Else
                lcHoursBillable = 0.0
            End If

            'calc Expense billable to date
            lsSQL = "SELECT Sum(ELChgAmt) AS AmtBillabletoDate "
            lsSQL += "From ExpenseLog "
            lsSQL += "WHERE (((ExpenseLog.TransactionID)= '" & guidTransaction.ToString & "') AND "
            lsSQL += "((ExpenseLog.ElBilled)='P'));"

            If liHours <> 0 Then
                lcHoursBillable = lcHoursBillable + liHours
            End If

            'update invoices
            drInv = pDtTrans2.Select("TransactionID = '" & guidTransaction.ToString & "'")

            If drInv.Length > 0 Then
                drInv(0).BeginEdit()
                drInv(0)("calcAmtBilledtoDate") = lcAmtBilledToDate
                drInv(0)("calcAmtPaidtoDate") = lcAmtPaidToDate
                drInv(0)("calcAmtCreditedtoDate") = lcAmtCreditedToDate
                drInv(0)("calcAmtWriteOfftoDate") = lcAmtWriteOffToDate
                drInv(0)("calcAmtOwedToDate") = lcAmtOwedToDate
                drInv(0)("calcHoursWorked") = lcHoursWorked
                drInv(0)("calcLastBillAmt") = lcLastBillAmt
                drInv(0)("calcLastBillPayAmt") = lcLastBillPayAmt
                ' The last bill date is written only when some earlier invoice was found. An empty
                ' string cannot be converted to a date.
                If ldTransDateT <> "" Then
                    drInv(0)("calcLastBillDate") = CType(ldTransDateT, Date)
                End If

                drInv(0)("calcTotRetAmtApplied") = lcRetainerAmtApplied

                drInv(0)("calcLastBillInvNum") = lcTmpInvoiceDate
                drInv(0)("calcServiceAmtBilledtoDate") = lcServiceAmt
                drInv(0)("calcExpAmtBilledtoDate") = lcExpAmt
                drInv(0)("calcServiceTaxAmtBilledtoDate") = lcServiceTaxAmt
                drInv(0)("calcMSTBilledToDate") = lcMSTBilledToDate
                drInv(0)("calcMETBilledToDate") = lcMETBilledToDate
                drInv(0)("calcExpTaxAmtBilledToDate") = lcExpTaxAmt
                drInv(0)("CalcRetainageAmtToDate") = RetainageAmtToDate
                drInv(0)("CalcRetainagePayAmtToDate") = RetainagePaidAmtToDate
                drInv(0).EndEdit()

                ' The adapter and DataSet are the shared fields that fp_AddNewInvoice filled, so
                ' this write-back depends on being called from there.
                If fds_TransactionTable.HasChanges() Then
                    fda_TransactionTable.Update(fds_TransactionTable, "TransactionTable")
                End If
            End If

        Catch ex As Exception

        Finally
            drpmts = Nothing
            drInv = Nothing
            ldsToGeneric.Dispose()
            da.Dispose()
        End Try
    End Sub

    ' 11/22/2011
    'SAR # 1514
    Private Sub fp_TEProcessedForB(ByVal ls_ProjectID As String, ByVal lg_TransactionID As Guid, ByVal ls_currentServiceAmount As String)
        ' Any error jumps to L0, which disposes cm and then leaves the method without rethrowing.
        On Error GoTo L0
        Dim ldt_TE As DataTable
        Dim lsproratio As String
        Dim lsSql As String
        Dim lsTeAmount As String
        Dim lsTeServtax As String
        Dim lsNumberFormat As String
        Dim leCommand As OleDbCommand
        Dim ldaTemp As OleDbDataAdapter
        Dim lcbTemp As OleDbCommandBuilder
        Dim dblswud As Double
        Dim lsExpression As String = ""
        Dim cm As OleDbCommand = New OleDbCommand
        Dim liLineNumberORG As Integer

        'change status to 'P'
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lsSql = "UPDATE TimeEntry SET TEBillStatus = 'P', TransactionID ='{" & lg_TransactionID.ToString & "}' "
        Else
            lsSql = "UPDATE TimeEntry SET TEBillStatus = 'P', TransactionID ={guid {" & lg_TransactionID.ToString & "}} "
        End If

        ' Ties every unbilled posted time entry of the project to this transaction and marks it
        ' 'P'. Unbilled means status N or empty, with no BRID set.
        lsSql += " WHERE ((TEBillStatus='N' OR TEBillStatus='') AND  BRID IS NULL AND  ProjectID= '" & fp_SqlText(ls_ProjectID) & "') AND TEPosted=-1;"

        gf_ExecuteQueryScalar(lsSql, fcn_Connection)

        ' check provious transactions of this project is having WUD <> 100% or not

        'Calculate the sum of TE Amount
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ' The amount is the sum over billable entries of WUD × hours × rate. On the SQL
            ' provider each term is rounded to the global number of decimals. The other provider
            ' formats each term with the session number format, after turning its commas into
            ' dots.
            lsSql = "SELECT SUM(ROUND(CAST((TimeEntry.WUD)*TEHours*TEBillRate AS DECIMAL(14,4))," & gs_DecimalPlaces & ")) FROM TimeEntry "
            lsSql += "WHERE TransactionID ='{" & lg_TransactionID.ToString & "}' AND TEBill<>0;"
        Else
            lsNumberFormat = Session("NumberFormat") : lsNumberFormat = lsNumberFormat.Replace(",", ".")
            lsSql = "SELECT SUM(FORMAT((TimeEntry.WUD)*TEHours*TEBillRate,'" & lsNumberFormat & "')) FROM TimeEntry "
            lsSql += "WHERE TransactionID ={guid {" & lg_TransactionID.ToString & "}} AND TEBill<>0;"
        End If
        lsTeAmount = gf_ExecuteQueryScalar(lsSql, fcn_Connection)

        'Calculate the sum of TE Tax Amount
        lsSql = "SELECT SUM(ROUND((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
        lsSql += "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)),"
        lsSql += "" & gs_DecimalPlaces & ")) AS ServiceTaxAmt FROM TimeEntry "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lsSql += "WHERE TransactionID ='{" & lg_TransactionID.ToString & "}' AND TEBill<>0;"
        Else
            lsSql += "WHERE TransactionID ={guid {" & lg_TransactionID.ToString & "}} " & " AND TEBill<>0;"
        End If
        ' Tax for each entry is its amount multiplied by the sum of its three tax percentages
        ' divided by 100, rounded to the global number of decimals.
        lsTeServtax = gf_ExecuteQueryScalar(lsSql, fcn_Connection)

        ' An empty sum means no billable time was attached, so nothing is pro-rated.
        If lsTeAmount = "" Then Exit Sub

        'Devide the current billed amount by the ( 1 + sum of TE Amount unbilled + sum of TE Amount )
        If lsTeAmount < 0.01 Then
            ' Below 0.01 the tax factor is fixed at 1, which avoids dividing by a zero amount.
            dblswud = 1.0
        Else
            dblswud = (CDbl(lsTeAmount) + CDbl(lsTeServtax)) / CDbl(lsTeAmount)
        End If

        ' Dividing by (amount + tax) / amount removes tax from the invoice figure. For example,
        ' time worth 1000 with tax of 80 gives a factor of 1.08, and 1080 becomes 1000.
        ls_currentServiceAmount = ls_currentServiceAmount / dblswud

        'Calculate pro ratio if TE wud is less then 100%
        If Decimal.Parse(lsTeAmount, System.Globalization.NumberStyles.Currency) > 0 Then
            ' The ratio of the invoice's service amount to the time value scales each entry's WUD.
            ' For example, 900 against 1000 gives 0.9, which turns a WUD of 1 into 0.9.
            lsproratio = CDbl(Decimal.Parse(ls_currentServiceAmount, System.Globalization.NumberStyles.Currency) / Decimal.Parse(lsTeAmount, System.Globalization.NumberStyles.Currency)).ToString()
        Else
            lsproratio = "1"
        End If

        ldt_TE = New DataTable()
        'Populate datatble for time entry
        lsSql = "SELECT TEID, LineNumber, WUD FROM TimeEntry "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lsSql += "WHERE TransactionID ='{" & lg_TransactionID.ToString & "}' AND TEBill<>0 "
        Else
            lsSql += "WHERE TransactionID ={guid {" & lg_TransactionID.ToString & "}} " & " AND TEBill<>0 "
        End If
        ' Entries are numbered in CreatedOn order, so the new line numbers follow the order in
        ' which the entries were made.
        lsSql += " ORDER BY CreatedOn;"
        leCommand = New OleDbCommand(lsSql, fcn_Connection)
        ldaTemp = New OleDbDataAdapter(leCommand)
        lcbTemp = New OleDbCommandBuilder(ldaTemp)
        ldaTemp.Fill(ldt_TE)

        'Update time entry that is added to the transaction
        If Not ldt_TE Is Nothing Then
            For liCount As Integer = 0 To ldt_TE.Rows.Count - 1
                ldt_TE.Rows(liCount).BeginEdit()

                ' The stored line number is kept before renumbering, because the database still
                ' holds it until the Update further down runs.
                liLineNumberORG = CType(ldt_TE.Rows(liCount)("LineNumber"), Integer)

                ldt_TE.Rows(liCount)("LineNumber") = liCount + 1
                ldt_TE.Rows(liCount)("WUD") = CDbl(lsproratio) * CDbl(ldt_TE.Rows(liCount)("WUD"))

                ' The hour totals are written straight to the database, keyed on the entry's ID
                ' and old line number. The edits to this row are saved only at the Update call
                ' below.
                ld_CalcTeApproveTotals(fcn_Connection, ldt_TE.Rows(liCount)("TEID"), Session("gs_ApprovingFeatureEnable_Time"), liLineNumberORG, True)

                ldt_TE.Rows(liCount).EndEdit()
            Next
        End If
        ' The command builder writes the new line numbers and WUD values. This requires the SELECT
        ' to have returned the table's key column, TEID.
        ldaTemp.Update(ldt_TE)

        ldaTemp.Dispose() : leCommand.Dispose()

        ldt_TE.Dispose()
        Exit Sub

L0:
        cm.Dispose()
        Resume L1
L1:
999:
    End Sub

    ' The totals of a time entry that billing has just taken into a transaction: Calc_Total_AHours
    ' holds its hours, Calc_Total_BHours its billed hours (its hours when it is billable and billed,
    ' else none). With time approval on (pbApprovingOn), only an approved entry (ApprovalStatus 2)
    ' carries totals. The entry is found by its ID at the line it held before billing numbered it
    ' (piLineNumberORG): the caller writes the new line number afterwards.
    Private Sub ld_CalcTeApproveTotals(ByVal pcnConnection As OleDbConnection, ByVal pTEID As Object, ByVal pbApprovingOn As Object,
                                       ByVal piLineNumberORG As Integer, ByVal pbBilled As Boolean)
        Dim ldtTE As New DataTable
        ' OleDb parameters are matched by position. The two AddWithValue calls must stay in the
        ' same order as the ? marks, and the same applies to the UPDATE below.
        Dim lcmCommand As New OleDbCommand("SELECT TEHours, TEBill, ApprovalStatus FROM TimeEntry WHERE TEID = ? AND LineNumber = ?;", pcnConnection)
        lcmCommand.Parameters.AddWithValue("?", pTEID)
        lcmCommand.Parameters.AddWithValue("?", piLineNumberORG)
        Dim ldaTE As New OleDbDataAdapter(lcmCommand)
        ldaTE.Fill(ldtTE)
        ldaTE.Dispose() : lcmCommand.Dispose()
        ' An entry that no longer sits at its old line number is left unchanged.
        If ldtTE.Rows.Count = 0 Then Exit Sub

        ' Val of an empty string is 0, so a null hours value counts as zero hours.
        Dim ldAHours As Double = Val(ldtTE.Rows(0)("TEHours") & "")
        Dim ldBHours As Double = 0
        ' A Null or Nothing approval flag counts as off. With approval on, an entry whose status
        ' is not 2 carries zero hours and zero billed hours.
        If CBool(IIf(IsDBNull(pbApprovingOn) OrElse pbApprovingOn Is Nothing, False, pbApprovingOn)) AndAlso Val(ldtTE.Rows(0)("ApprovalStatus") & "") <> 2 Then
            ldAHours = 0
        ElseIf pbBilled AndAlso Not IsDBNull(ldtTE.Rows(0)("TEBill")) AndAlso CBool(ldtTE.Rows(0)("TEBill")) Then
            ldBHours = ldAHours
        End If

        lcmCommand = New OleDbCommand("UPDATE TimeEntry SET Calc_Total_AHours = ?, Calc_Total_BHours = ? WHERE TEID = ? AND LineNumber = ?;", pcnConnection)
        lcmCommand.Parameters.AddWithValue("?", ldAHours)
        lcmCommand.Parameters.AddWithValue("?", ldBHours)
        lcmCommand.Parameters.AddWithValue("?", pTEID)
        lcmCommand.Parameters.AddWithValue("?", piLineNumberORG)
        lcmCommand.ExecuteNonQuery()
        lcmCommand.Dispose()
        ldtTE.Dispose()
    End Sub

    ' 11/22/2011
    'SAR # 1514
    Private Sub fp_ExpProcessedForB(ByVal ls_ProjectID As String, ByVal lg_TransactionID As Guid)
        ' Ties the project's unbilled posted expenses to this transaction and then renumbers their
        ' lines in the order they were created. Any error is swallowed, leaving whatever step had
        ' completed.
        Dim ldt_Exp As DataTable
        Dim lsSql As String
        Dim leCommand As OleDbCommand
        Dim ldaTemp As OleDbDataAdapter
        Dim lcbTemp As OleDbCommandBuilder
        Dim cm As OleDbCommand = New OleDbCommand

        Try
            'change status to 'P'
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSql = "UPDATE ExpenseLog SET ELBilled = 'P', TransactionID ='{" & lg_TransactionID.ToString & "}'"
            Else
                lsSql = "UPDATE ExpenseLog SET ELBilled = 'P', TransactionID ={guid {" & lg_TransactionID.ToString & "}}"
            End If

            ' Unbilled means ELBilled is N, empty or null, with no BRID set. Posted means ELPosted
            ' is -1 or 1.
            lsSql += " WHERE ((ELBilled='N' OR ELBilled='' OR ELBilled IS NULL) AND (ProjectID = '" & fp_SqlText(ls_ProjectID) & "') And "
            lsSql += "BRID IS NULL And ((ELPosted) =-1  or (ELPosted) = 1));"

            gf_ExecuteQueryScalar(lsSql, fcn_Connection)

            ldt_Exp = New DataTable()

            'Populate datatble for expense entry
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSql = "SELECT * FROM ExpenseLog WHERE TransactionID ='{" & lg_TransactionID.ToString & "}'"
            Else
                lsSql = "SELECT * FROM ExpenseLog WHERE TransactionID ={guid {" & lg_TransactionID.ToString & "}}"
            End If

            lsSql += " ORDER BY CreatedOn;"
            leCommand = New OleDbCommand(lsSql, fcn_Connection)
            ldaTemp = New OleDbDataAdapter(leCommand)
            lcbTemp = New OleDbCommandBuilder(ldaTemp)
            ldaTemp.Fill(ldt_Exp)

            'Update Expense entry that is added to the transaction
            If Not ldt_Exp Is Nothing Then
                ' Line numbers run from 1 in CreatedOn order over every expense on the
                ' transaction, including any that were tied to it before this call.
                For liCount As Integer = 0 To ldt_Exp.Rows.Count - 1
                    ldt_Exp.Rows(liCount)("LineNumber") = liCount + 1
                Next
            End If

            ldaTemp.Update(ldt_Exp)

            ldaTemp.Dispose()
            leCommand.Dispose()

            ldt_Exp.Dispose()

        Catch ex As Exception

        Finally
            cm.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Finds a retainer invoice number that no saved retainer entry is using yet. It returns
    ''' prefix, number and suffix joined by Chr(254), and it moves the global retainer counter
    ''' forward unless the schedule has its own numbering.
    ''' </summary>
    Private Function fp_GetRetainerInvoiceNumber(ByVal pTransactionOption As String, ByVal pCustomInvoiceNumber As String) As String
        Dim lsLastRetainerInvNum As String = ""
        Dim lsSql As String
        Dim invNum As Object
        Dim invPrefix, invSuffix As String
        Dim invParts() As String

        lsLastRetainerInvNum = gf_GetSettings(fcn_Connection, "RETAINER_INV_NUMBER", "", False, "")
        invPrefix = gf_GetSettings(fcn_Connection, "RETAINER_INV_NUMBER_PREFIX", "", False, "")
        invSuffix = gf_GetSettings(fcn_Connection, "RETAINER_INV_NUMBER_SUFIX", "", False, "")

        ' Custom-numbered schedules take their prefix, number and suffix from the stored
        ' NextInvNo. The three global settings are ignored in that case.
        If pTransactionOption = "2" Then
            invParts = pCustomInvoiceNumber.Split(Chr(254))

            invPrefix = invParts(0)     'this is the prefix
            lsLastRetainerInvNum = invParts(1)     'this is the invoice number
            invSuffix = invParts(2)     'this is the postfix
        End If

        ' When no number is known, retainer numbering starts at 1001.
        If lsLastRetainerInvNum.Trim = "" Then lsLastRetainerInvNum = "1001"
        fp_GetRetainerInvoiceNumber = invPrefix + Chr(254) + lsLastRetainerInvNum + Chr(254) + invSuffix

        'Loop to check the existance of the invoice number
        Do
            ' The candidate is checked without separators, because saved retainer entries store
            ' the plain joined text. The first candidate is the stored number itself.
            lsSql = "SELECT COUNT(*) FROM RetainerHistory WHERE TransactionInvNum='" & fp_SqlText(fp_GetRetainerInvoiceNumber.Replace(Chr(254).ToString(), "")) & "';"
            invNum = gf_ExecuteQueryScalar(lsSql, fcn_Connection)

            ' An empty or zero count means the number is free. Otherwise the number goes up by one
            ' and is checked again. For example, if 1001 is taken and 1002 is free, the result is
            ' prefix, 1002 and suffix. A number that is not numeric makes CInt throw.
            If invNum.ToString = "" OrElse invNum.ToString = "0" Then
                'this will exit the loop
                Exit Do
            Else
                'add 1 to the number
                lsLastRetainerInvNum = CInt(lsLastRetainerInvNum) + 1

                'reassign the retainer number string
                fp_GetRetainerInvoiceNumber = invPrefix + Chr(254) + lsLastRetainerInvNum + Chr(254) + invSuffix
            End If

        Loop

        'save the assigned invoice number in the GLOBAL SETTINGS
        If pTransactionOption <> "2" Then
            ' The number just assigned is saved as the current setting, so the next run checks it
            ' first and moves past it once it is in use.
            Call gf_WriteSettings(fcn_Connection, "RETAINER_INV_NUMBER", lsLastRetainerInvNum, False, "")
        End If

        Return fp_GetRetainerInvoiceNumber.ToString()
    End Function

    ''' <summary>
    ''' Copies the first unpaid retainer entry with the template invoice number as a new entry with
    ''' a fresh ID, today's dates and the new invoice number. It returns that entry's bill amount,
    ''' or 0 when no template entry exists.
    ''' </summary>
    Private Function fp_SaveToRetainerHistory(ByVal lsInvNum As String, ByVal TransactionInvNum As String, ByVal ldInvoiceDate As DateTime, Optional ByVal UseMemoOnInvoice As Boolean = False, Optional ByVal InvocieMemo As String = "") As Decimal
        Dim datTemp As DataTable
        Dim lsSql As String

        lsSql = "SELECT * FROM RetainerHistory WHERE TransactionInvNum = '" & fp_SqlText(lsInvNum) & "' AND PayID IS NULL;"
        datTemp = gf_GetDataTable2(fcn_Connection, lsSql, True)

        If datTemp.Rows.Count > 0 Then
            lsSql = "INSERT INTO RetainerHistory (ProjectID, TransactionDate, InvoiceDate, LastUpdated, TransactionID, TransactionInvBillAmt,"
            lsSql += "TransactionInvNum, ClientID, TransactionMemo) VALUES('" & fp_SqlText(datTemp.Rows(0)("ProjectID")) & "',"

            ' The Jet provider takes #-delimited dates and a {guid {...}} literal, and it stores
            ' LastUpdated as the value from gf_GetDecimalDate. Other providers get ISO-format date
            ' strings and a quoted braced GUID.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lsSql += "#" & MakeUSDATE(Now(), False) & "#,"
                lsSql += "#" & MakeUSDATE(ldInvoiceDate, False) & "#,"
                lsSql += gf_GetDecimalDate(Now()) & ","
                lsSql += "{guid {" & System.Guid.NewGuid.ToString & "}},"
            Else
                lsSql += "'" & gf_ConvertDateToISOFormat(Now()) & "',"
                lsSql += "'" & gf_ConvertDateToISOFormat(ldInvoiceDate) & "',"
                lsSql += "'" & gf_ConvertDateToISOFormat(Now()) & "',"
                lsSql += "'{" & System.Guid.NewGuid.ToString & "}',"
            End If

            ' The bill amount is placed in the SQL as the value's own text, without quotes.
            lsSql += "" & datTemp.Rows(0)("TransactionInvBillAmt") & "," & "'" & fp_SqlText(TransactionInvNum) & "',"
            lsSql += "'" & fp_SqlText(datTemp.Rows(0)("ClientID")) & "','"

            ' The schedule's memo is cleaned with gf_CleanString. Otherwise the template's memo is
            ' copied with its apostrophes doubled.
            If UseMemoOnInvoice Then
                lsSql += gf_CleanString(InvocieMemo)
            Else
                lsSql += datTemp.Rows(0)("TransactionMemo").ToString().Replace("'", "''")
            End If

            lsSql += "');"

            gf_ExecuteQuery(fcn_Connection, lsSql)
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Memorized Invoices", "Bill", TransactionInvNum & ": Retainer")

            Return datTemp.Rows(0)("TransactionInvBillAmt")
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Checks whether the user ticked a later occurrence of a schedule while leaving an earlier one
    ''' unticked. If so, it asks for confirmation first, because processing the later one moves the
    ''' schedule's counter past the earlier date, and fp_fillGrid will no longer list that earlier
    ''' occurrence.
    ''' </summary>
    Private Sub fp_StartInvoiceProcessing()
        Try
            If gridMI.Items.Count > 0 Then
                Dim lsMessage As String = ""
                Dim lcNumberOfSkippedItems As Integer = 0
                Dim ldLastProcessedDate As Date = Date.Now.Date
                Dim ldSkippedDate As Date = Date.Now.Date
                Dim liRowPointer, liRowPointer2 As Integer

                For liRowPointer = 0 To gridMI.Items.Count - 1
                    lcNumberOfSkippedItems = 0
                    ldLastProcessedDate = Date.Now.Date
                    ldSkippedDate = Date.Now.Date

                    If (liRowPointer + 1 < gridMI.Items.Count AndAlso gridMI.Items(liRowPointer).Cells(0).Text = gridMI.Items(liRowPointer + 1).Cells(0).Text) Then

                        ' Both dates start at today. An unticked row records its date as the
                        ' skipped date, and a ticked row with a later date then flags the group.
                        ' For example, the row 7 days old unticked and the row 1 day old ticked:
                        ' the older date is earlier, so confirmation is needed.
                        For liRowPointer2 = liRowPointer To gridMI.Items.Count - 1
                            If Not CType(gridMI.Items(liRowPointer2).FindControl("chkB"), CheckBox).Checked Then
                                ldSkippedDate = gridMI.Items(liRowPointer2).Cells(8).Text
                            ElseIf CType(gridMI.Items(liRowPointer2).FindControl("chkB"), CheckBox).Checked Then
                                ldLastProcessedDate = gridMI.Items(liRowPointer2).Cells(8).Text
                                If ldSkippedDate < ldLastProcessedDate Then
                                    lcNumberOfSkippedItems = -1
                                    Exit For
                                End If
                            End If

                            If (liRowPointer2 + 1 < gridMI.Items.Count AndAlso gridMI.Items(liRowPointer2).Cells(0).Text <> gridMI.Items(liRowPointer2 + 1).Cells(0).Text) Then Exit For
                        Next

                        ' The outer loop jumps to the last row of the group it just checked, so
                        ' its Next moves on to the next schedule. If the group runs to the end of
                        ' the grid, the loop ends.
                        liRowPointer = liRowPointer2
                        If lcNumberOfSkippedItems = -1 Then Exit For
                    End If
                Next

                lsMessage = "You have skipped one or more invoices with schedule date "
                lsMessage += "older than the date of the selected invoice. The older ones "
                lsMessage += "will be removed from future reminder notifications. "
                lsMessage += "Would you like to continue?"

                ' A flag of -1 locks the toolbar and grid and shows the panel. Yes or No then
                ' restores them, and only Yes calls fp_ProcessInvoices. With no skip found,
                ' processing starts at once.
                If lcNumberOfSkippedItems <> 0 Then
                    lblConfirm.Text = lsMessage
                    PnlConfirmPanel.Visible = True
                    pnlTB.Enabled = False
                    gridMI.Enabled = False
                Else
                    fp_ProcessInvoices()
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_ExportToExcel()

        ' The three width values are passed as they are, together with the grid and the sheet
        ' title, to the shared export routine.
        Dim aColWidth(2) As Integer
        aColWidth(0) = 1
        aColWidth(1) = 9
        aColWidth(2) = 18

        gp_ExportToExcel(gridMI, aColWidth, "Memorized Invoice List")

    End Sub

    Private Sub lnkExportToExcel_Click(sender As Object, e As System.EventArgs) Handles lnkExportToExcel.Click
        fp_ExportToExcel()
    End Sub

End Class
