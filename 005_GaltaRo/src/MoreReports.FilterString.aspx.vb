' Builds Crystal Reports record-selection fragments from the page's six filter rows and checks
' that a report file actually holds the table and field each fragment names.
' ff_CheckFilterStringNET reads one row's field, bounds and option controls, and turns them into a
' date, text, integer or Boolean range. It then asks ff_CheckFilterCrystalNET whether the report
' defines that field, and drops the fragment as an empty string when it does not. When firstfilled
' is True the fragment starts with an AND or OR joiner, so fragments from several rows can be
' concatenated. The view-report link hands control to fp_ViewReport.
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports CrystalDecisions.Web


Partial Public Class MoreReports
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Returns one filter row's selection fragment. It returns an empty string when FilterNum is
    ''' outside 1 to 6, when the field or a bound is blank, when row 1 or 2 is set to All Dates, or
    ''' when the report lacks the field. Rows 1 and 2 build date ranges. Rows 3 to 6 build text,
    ''' integer or Boolean ranges, chosen by the data type that gf_GetReportFieldName leaves. The
    ''' ByRef arguments FilterNum and firstfilled are only read here.
    ''' </summary>
    Private Function ff_CheckFilterStringNET(ByRef FilterNum As Short, ByRef firstfilled As Short, ByRef ReportFile As String) As String
        Dim l_string_Report_Field_Name As String = ""
        Dim l_String_To As String = ""
        Dim l_String_From As String = ""
        Dim l_string_Report_Field_DataType As String
        Dim l_int_boolean As Short = 0
        Dim l_int_integer As Short = 0
        Dim l_string_return As String = ""
        Dim l_string_formatted_filter_string As String = ""
        Dim l_string_year_from, l_string_month_from, l_string_day_from As String
        Dim l_string_year_to, l_string_month_to, l_string_day_to As String
        Dim l_int_not As Short
        Dim l_string_Crystal_Field_Name As String = ""
        Dim l_bool_to_from_reversed As Boolean = False
        Dim l_int_group_start As Short
        Dim l_string_temp_to As String
        Dim l_string_temp_from As String
        Dim l_string_hold_to As String
        Dim l_string_hold_from As String
        Dim l_string_low As String
        Dim l_string_high As String
        ' Holds the display names of filters whose bounds are picked from drop-down lists rather
        ' than typed in. New String(65) gives 66 slots, indexes 0 to 65. Several names are built
        ' from session custom labels, so the set can differ from one session to the next.
        Dim aArray() As String = New String(65) {}
        aArray(0) = "Payment Method"
        aArray(1) = Session("Activity_CustomLabel") & " Billable"
        aArray(2) = Session("ELCustomLabel") & " Billable"
        aArray(3) = Session("ELCustomLabel") & " Billed"
        aArray(4) = Session("TECustomLabel") & " Bill Status"
        aArray(5) = Session("TECustomLabel") & " Extra Work"
        aArray(6) = Session("TECustomLabel") & " Bill"
        aArray(7) = Session("TECustomLabel") & " OT"
        aArray(8) = Session("TECustomLabel") & " Approved"
        aArray(9) = "Time Expense Overtime"
        aArray(10) = "Time Expense Billable"
        aArray(11) = "Time Expense is Vendor"
        aArray(12) = "Time Expense Extra"
        aArray(13) = Session("TECustomLabel") & " " & Session("TECustomLabelFlag1")
        aArray(14) = Session("TECustomLabel") & " " & Session("TECustomLabelFlag2")
        aArray(15) = Session("TECustomLabel") & " " & Session("TECustomLabelFlag3")
        aArray(16) = "Time Expense Memo Exists"
        aArray(17) = "Time Expense Reimbursable"
        aArray(18) = Session("EC_CustomLabel") & " Paid to Employee"
        aArray(19) = Session("EC_CustomLabel") & " is Product"
        aArray(20) = "Time Expense Approved"
        aArray(21) = "Time Expense Billable"
        aArray(22) = "Time Expense Bill Status"
        aArray(23) = "Time Expense Approved"
        aArray(24) = "Time Expense Overtime"
        aArray(25) = "Time Expense is Vendor"
        aArray(26) = "Time Expense Extra"
        aArray(27) = "Time Expense Flag 1"
        aArray(28) = "Time Expense Flag 2"
        aArray(29) = Session("TECustomLabel") & " Approval Status"
        aArray(30) = Session("ELCustomLabel") & " Approval Status"
        aArray(31) = "Invoice Approval Status"
        aArray(32) = Session("VNDRCustonLabel") & " Bill Approval Status"
        aArray(33) = "Time Expense Flag 3"
        aArray(34) = "Time Expense Approval Status"
        aArray(35) = "Time Expense Memo Exists"
        aArray(36) = "Time Expense Reimbursable"
        aArray(37) = Session("EC_CustomLabel") & " Paid to Employee"
        aArray(38) = Session("EC_CustomLabel") & " is Product"
        aArray(39) = Session("Activity_CustomLabel") & " Is Inactive"
        aArray(40) = Session("EC_CustomLabel") & " Billable"
        aArray(41) = Session("EC_CustomLabel") & " Is Inactive"
        aArray(42) = Session("ELCustomLabel") & " Approved"
        aArray(43) = "Payment Retainer"
        aArray(44) = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag1")
        aArray(45) = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag2")
        aArray(46) = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag3")
        aArray(47) = "Time Expense Type"
        aArray(48) = Session("EC_CustomLabel") & " Type"
        aArray(49) = Session("ELCustomLabel") & " Type"
        aArray(50) = "Journal Type"
        aArray(51) = "Account Type"
        aArray(52) = "Account Is Inactive"
        aArray(53) = Session("VNDRCustonLabel") & " Records"
        aArray(54) = "Late Fee Invoices"
        aArray(55) = "To Do Entry Type"
        aArray(56) = "Priority"
        aArray(57) = "Work Flow Entry Type"
        aArray(58) = "Work Flow Action"
        aArray(59) = "Work Flow Action By"
        aArray(60) = "Transaction Type"
        aArray(61) = "Payee Type"
        aArray(62) = "To Print"
        aArray(63) = "Depositor Type"
        aArray(64) = "PTO Approval Status"
        aArray(65) = "Allocation Priority"

        ' BinarySearch only gives correct answers on a sorted array, and Sort and BinarySearch use
        ' the same default case-sensitive string comparer. Repeated names, such as the doubled
        ' Time Expense entries, do no harm because the search only tests whether a name is
        ' present.
        Array.Sort(aArray)

        'changed 6/12/08 - do number and date filters verify separately
        'changed 3/31/08 - December reports - modified to use two methods if item is not found in the array (custom fields) we should use the old method - to filter on a Text box
        'changed 3/31/08 - December reports - if company fld name = ff_F then we need to reference DROP DOWN lists instead of textbox

        Select Case FilterNum
            Case 1
                'get data from the user input controls
                l_string_Report_Field_Name = Trim(cmbField1.SelectedItem.Text) & ""
                ' Date rows read text boxes. CDate raises an exception on text that is not a date,
                ' and nothing in this method catches it. The day, month and year go through
                ' gf_ConvertDateToString, and that result is parsed again with CDate further down.
                l_String_From = mdlGProc.gf_ConvertDateToString(CDate(txtDateFrom1.Text).Day, CDate(txtDateFrom1.Text).Month, CDate(txtDateFrom1.Text).Year)
                l_String_To = mdlGProc.gf_ConvertDateToString(CDate(txtDateTo1.Text).Day, CDate(txtDateTo1.Text).Month, CDate(txtDateTo1.Text).Year)
                ' Assigning the Boolean Checked value to a Short stores -1 for checked and 0 for
                ' unchecked. The later Select Case l_int_not matches Case True on -1, which gives
                ' an AND joiner, and Case False on 0, which gives OR.
                l_int_not = opt1a.Checked
                ' This flag holds the row's exclude check box, whatever its name suggests. When it
                ' is set, the finished fragment is prefixed with NOT.
                l_bool_to_from_reversed = chkNOT1.Checked
            Case 2
                'get data from the user input controls
                l_string_Report_Field_Name = Trim(cmbField2.SelectedItem.Text) & ""
                l_String_From = mdlGProc.gf_ConvertDateToString(CDate(txtDateFrom2.Text).Day, CDate(txtDateFrom2.Text).Month, CDate(txtDateFrom2.Text).Year)
                l_String_To = mdlGProc.gf_ConvertDateToString(CDate(txtDateTo2.Text).Day, CDate(txtDateTo2.Text).Month, CDate(txtDateTo2.Text).Year)
                l_int_not = opt2a.Checked
                l_bool_to_from_reversed = chkNOT2.Checked
            Case 3
                'get data from the user input controls
                l_string_Report_Field_Name = Trim(cmbField3.SelectedItem.Text) & ""
                'changed on May 12, 2010
                If Array.BinarySearch(Of String)(aArray, l_string_Report_Field_Name) < 0 Then
                    ' A negative BinarySearch result means the chosen field is not in aArray (for
                    ' example, a custom field), so the bounds come from the free-text boxes.
                    ' Fields that are in the list take the selected values of their drop-downs
                    ' instead.
                    l_String_From = Trim(TxtFrom1.Text) & ""
                    l_String_To = Trim(TxtTo1.Text) & ""
                Else
                    l_String_From = Trim(cmbFrom3.SelectedValue) & ""
                    l_String_To = Trim(cmbTo3.SelectedValue) & ""
                End If
                l_int_not = Opt3a.Checked
                l_bool_to_from_reversed = chkNOT3.Checked
            Case 4
                'get data from the user input controls
                l_string_Report_Field_Name = Trim(cmbField4.SelectedItem.Text) & ""
                'changed on May 12, 2010
                If Array.BinarySearch(Of String)(aArray, l_string_Report_Field_Name) < 0 Then
                    ' Text boxes are numbered two below the row: row 3 uses TxtFrom1, row 4 uses
                    ' TxtFrom2, and so on. The drop-downs use the row's own number, such as
                    ' cmbFrom4. Rows 5 and 6 follow the same offset.
                    l_String_From = Trim(TxtFrom2.Text) & ""
                    l_String_To = Trim(TxtTo2.Text) & ""
                Else
                    l_String_From = Trim(cmbFrom4.SelectedValue) & ""
                    l_String_To = Trim(cmbTo4.SelectedValue) & ""
                End If
                l_int_not = Opt4a.Checked
                l_bool_to_from_reversed = chkNOT4.Checked
            Case 5
                'get data from the user input controls
                l_string_Report_Field_Name = Trim(cmbField5.SelectedItem.Text) & ""
                'changed on May 12, 2010
                If Array.BinarySearch(Of String)(aArray, l_string_Report_Field_Name) < 0 Then
                    l_String_From = Trim(TxtFrom3.Text) & ""
                    l_String_To = Trim(TxtTo3.Text) & ""
                Else
                    l_String_From = Trim(cmbFrom5.SelectedValue) & ""
                    l_String_To = Trim(cmbTo5.SelectedValue) & ""
                End If
                l_int_not = Opt5a.Checked
                l_bool_to_from_reversed = chkNOT5.Checked
            Case 6
                'get data from the user input controls
                l_string_Report_Field_Name = Trim(cmbField6.SelectedItem.Text) & ""
                'changed on May 12, 2010
                If Array.BinarySearch(Of String)(aArray, l_string_Report_Field_Name) < 0 Then
                    l_String_From = Trim(TxtFrom4.Text) & ""
                    l_String_To = Trim(TxtTo4.Text) & ""
                Else
                    l_String_From = Trim(cmbFrom6.SelectedValue) & ""
                    l_String_To = Trim(cmbTo6.SelectedValue) & ""
                End If
                l_int_not = Opt6a.Checked
                l_bool_to_from_reversed = chkNOT6.Checked
            Case Else
                ' Any FilterNum other than 1 to 6 returns the empty starting value at once.
                ff_CheckFilterStringNET = l_string_return
                Exit Function
        End Select

        ' A row contributes only when the field name and both bounds are non-empty; otherwise the
        ' method returns an empty string. Date bounds are always filled by the conversion above,
        ' so for rows 1 and 2 the field name is the test that decides.
        If l_string_Report_Field_Name <> "" And l_String_From <> "" And l_String_To <> "" Then
            If FilterNum = 1 Or FilterNum = 2 Then
                ' Choosing All Dates in the row's period drop-down turns the date filter off and
                ' leaves the return value empty.
                If (FilterNum = 1 AndAlso cmbDate1.SelectedValue = "All Dates") OrElse (FilterNum = 2 AndAlso cmbDate2.SelectedValue = "All Dates") Then
                    'do nothing
                Else
                    l_string_Report_Field_DataType = ""
                    ' Maps the display name to a braced Crystal reference of the form
                    ' {Table.Field}. The date branch ignores the data type this call leaves
                    ' behind.
                    l_string_Crystal_Field_Name = gf_GetReportFieldName(l_string_Report_Field_Name, l_string_Report_Field_DataType)

                    ' The bounds are compared as dates, so a From later than To is swapped. The
                    ' range is therefore ascending before it is split into year, month and day.
                    If CDate(l_String_From) > CDate(l_String_To) Then
                        l_string_temp_to = l_String_To
                        l_string_temp_from = l_String_From
                        l_String_From = l_string_temp_to
                        l_String_To = l_string_temp_from
                    End If

                    ' The integer parts are stored as unpadded text and written straight into
                    ' Crystal Date(year, month, day) calls. A month of 3, for example, is written
                    ' as 3, not 03.
                    l_string_year_from = CDate(l_String_From).Year
                    l_string_month_from = CDate(l_String_From).Month
                    l_string_day_from = CDate(l_String_From).Day
                    l_string_year_to = CDate(l_String_To).Year
                    l_string_month_to = CDate(l_String_To).Month
                    l_string_day_to = CDate(l_String_To).Day

                    'changed 1/27/08 - changed to use date ranges to get reports working 
                    If l_string_Report_Field_Name = "Payment Date" OrElse l_string_Report_Field_Name = "Invoice Date" Then
                        ' Payment Date and Invoice Date also keep records whose date is null or
                        ' the zero date DATE(0,0,0), so undated records survive the range. The
                        ' result has the shape ((ISNULL(f) OR f=DATE(0,0,0)) OR (f >= Date(Y, M,
                        ' D) AND f <= Date(Y, M, D))).
                        l_string_formatted_filter_string = "((ISNULL(" & l_string_Crystal_Field_Name & ") OR " & l_string_Crystal_Field_Name & "=DATE(0,0,0)) OR ("
                        l_string_formatted_filter_string = l_string_formatted_filter_string & l_string_Crystal_Field_Name & " >= Date(" _
                            & l_string_year_from & ", " & l_string_month_from & ", " & l_string_day_from & ") "
                        l_string_formatted_filter_string = l_string_formatted_filter_string & "AND " & l_string_Crystal_Field_Name & " <= Date(" _
                            & l_string_year_to & ", " & l_string_month_to & ", " & l_string_day_to & ")"
                        l_string_formatted_filter_string = l_string_formatted_filter_string & "))"
                        'added 1/18/07
                        If l_string_Report_Field_Name = "Invoice Date" Then
                            ' Invoice Date additionally requires a transaction row whose invoice
                            ' number is not '0'.
                            l_string_formatted_filter_string = l_string_formatted_filter_string _
                                            & " AND (NOT ISNULL({TransactionTable.TransactionID}) AND {TransactionTable.TransactionInvNum} <> '0') "
                        End If
                    ElseIf l_string_Report_Field_Name = "Invoice/Payment Date" Then
                        'added 1/18/07
                        l_string_Crystal_Field_Name = "{TransactionTable.InvoiceDate}"
                        ' Both TransactionTable.InvoiceDate and Payment.PayDate are tested against
                        ' the same range and joined by AND, and each accepts null or zero dates.
                        ' The field name was reset just above, so the table check later looks for
                        ' TransactionTable.InvoiceDate.
                        l_string_formatted_filter_string = "(((ISNULL({TransactionTable.InvoiceDate}) OR  " _
                                                            & "{TransactionTable.InvoiceDate}=DATE(0,0,0)) OR ("
                        l_string_formatted_filter_string = l_string_formatted_filter_string _
                                                            & "{TransactionTable.InvoiceDate} >= Date(" _
                                                            & l_string_year_from & ", " & l_string_month_from & ", " _
                                                            & l_string_day_from & ") "
                        l_string_formatted_filter_string = l_string_formatted_filter_string _
                                                            & "AND {TransactionTable.InvoiceDate} <= Date(" _
                                                            & l_string_year_to & ", " & l_string_month_to & ", " _
                                                            & l_string_day_to & ")"
                        l_string_formatted_filter_string = l_string_formatted_filter_string & "))"
                        l_string_formatted_filter_string = l_string_formatted_filter_string & " AND "
                        l_string_formatted_filter_string = l_string_formatted_filter_string _
                                                            & "((ISNULL({Payment.PayDate}) OR  " _
                                                            & "{Payment.PayDate}=DATE(0,0,0)) OR ("
                        l_string_formatted_filter_string = l_string_formatted_filter_string _
                                                            & "{Payment.PayDate} >= Date(" _
                                                            & l_string_year_from & ", " & l_string_month_from & ", " _
                                                            & l_string_day_from & ") "
                        l_string_formatted_filter_string = l_string_formatted_filter_string _
                                                            & "AND {Payment.PayDate} <= Date(" _
                                                            & l_string_year_to & ", " & l_string_month_to & ", " _
                                                            & l_string_day_to & ")"
                        l_string_formatted_filter_string = l_string_formatted_filter_string & ")))"
                    Else
                        ' Every other date field gets a plain range that includes both ends and
                        ' makes no allowance for null dates.
                        l_string_formatted_filter_string = "("
                        l_string_formatted_filter_string = l_string_formatted_filter_string & l_string_Crystal_Field_Name & " >= Date(" _
                            & l_string_year_from & ", " & l_string_month_from & ", " & l_string_day_from & ") "
                        l_string_formatted_filter_string = l_string_formatted_filter_string & "AND " & l_string_Crystal_Field_Name & " <= Date(" _
                            & l_string_year_to & ", " & l_string_month_to & ", " & l_string_day_to & ")"
                        l_string_formatted_filter_string = l_string_formatted_filter_string & ")"
                    End If

                    'check if the filter is descluded
                    If l_bool_to_from_reversed = True Then
                        ' NOT inverts the row's whole condition, so an excluded range selects
                        ' records outside it. NOT is added before the joiner, which gives AND NOT
                        ' (...) or OR NOT (...).
                        l_string_formatted_filter_string = "NOT " & l_string_formatted_filter_string
                    End If

                    'added 8/12/2011
                    'check if the Table for the filter is included in the report
                    '  only add the filter if a table is included in report
                    '  if no table then filter is ignored and report is not affected.

                    l_int_group_start = ff_CheckFilterCrystalNET(ReportFile, l_string_Crystal_Field_Name, l_string_Report_Field_Name)
                    ' The Boolean result is stored in a Short as -1 or 0. Only a True result,
                    ' meaning the report has the table and field, keeps the fragment; otherwise it
                    ' is cleared and the report runs as if the row were blank. The check takes the
                    ' field name ByRef and strips its braces, but the fragment was built before
                    ' the call and the name is not read again.
                    If l_int_group_start = True Then
                        'first criteria
                        If (firstfilled = True) And Not (l_string_formatted_filter_string = "") Then
                            'not first criteria filled yet
                            Select Case l_int_not
                                Case True
                                    ' With the option checked, this row must also match, so it is
                                    ' joined to earlier fragments with AND.
                                    l_string_formatted_filter_string = " AND " & l_string_formatted_filter_string
                                Case False
                                    ' With the option unchecked, the fragment is joined with OR.
                                    l_string_formatted_filter_string = " OR " & l_string_formatted_filter_string
                            End Select
                        End If
                    Else
                        l_string_formatted_filter_string = ""
                    End If

                    'set the return variable
                    l_string_return = l_string_formatted_filter_string

                End If 'added 6/1/06
            Else
                l_string_Report_Field_DataType = ""
                ' The data type this call leaves in l_string_Report_Field_DataType chooses the
                ' branch below. Boolean and Integer have their own branches; any other type is
                ' handled as text.
                l_string_Crystal_Field_Name = gf_GetReportFieldName(l_string_Report_Field_Name, l_string_Report_Field_DataType)

                ' This compares as text, not as numbers, so "9" sorts after "10" and a 9-to-10
                ' range is swapped here. The Boolean and Integer branches below order their values
                ' numerically again for that reason.
                If String.Compare(l_String_From, l_String_To) > 0 Then
                    l_string_hold_to = l_String_To
                    l_string_hold_from = l_String_From
                    l_String_From = l_string_hold_to
                    l_String_To = l_string_hold_from
                End If

                ' l_int_boolean and l_int_integer start at 0 and become True (-1) only here. Any
                ' type other than these two therefore lands in the text branch.
                If l_string_Report_Field_DataType = "Boolean" Then
                    l_int_boolean = True
                End If
                If l_string_Report_Field_DataType = "Integer" Then
                    l_int_integer = True
                End If

                If l_int_boolean = False Then
                    If l_int_integer = False Then
                        ' When From and To are both N, empty or null text is also accepted, giving
                        ' ((ISNULL(f)) OR (f='') OR (f >= 'N' AND f <= 'N')).
                        If l_String_From = "N" And l_String_To = "N" Then
                            l_string_formatted_filter_string = "("
                            l_string_formatted_filter_string = l_string_formatted_filter_string & "(ISNULL(" & l_string_Crystal_Field_Name & ")) OR (" _
                                & l_string_Crystal_Field_Name & "='') OR (" & l_string_Crystal_Field_Name & " >= '" & l_String_From & "' "
                            l_string_formatted_filter_string = l_string_formatted_filter_string & "AND " & l_string_Crystal_Field_Name & " <= '" & l_String_To & "'"
                            l_string_formatted_filter_string = l_string_formatted_filter_string & "))"
                        Else
                            ' For employee and vendor ID fields, a bound entered as Current User,
                            ' in any letter case, is replaced with the signed-in user's ID from
                            ' the session. The test is made on the upper-cased Crystal field name.
                            If l_string_Crystal_Field_Name.ToUpper().Contains(".EMPLOYEEID") OrElse l_string_Crystal_Field_Name.ToUpper().Contains(".VENDORID") Then
                                If l_String_From.ToUpper() = "CURRENT USER" Then
                                    l_String_From = CStr(Session("gs_UserID"))
                                End If
                                If l_String_To.ToUpper() = "CURRENT USER" Then
                                    l_String_To = CStr(Session("gs_UserID"))
                                End If
                            End If
                            ' Single quotes are doubled so each bound stays inside its quoted
                            ' Crystal literal; for example, it's becomes it''s. The text range
                            ' then compares as strings and includes both ends.
                            l_String_From = Replace(l_String_From, "'", "''")
                            l_String_To = Replace(l_String_To, "'", "''")
                            l_string_formatted_filter_string = "("
                            l_string_formatted_filter_string = l_string_formatted_filter_string & l_string_Crystal_Field_Name & " >= '" & l_String_From & "' "
                            l_string_formatted_filter_string = l_string_formatted_filter_string & "AND " & l_string_Crystal_Field_Name & " <= '" & l_String_To & "'"
                            l_string_formatted_filter_string = l_string_formatted_filter_string & ")"
                        End If
                    Else
                        ' The fragment is always empty on reaching this branch, so this line
                        ' always opens the parenthesis that the closing line matches.
                        If l_string_formatted_filter_string = "" Then
                            l_string_formatted_filter_string = l_string_formatted_filter_string & "("
                        End If
                        ' Integer bounds are put back in numeric order. With From 9 and To 10, the
                        ' text comparison above swapped them to From 10, To 9; this swaps them
                        ' back, giving f >= 9 AND f <= 10. CLng raises an exception on text that
                        ' is not a whole number.
                        If CLng(l_String_From) > CLng(l_String_To) Then
                            l_string_hold_to = l_String_To
                            l_String_To = l_String_From
                            l_String_From = l_string_hold_to
                        End If
                        l_string_formatted_filter_string = l_string_formatted_filter_string & l_string_Crystal_Field_Name & " >= " & CLng(l_String_From) & " "
                        l_string_formatted_filter_string = l_string_formatted_filter_string & "AND " & l_string_Crystal_Field_Name & " <= " & CLng(l_String_To) & ""
                        l_string_formatted_filter_string = l_string_formatted_filter_string & ")"
                    End If
                Else
                    ' Boolean bounds are ordered by their CInt values into low and high and
                    ' written unquoted. For example, bounds 1 and 0 produce (f >= 0 AND f <= 1).
                    If CInt(l_String_From) <= CInt(l_String_To) Then
                        l_string_low = l_String_From
                        l_string_high = l_String_To
                    Else
                        l_string_low = l_String_To
                        l_string_high = l_String_From
                    End If
                    l_string_formatted_filter_string = "("
                    l_string_formatted_filter_string = l_string_formatted_filter_string & l_string_Crystal_Field_Name & " >= " & CInt(l_string_low) _
                        & " AND " & l_string_Crystal_Field_Name & " <= " & CInt(l_string_high) & ")"
                End If

                'check if the filter is descluded
                If l_bool_to_from_reversed = True Then
                    l_string_formatted_filter_string = "NOT " & l_string_formatted_filter_string
                End If

                'only add the filter if the table is included in the report
                l_int_group_start = ff_CheckFilterCrystalNET(ReportFile, l_string_Crystal_Field_Name, l_string_Report_Field_Name)
                ' The joiner is added only when firstfilled equals True, which is -1 for this
                ' Short. Any other non-zero value is not equal to True, so it adds no joiner.
                If l_int_group_start = True Then
                    'first criteria
                    If (firstfilled = True) And Not (l_string_formatted_filter_string = "") Then
                        'not first criteria filled yet
                        Select Case l_int_not
                            Case True
                                l_string_formatted_filter_string = " AND " & l_string_formatted_filter_string
                            Case False
                                l_string_formatted_filter_string = " OR " & l_string_formatted_filter_string
                        End Select
                    End If
                Else
                    l_string_formatted_filter_string = ""
                End If

                'set the return variable
                l_string_return = l_string_formatted_filter_string
            End If
        End If

        ' Every path except Case Else returns through here. The result stays empty unless a
        ' fragment was built and the report held its field.
        ff_CheckFilterStringNET = l_string_return

    End Function

    ''' <summary>
    ''' Reports whether the report file at ReportFile defines the field named by FieldName, written
    ''' as {Table.Field}. A Nothing or empty name compares equal to Nothing, skips all work and
    ''' returns the default False. EasyName is not read. Each call loads its own ReportDocument.
    ''' </summary>
    Private Function ff_CheckFilterCrystalNET(ByRef ReportFile As String, ByRef FieldName As String, ByRef EasyName As String) As Boolean
        If FieldName = Nothing Then
        Else
            ' A field of the form {.NAME_SYNCED} has no table part and is accepted without opening
            ' the report. NAME is the upper-cased fsSyncSoftware value held in view state.
            If ViewState("fsSyncSoftware") <> "" AndAlso FieldName = "{." & ViewState("fsSyncSoftware").ToUpper() & "_SYNCED" & "}" Then
                Return True
            End If

            Dim cry_Table As CrystalDecisions.ReportAppServer.DataDefModel.Table
            Dim cry_Tables As CrystalDecisions.ReportAppServer.DataDefModel.Tables

            ' The Finally block closes and disposes the document even when loading, name parsing
            ' or the search throws. In that case the exception still reaches the caller.
            Dim crReportDocument As ReportDocument = New CrystalDecisions.CrystalReports.Engine.ReportDocument()
            Try
            crReportDocument.Load(ReportFile)
            Dim crISCDReportClientDocument As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
            ' The ReportAppServer client document gives access to the report's database tables by
            ' alias and to each table's data fields.
            crISCDReportClientDocument = crReportDocument.ReportClientDocument

            Dim cry_Table_Number As Integer
            Dim cry_Field_Number As Short
            Dim l_string_table_name As String = ""
            Dim l_string_field_name As String = ""
            Dim l_bool_reloaded As Boolean = False

            'Taken from filter and formating functions to get the table and field names for filtering from the easy name
            'selected field name starts with a { and ends with a } 
            FieldName = FieldName.Substring(1, FieldName.Length - 2)

            'separate the field name from the table name by the period
            cry_Table_Number = FieldName.IndexOf(".")
            ' The name must be braced and contain a period. The braces are stripped first; the
            ' text before the first period is the table alias and the rest is the field name, so
            ' {Payment.PayDate} gives Payment and PayDate. Without a period, IndexOf returns -1
            ' and Substring throws. Because FieldName is ByRef, the caller's variable also loses
            ' its braces.
            l_string_table_name = FieldName.Substring(0, cry_Table_Number)
            l_string_field_name = FieldName.Substring((cry_Table_Number + 1), (FieldName.Length - (cry_Table_Number + 1)))

            'added 3/23/2007
SearchForField:
            ' The tables are read again on every pass, so the retry sees the document as
            ' fp_VerifyCrystalDB left it.
            cry_Tables = crISCDReportClientDocument.DatabaseController.Database.Tables
            cry_Table_Number = cry_Tables.FindByAlias(l_string_table_name)
            ' FindByAlias returns -1 when no table has the alias. Setting the field number to -1
            ' makes a missing table fall into the missing-field path.
            If cry_Table_Number = -1 Then
                cry_Field_Number = -1
            Else
                cry_Table = cry_Tables.Item(cry_Table_Number)
                ' Fields are matched by their name, using the English locale. Find returns -1 when
                ' no field matches.
                cry_Field_Number = cry_Table.DataFields.Find(l_string_field_name, CrystalDecisions.ReportAppServer.DataDefModel.CrFieldDisplayNameTypeEnum.crFieldDisplayNameName, CrystalDecisions.ReportAppServer.DataDefModel.CeLocale.ceLocaleEnglish)
            End If

            ' On the first miss, fp_VerifyCrystalDB runs against the document and the search
            ' repeats. l_bool_reloaded allows only one retry, so a field that is still missing
            ' makes the method return False.
            If cry_Field_Number = -1 Then
                If l_bool_reloaded = False Then
                    fp_VerifyCrystalDB(crReportDocument, "")
                    l_bool_reloaded = True
                    GoTo SearchForField
                Else
                    ff_CheckFilterCrystalNET = False
                End If
            Else
                ff_CheckFilterCrystalNET = True
            End If

            Finally
            If crReportDocument IsNot Nothing Then
                ' Close and then Dispose release the loaded report on every path through the Try
                ' block.
                crReportDocument.Close()
                crReportDocument.Dispose()
                crReportDocument = Nothing
            End If
            End Try
        End If

        ' Exit Function returns whatever was assigned to ff_CheckFilterCrystalNET. That value
        ' stays False when FieldName was empty.
        Exit Function
    End Function
    ''' <summary>
    ''' The view-report link click only calls fp_ViewReport.
    ''' </summary>
    Protected Sub lnkViewReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkViewReport.Click
        'changed 4/4/08 - changed from new function to old report call
        fp_ViewReport()

    End Sub
End Class
