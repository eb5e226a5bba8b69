Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web
Partial Public Module mdlGProc

    ''' <summary>
    ''' Publishes the security switch and a set of permission flags into the session for pages to
    ''' read. First it stores gp_IsBQSecurityOn's result under "gb_SecurityOn". Then it sets every
    ''' module, report and feature key listed below to True without any condition, whatever that
    ''' switch holds.
    ''' </summary>
    Public Sub gp_SetSecuritySessionVariables()

        ' gp_IsBQSecurityOn reads its connection from Session("cnGlobal"), so that session entry
        ' must already hold an OleDbConnection when this runs.
        HttpContext.Current.Session("gb_SecurityOn") = gp_IsBQSecurityOn()

        ' Module-level flags follow; each key name is used exactly as written, so a page that
        ' reads a differently spelled key gets Nothing rather than True.
        HttpContext.Current.Session("MainSecurity_BR") = True
        HttpContext.Current.Session("MainSecurity_IR") = True
        HttpContext.Current.Session("MainSecurity_CLIENT") = True
        HttpContext.Current.Session("MainSecurity_PROJECT") = True
        HttpContext.Current.Session("MainSecurity_EMPLOYEE") = True
        HttpContext.Current.Session("MainSecurity_Vendor") = True
        HttpContext.Current.Session("MainSecurity_TC") = True
        HttpContext.Current.Session("MainSecurity_TIMER") = True
        HttpContext.Current.Session("MainSecurity_EL") = True
        HttpContext.Current.Session("MainSecurity_SEARCH") = True
        HttpContext.Current.Session("MainSecurity_AC") = True
        HttpContext.Current.Session("MainSecurity_EC") = True
        HttpContext.Current.Session("MainSecurity_REPORTS") = True
        HttpContext.Current.Session("MainSecurity_MOREREPORTS") = True
        HttpContext.Current.Session("MainSecurity_SYS_SETTINGS") = True
        HttpContext.Current.Session("MainSecurity_USER_SETTINGS") = True
        HttpContext.Current.Session("MainSecurity_CL") = True
        HttpContext.Current.Session("MainSecurity_UTILITIES") = True
        HttpContext.Current.Session("MainSecurity_BUDGET") = True
        HttpContext.Current.Session("MainSecurity_ESTIMATE") = True
        HttpContext.Current.Session("MainSecurity_PAYMENT") = True
        HttpContext.Current.Session("MainSecurity_PROJECTCONTROL") = True
        HttpContext.Current.Session("MainSecurity_SFS") = True
        HttpContext.Current.Session("MainSecurity_EFS") = True

        ' Timer, system-settings, time-card and expense-log permissions, again all forced to True.
        HttpContext.Current.Session("giAllowMutipleTimer") = True
        HttpContext.Current.Session("giTimerAllowRun") = True

        HttpContext.Current.Session("SYS_AllowRead") = True
        HttpContext.Current.Session("SYS_AllowUpdate") = True

        HttpContext.Current.Session("giAllowToUseTC") = True
        HttpContext.Current.Session("Module_AllowToUse_SV_Only") = True
        HttpContext.Current.Session("Module_AllowToUse_STC_Only") = True
        HttpContext.Current.Session("AllowRead_IR") = True

        HttpContext.Current.Session("giAllowToUseEL") = True
        HttpContext.Current.Session("Module_AllowToUse_EL_Only") = True
        HttpContext.Current.Session("Module_AllowToUse_SEL_Only") = True

        HttpContext.Current.Session("giAllowRead") = True

        ' Report category flags; every category is enabled here.
        HttpContext.Current.Session("giAgingReports") = True
        HttpContext.Current.Session("giActivityReports") = True
        HttpContext.Current.Session("giExpenseReports") = True
        HttpContext.Current.Session("giBillingReports") = True
        HttpContext.Current.Session("giClientReports") = True
        HttpContext.Current.Session("giCompanyReports") = True
        HttpContext.Current.Session("giEmployeeReports") = True
        HttpContext.Current.Session("giProjectReports") = True
        HttpContext.Current.Session("giPaymentReports") = True
        HttpContext.Current.Session("giAnalysisReports") = True
        HttpContext.Current.Session("giRecentReports") = True


        'DateTracer Security Variables
        HttpContext.Current.Session("MainSecurity_PROJECTJOURNAL") = True
        ' The second block of module flags is handled the same way: each is set to True.
        HttpContext.Current.Session("MainSecurity_CHARTOFACCOUNTS") = True
        HttpContext.Current.Session("MainSecurity_SECURITY") = True
        HttpContext.Current.Session("MainSecurity_COMPANY") = True
        HttpContext.Current.Session("MainSecurity_LOGVIEWER") = True
        HttpContext.Current.Session("MainSecurity_VendorBill") = True
        HttpContext.Current.Session("MainSecurity_PurchaseOrder") = True
        HttpContext.Current.Session("MainSecurity_ReceiveItems") = True
        HttpContext.Current.Session("MainSecurity_Terms") = True
        HttpContext.Current.Session("MainSecurity_BillingSchedule") = True
        HttpContext.Current.Session("MainSecurity_Reminder") = True
        HttpContext.Current.Session("MainSecurity_Message") = True
        HttpContext.Current.Session("MainSecurity_ProjectJournalCategory") = True
        HttpContext.Current.Session("MainSecurity_Find") = True
        HttpContext.Current.Session("MainSecurity_Reviewer") = True
        HttpContext.Current.Session("MainSecurity_FileAttach") = True
        HttpContext.Current.Session("MainSecurity_PTO") = True
        HttpContext.Current.Session("MainSecurity_MemorizedInvoice") = True
        HttpContext.Current.Session("MainSecurity_AllocateHoursAndUnits") = True
        HttpContext.Current.Session("MainSecurity_CurrencyMultiplier") = True
        HttpContext.Current.Session("MainSecurity_ToDoTask") = True
        HttpContext.Current.Session("MainSecurity_WorkFlow") = True
        HttpContext.Current.Session("MainSecurity_RetainerHistory") = True
        HttpContext.Current.Session("MainSecurity_Credit_Memo") = True
        HttpContext.Current.Session("MainSecurity_Assign") = True
        HttpContext.Current.Session("MainSecurity_AutoComplete") = True
        HttpContext.Current.Session("MainSecurity_ProjectCenter") = True
        HttpContext.Current.Session("MainSecurity_Collection") = True
        HttpContext.Current.Session("MainSecurity_Dashboard") = True
        HttpContext.Current.Session("MainSecurity_Class") = True

    End Sub
    ''' <summary>
    ''' The security switch is the first character of the settings string stored for module 0 under
    ''' "SUPERVISOR". Only a leading "1" turns security on, so "1|..." gives True and "0|..." gives
    ''' False.
    ''' </summary>
    Public Function gp_IsBQSecurityOn() As Boolean
        '***********************************************************
        'Purpose:Check Whether BQ's Security System is On
        'Inputs:None
        'Returns:Boolean - True - Security on, False - No Security
        '***********************************************************

        Dim SecStr As String
        Dim Code As Short

        ' The settings string is pipe-delimited (gf_setSecuritySettings always stores it ending in
        ' "|"), but only its first character is examined here.
        SecStr = gf_GetSecuritySettings(0, "SUPERVISOR", DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection), True, False)
        ' An empty or missing settings string means security is off.
        If SecStr <> "" Then
            Try
                'GET THE NUMBER OF THE SHORT 'code' AS THE FIRST NUMBER BEFORE "|"
                Code = CType(Left(SecStr, 1), Short)
            Catch
                ' A first character that cannot convert to Short, such as a letter, throws; the
                ' code falls back to 0, which reports security off instead of raising an error.
                Code = 0
            End Try
            ' Because only one character is read, "12|" still counts as 1 and returns True.
            If Code = 1 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the retainer balance still available for a project. It takes retainer payments,
    ''' subtracts the retainer already applied to invoices, then subtracts the value of billable
    ''' time not yet billed, rounded to the session's No_Decimals digits. Example: paid 1000,
    ''' applied 300, unbilled 5 h at 100 gives 1000 − 300 − 500 = 200. On any exception the handler
    ''' is called and the Double default 0 is returned.
    ''' </summary>
    Public Function gp_CheckRetainer(ByVal project As String) As Double
        Dim SQLstmt As String
        Dim paid As Double
        Dim applied As Double
        Dim Unapplied As Double
        Dim ret_billed As Double ' unbilled time
        Dim unpaid As Double

        Try
            ' Doubling single quotes lets the project ID sit inside the quoted SQL literals of all
            ' three queries below.
            project = Replace(project, "'", "''")
            '1st -- Get sum of payments
            SQLstmt = "SELECT Sum(Payment.PayAmt) AS SumOfPayAmt "
            SQLstmt = SQLstmt & "FROM [TransactionTable] INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            SQLstmt = SQLstmt & "WHERE TransactionTable.ProjectID ='" & project & "' "
            ' -1 is how a True Yes/No field compares in Jet SQL, so only payments flagged as
            ' retainer payments are summed.
            SQLstmt = SQLstmt & "AND Payment.PayRetainer=-1;"

            paid = CType(gf_ExecuteQueryScalar(SQLstmt, DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "Double"), Double)
            '2nd -- Check the amount of retainer applied to each invoice
            SQLstmt = "SELECT Sum(TransactionTable.InvRetainerAmtApplied) AS RetAmtApplied "
            SQLstmt = SQLstmt & "From TransactionTable "
            SQLstmt = SQLstmt & "Where (TransactionTable.InvRetainerAmtApplied <> 0) "
            SQLstmt = SQLstmt & "AND (TransactionTable.ProjectID ='" & project & "') "
            ' Grouping by ProjectID, with the WHERE already filtering one project, yields a single
            ' row holding that project's total applied retainer.
            SQLstmt = SQLstmt & "GROUP BY TransactionTable.ProjectID;"

            applied = CType(gf_ExecuteQueryScalar(SQLstmt, DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "Double"), Double)

            'Exclude retainer from payment
            Unapplied = CDbl((CDec(paid) - CDec(applied)))
            unpaid = Unapplied
            '4th -- Calculate the amount of unbilled time
            SQLstmt = "SELECT SUM(TEHours*TEBillRate) as Amount FROM TimeEntry "
            ' TEBill = -1 keeps billable entries only. An unbilled status can be stored as 'N',
            ' NULL or an empty string, so all three are matched.
            SQLstmt = SQLstmt & "WHERE (TEBill = -1) AND (ProjectID = '" & project & "') "
            SQLstmt = SQLstmt & "AND ((TEBillStatus = 'N') OR (TEBillStatus IS NULL) OR (TEBillStatus = ''));"

            ret_billed = CType(gf_ExecuteQueryScalar(SQLstmt, DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "Double"), Double)
            ' The subtraction is done in Decimal to avoid binary rounding drift. FormatCurrency
            ' rounds to No_Decimals digits and adds the culture's currency symbol, and CDbl parses
            ' that text back under the same culture to get the rounded number.
            unpaid = CDbl(FormatCurrency(CDec(Unapplied) - CDec(ret_billed), CType(System.Web.HttpContext.Current.Session("No_Decimals"), Integer)))
            gp_CheckRetainer = unpaid

        Catch ex As Exception
            ' The False argument is passed on to the handler; the function result stays
            ' unassigned, so callers receive 0 after a failure.
            gp_ExceptionHandler(ex, False)
        End Try

    End Function


    ''' <summary>
    ''' Turns the configured first day of the week into VB's 1-based weekday number (Sunday = 1 …
    ''' Saturday = 7) and caches it in Session("FirstDayOfWeek"). The stored setting is a day name
    ''' compared case-insensitively with the current culture's DayNames, which .NET indexes from
    ''' Sunday at 0. Example: setting "Monday" matches DayNames(1), giving "2".
    ''' </summary>
    Public Function gf_ConvertWeekDayToNumber(ByVal WeekDay As String) As String
        '*******************************************************
        'DESCRIPTION: Converts WeekDay into Number in regards to DayNames indexes
        'PARAMETERS: WeekDay - Day of the week 
        'RETURNS: string
        '*******************************************************

        Dim strFirstDayOFWeek As String = "", DefaultDay As String = ""
        Dim ListDayNames() As String

        'Retrieve The First Day of the Week from the COMPANY TABLE.
        strFirstDayOFWeek = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, "")

        ListDayNames = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames
        ' gf_GetSettings is given DayNames(0) as its default, but a blank value actually stored in
        ' the database can still come back; that also maps to Sunday.
        If Trim(strFirstDayOFWeek) = "" Then ' If NO info on DB use Sunday or DayNames(0)
            DefaultDay = ListDayNames(0)
        Else ' Convert FirstDayOfWk Numeric value to Text day of the week

            DefaultDay = strFirstDayOFWeek ' Select case Statement RE-Implementation
        End If

        ' The stored name must match the current culture's spelling. A name in another language,
        ' or a misspelling, falls to Case Else and becomes "1", the same as Sunday.
        Select Case DefaultDay.ToLower
            Case ListDayNames(1).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "2"
                Return "2"
            Case ListDayNames(2).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "3"
                Return "3"
            Case ListDayNames(3).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "4"
                Return "4"
            Case ListDayNames(4).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "5"
                Return "5"
            Case ListDayNames(5).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "6"
                Return "6"
            Case ListDayNames(6).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "7"
                Return "7"
            Case Else
                HttpContext.Current.Session("FirstDayOfWeek") = "1"
                Return "1"
        End Select

    End Function
    ''' <summary>
    ''' Converts "hours:minutes" text to decimal hours with pDecimalPlaces digits of fraction. Plain
    ''' numbers without a colon are converted directly. Example with 2 places: "1:30" becomes
    ''' "1:3000", the two digits after the colon are "30", 30/60×100 = 50, so the result is 1.50.
    ''' Any conversion failure returns 0.
    ''' </summary>
    Function gf_ConvertTimeInToDecimal(ByVal strHours As String, Optional ByVal pDecimalPlaces As Short = 2) As Decimal
        '*******************************************************************************************
        ' DESCRIPTION: Convert Hour/minutes to Decimal Value
        ' PARAMETERS: strHours - String the determine the TimeString either with Colon(:) or Decimal Seperator(.)
        '                        Optional Decimal Places as a Second Parameter. Default = 2 Decimal Places.
        ' RETURNS: Decimal Value Format of strHours
        '*******************************************************************************************

        Dim lDec As Long
        Dim var As String
        Dim lDec1 As String
        ' Appending "00" guarantees at least two characters after the colon. "2:" reads as 2:00,
        ' while "2:5" becomes "2:500" and reads as 50 minutes, giving 2.83.
        If strHours.Contains(":") Then ' If there is : add 00 at the end
            strHours = strHours & "00"
        End If
        Try
            If Not strHours.Contains(":") Then
                Return CType(strHours, Decimal)
            End If
            If Not strHours.Length - strHours.IndexOf(":") <= 1 Then
                ' Minutes are scaled to an integer count of the fractional unit; CLng rounds half
                ' to even, so with 2 places 20 minutes gives 33.33, which becomes 33.
                lDec = CLng((CDbl(strHours.Substring(strHours.IndexOf(":") + 1, 2)) / 60) * (10 ^ pDecimalPlaces))
                var = CType(lDec, String)
                ' Pads small fractions so they keep their position after the separator; "5:03"
                ' gives 3/60×100 = 5, padded to "05", so the result is 5.05 and not 5.5.
                If var.Trim.Length < pDecimalPlaces Then
                    var = var.PadLeft(pDecimalPlaces, "0"c)
                End If
                ' Rounding can reach a full hour: with 1 place, "1:59" gives 59/60×10 = 9.83, and
                ' CLng makes that 10. The leading "1" is split off, the text "1.0" is built, and
                ' adding Int("1") numerically carries it into the hour, giving 2.
                If CDbl(var) > 10 ^ pDecimalPlaces - 1 Then
                    lDec1 = var.Substring(0, 1)
                    var = var.Substring(1)
                    ' gs_DecimalSeperator is used so the built text parses under the current
                    ' culture's decimal separator.
                    var = strHours.Substring(0, strHours.IndexOf(":")) & gs_DecimalSeperator & var
                    var = var + Int(lDec1)
                Else
                    var = strHours.Substring(0, strHours.IndexOf(":")) & gs_DecimalSeperator & var
                End If
                If var.Contains(":") Then
                    var = var.Substring(0, var.IndexOf(":"))
                End If
                Return CType(var, Decimal)
            End If
        Catch ex As Exception
            ' Non-numeric hours or minutes, such as "a:bc", end here and yield 0 rather than an
            ' exception.
            Return 0
        Finally

        End Try


    End Function

    ''' <summary>
    ''' Converts decimal hours text back to "h:mm". The fractional digits are read as hundredths and
    ''' multiplied by 60. Example: "1.5" becomes "1.500", the digits "50" give 50/100×60 = 30, so
    ''' the result is "1:30". Whole numbers get ":00" appended ("2" becomes "2:00"). Empty input and
    ''' failures return Nothing.
    ''' </summary>
    Public Function gf_ConvertDecimalInToTime(ByVal strDecimal As String) As String
        '*******************************************************************************************
        ' DESCRIPTION: Convert Decimal Time to Hour/minutes
        ' PARAMETERS: strDecimal - String the determine the TimeString either with Colon(:) or Decimal Seperator(.)
        ' RETURNS: Time Value Format of strDecimal
        '*******************************************************************************************
        Dim var As String = Nothing
        Dim lDec As Double
        Dim lDec1 As String
        ' Padding with "00" makes the two-character Substring below safe. It also means only the
        ' first two fractional digits count, so "1.259" is treated as .25.
        If strDecimal.Contains(gs_DecimalSeperator) Then ' If there is . add 00 at the end
            strDecimal = strDecimal & "00"
        End If
        Try
            If strDecimal <> "" AndAlso Not strDecimal.Contains(gs_DecimalSeperator) Then
                Return strDecimal & ":00"
            End If
            ' For empty input, IndexOf returns -1 and the length test gives 0 − (−1) = 1, so this
            ' block is skipped and Nothing is returned.
            If Not strDecimal.Length - strDecimal.IndexOf(gs_DecimalSeperator) <= 1 Then
                lDec = CDbl(strDecimal.Substring(strDecimal.IndexOf(gs_DecimalSeperator) + 1, 2)) / 100 * 60
                var = CType(lDec, String)
                ' A one-character minute value gets a leading zero: "1.1" gives 10/100×60 = 6, so
                ' the result is "1:06".
                If var.Trim.Length = 1 Then
                    var = "0" & var
                End If
                If CDbl(var) > 99 Then
                    lDec1 = var.Substring(0, 1)
                    var = var.Substring(1)
                    var = Math.Round(CDbl(var), 0).ToString
                    If var.Length <= 1 Then
                        var = "0" & var
                    End If
                    var = strDecimal.Substring(0, strDecimal.IndexOf(gs_DecimalSeperator)) & ":" & var
                    var = var + Int(lDec1)
                Else
                    ' Minutes are rounded to whole numbers: "1.01" gives 0.6, which rounds to 1
                    ' and pads to "1:01". Math.Round rounds half to even, so 0.5 minutes becomes
                    ' 0.
                    var = Math.Round(CDbl(var), 0).ToString
                    If var.Length <= 1 Then
                        var = "0" & var
                    End If
                    var = strDecimal.Substring(0, strDecimal.IndexOf(gs_DecimalSeperator)) & ":" & var
                End If
                If var.Contains(gs_DecimalSeperator) Then
                    var = var.Substring(0, var.IndexOf(gs_DecimalSeperator))
                End If
                Return var
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Upserts one security-settings row keyed by ModuleID and EmployeeID. The SELECT, INSERT and
    ''' UPDATE texts are all built first; whether the SELECT finds a row decides which write runs.
    ''' LastUpdated is the current UTC time. Returns 0 on success and 1 on failure, with pStrErrMsg
    ''' set to the message and stack trace.
    ''' </summary>
    Public Function gf_setSecuritySettings(ByVal pModuleID As Integer, ByVal pEmpID As String, ByVal pStrSettings As String, ByRef pStrErrMsg As String) As Integer
        ' INPUT: pModuleID - ModuleID to processed, pEmpID 'EmployeeID pStrSettings - Settings to be stored, pStrErrMsg - Error MEssage
        '        on failure
        ' RETURN: 0 - on success, 1 - on failure
        ' PURPOSE: Security settings are stored in SecurityTable instead of the historical settings file.
        ' -------------------------------------------------------------
        Dim sSQL As String = ""
        Dim sSQL2 As String = ""
        Dim dbReader As IDataReader = Nothing
        Dim strTemp As String = ""

        '/* S E T   C O N N E C T I O N   S T R I N G */
        Call gp_cnGlobal(True)
        ' check for '|' and add one to the end if required
        If Not pStrSettings.EndsWith("|") Then
            ' The trailing pipe is what readers of this string, such as gp_IsBQSecurityOn, see at
            ' the end; "1|0" is stored as "1|0|".
            pStrSettings = pStrSettings & "|"
        End If
        ' Quotes are doubled after the pipe check and before any of the three statements embed
        ' these values.
        pEmpID = Replace(pEmpID, "'", "''")
        pStrSettings = Replace(pStrSettings, "'", "''")
        'SELECT Stmt to check if useid info is already there
        sSQL = "SELECT * FROM SecurityTable WHERE ModuleID="
        sSQL = sSQL & CStr(pModuleID)
        sSQL = sSQL & " AND EmployeeId='" & pEmpID & "'"
        sSQL2 = "INSERT INTO SecurityTable(ModuleID,EmployeeID,Settings,LastUpdated) VALUES("

        sSQL2 = sSQL2 & CStr(pModuleID) & ",'"

        'VALUES stmt.
        sSQL2 = sSQL2 & pEmpID & "','"
        sSQL2 = sSQL2 & pStrSettings & "'"
        Try
            ' SQL Server receives LastUpdated as a quoted ISO date string; other providers get the
            ' unquoted numeric value from gf_GetDecimalDate.
            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                sSQL2 = sSQL2 & ",'" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
            Else
                sSQL2 = sSQL2 & "," & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
            End If
            sSQL2 = sSQL2 & ")"
        Catch ex As Exception

        End Try

        'UPDATE STMT. Add lastUpdated field to SQL Update

        strTemp = "UPDATE SecurityTable SET Settings='"
        Try
            strTemp = strTemp & pStrSettings & "'"
            'GET DATA TYPE STRING. LastUpdated When using SQL as it's got to convert to LongDate it got an error
            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                strTemp = strTemp & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
            Else
                strTemp = strTemp & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
            End If
            strTemp = strTemp & " WHERE EmployeeId='"
        Catch ex As Exception

        End Try
        ' The WHERE clause matches the SELECT's key, so the UPDATE touches only the row that was
        ' found.
        strTemp = strTemp & pEmpID & "' AND ModuleID="
        strTemp = strTemp & CStr(pModuleID) & ""
        'Return code for success or failure
        'sTemp is the SQL statement string and sSql2 is the insert string and sSQL is the  select stmt to check for previous stored data 
        Try
            ' A row returned for this module and employee means an update; no row means an insert.
            dbReader = gf_ExecuteReader(sSQL, DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            'MEMO: Insert into the table the Settings String. Checks first if it has not been inserted before.
            If dbReader.Read = True Then ' Update table
                ' The reader is closed before the write runs on the same connection, because an
                ' OleDb connection with an open data reader cannot run another command.
                gp_CloseReader(dbReader)
                Try
                    gf_ExecuteQuery(DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection), strTemp)
                    gf_setSecuritySettings = 0
                Catch ex As Exception
                    gf_setSecuritySettings = 1
                    pStrErrMsg = CStr(ex.Message) & vbNewLine & "(" & CStr(ex.StackTrace) & ")" & vbNewLine
                End Try

            Else ' INSERT into table
                gp_CloseReader(dbReader)
                Try
                    gf_ExecuteQuery(DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL2)
                    gf_setSecuritySettings = 0
                Catch ex As Exception
                    gf_setSecuritySettings = 1
                    pStrErrMsg = CStr(ex.Message) & vbNewLine & "(" & CStr(ex.StackTrace) & ")" & vbNewLine

                End Try


            End If
        Catch ex As Exception
            ' This outer handler covers failures of the SELECT itself; the result is 1 with the
            ' same message format, and the exception is also passed to the handler.
            pStrErrMsg = CStr(ex.Message) & vbNewLine & "(" & CStr(ex.StackTrace) & ")" & vbNewLine
            gf_setSecuritySettings = 1
            Call gp_ExceptionHandler(ex, "True")
        Finally
            ' The Finally block closes the reader on every path, including when the SELECT or Read
            ' throws before either branch closes it.
            Call gp_CloseReader(dbReader)
        End Try

    End Function
    ''' <summary>
    ''' Copies the current culture's number, currency and date formats into session keys so pages
    ''' share one snapshot. Example for en-US: NumberFormat "0.00", CurrencyFormat "$0.00",
    ''' ShortDateTimePattern "M/d/yyyy h:mm tt", cultureSetting "UNITED STATES".
    ''' </summary>
    Public Sub gp_SetCultureSessions()
        HttpContext.Current.Session("cultureSetting") = RegionInfo.CurrentRegion.DisplayName.ToString.ToUpper
        HttpContext.Current.Session("currencyDecimalSeparator") = CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator.ToString
        HttpContext.Current.Session("CurrencySymbol") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol.ToString
        HttpContext.Current.Session("CurrencyGroupSeparator") = CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator.ToString
        HttpContext.Current.Session("CurrencyFormat") = ""
        HttpContext.Current.Session("NumberFormat") = ""
        ' NumberFormat is built as "0", then the currency decimal separator, then one "0" per
        ' currency decimal digit.
        HttpContext.Current.Session("NumberFormat") = "0" & HttpContext.Current.Session("currencyDecimalSeparator")
        Dim i As Short
        ' With CurrencyDecimalDigits = 0 the loop runs zero times and NumberFormat stays "0"
        ' followed by the separator alone.
        For i = 0 To CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits - 1
            HttpContext.Current.Session("NumberFormat") = HttpContext.Current.Session("NumberFormat") & "0"
        Next
        ' CurrencyFormat is derived from NumberFormat, so it must be assigned after the loop has
        ' finished.
        HttpContext.Current.Session("CurrencyFormat") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & HttpContext.Current.Session("NumberFormat")
        HttpContext.Current.Session("ShortDateTimePattern") = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & " " & CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern
    End Sub

    ''' <summary>
    ''' Normalises localized number text to a plain "." decimal using the module-level
    ''' gs_decCurrSym, gs_decGroupSep and gs_decChar. The group separator is removed before the
    ''' decimal character is replaced, so where the group separator is "." the newly inserted "."
    ''' survives. Example: "1.234,56" becomes "1234.56".
    ''' </summary>
    Public Function gf_ConvertNumToUSDecimal(ByVal objNumValue As String) As String
        'Note: Replaces all Currency Symbol, Group Separator, Decimal Character with 'Nothing'
        '      And Changes the Decimal Character if default is not '.' to '.'
        'Input:  Number in any format (e.g. 678.987,00 ; 678د.إ.987;00)
        'Return: Only the number with valid US decimal (e.g. 678987.00)

        Dim ret As String

        If objNumValue = "" Then
            ret = ""
        Else
            ret = objNumValue.Replace(gs_decCurrSym, "").Replace(gs_decGroupSep, "").Replace(gs_decChar, ".")
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Only "." is replaced, so the input must contain no group separators. Example with "," as
    ''' gs_decChar: "1234.56" becomes "1234,56".
    ''' </summary>
    Public Function gf_ConvertUSNumToGlobalDecimal(ByVal objNumValue As String) As String
        'Note: Changes the Decimal Character in US Format(.) from your locale decimal character
        '      Cultures where decimal character is used instead of (,)
        'Arguments:  objNumValue - Number with US Decimal Character 
        'Returns:   Number with Local Decimal Separator Character
        '           Nothing - if value passed is nothing
        'Assumptions:
        '         All data is passed to this fucntion should be converted already to US Format
        '* gf_AppendSQLEditItem
        '* vBC - all queries
        '* gp_LoadData - QueryLoc

        Dim ret As String

        If objNumValue = "" Then
            ret = ""
        Else
            ret = objNumValue.Replace(".", gs_decChar)

        End If

        Return ret
    End Function


    ''' <summary>
    ''' Builds one "Field = literal" item for an UPDATE SET list, formatting the value by pDataType.
    ''' Jet and other providers get different literal syntax. Any empty value becomes NULL, e.g.
    ''' "Name = NULL". An unrecognised type is treated as a string: it is passed through
    ''' gf_CleanString and quoted.
    ''' </summary>
    Public Function gf_AppendSQLUpdateString(ByVal pFieldName As String, ByVal pValue As String, Optional ByVal pDataType As String = "String", Optional ByVal pDataProvider As String = "JET") As String

        Dim SNewData As String = ""
        Dim strCurNum As String

        SNewData = pValue

        Select Case pDataType.ToLower
            Case "guid"     'GUID data type
                If SNewData = "" Then
                    SNewData = "NULL"
                ElseIf pDataProvider = "JET" Then
                    ' Jet wants GUIDs as {guid {...}}; other providers get the braced GUID as a
                    ' quoted string.
                    SNewData = "{guid {" & SNewData & "}}"

                Else
                    SNewData = "'{" & SNewData & "}'"
                End If

            Case "number"

                If SNewData = "" Then
                    SNewData = "NULL"
                Else
                    strCurNum = ""

                    'Cast Value into gf_ConvertUSNumToGlobalDecimal (US decimal value)
                    strCurNum = CStr(CDec(gf_ConvertUSNumToGlobalDecimal(SNewData)))

                    If IsNumeric(strCurNum) Then

                        'Cast strCurNum into gf_ConvertNumToUSDecimal (US decimal value)
                        strCurNum = gf_ConvertNumToUSDecimal(strCurNum)

                        SNewData = "" & strCurNum & ""
                    Else
                        SNewData = ""
                        ' Jumping to Exit_Function skips the field-name prefix, so the caller gets
                        ' an empty string rather than a "Field = ..." item.
                        GoTo Exit_Function

                    End If

                End If

            Case "currency"
                If SNewData = "" Then
                    SNewData = "NULL"
                Else
                    ' FormatNumber fixes two decimals with grouping off, so no group separators
                    ' reach the SQL. With leading-digit off, 0.5 becomes ".50".
                    SNewData = gf_ConvertNumToUSDecimal(FormatNumber(CDec(gf_ConvertUSNumToGlobalDecimal(SNewData)), 2, False, False, False))
                End If

            Case "date" ' Date dattype supports LongDate
                ' A field named LastUpdated, matched without regard to case, always gets the
                ' current UTC time, whatever pValue held.
                If pFieldName.ToLower = "lastupdated" Then
                    SNewData = MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True)
                End If
                If SNewData = "" Then
                    SNewData = "NULL"
                Else
                    If pDataProvider = "JET" Then
                        ' Jet date literals are wrapped in #...#; other providers receive the date
                        ' as a quoted string.
                        SNewData = "#" & SNewData & "#"

                    Else
                        SNewData = "'" & SNewData & "'"
                    End If
                End If

            Case Else 'Default: String data type
                If SNewData = "" Then
                    SNewData = "NULL"      ' No Record
                Else
                    SNewData = gf_CleanString(SNewData)
                    SNewData = "'" & SNewData & "'"
                End If
        End Select

        SNewData = pFieldName & " = " & SNewData
Exit_Function:
        Return SNewData

    End Function


    ''' <summary>
    ''' Insert counterpart of gf_AppendSQLUpdateString: it returns only the literal for a VALUES
    ''' list, with no field name and no LastUpdated override. Empty values become NULL. Non-numeric
    ''' "number" input yields "" here instead of jumping out.
    ''' </summary>
    Public Function gf_AppendSQLInsertString(ByVal pValue As String, Optional ByVal pDataType As String = "String", Optional ByVal pDataProvider As String = "JET") As String
        '********************************************************************************
        ' Description:  Change pValue to Specific Data Type.
        ' Parameters:   Value to be changed to pDataType.
        ' Returns:      string
        '********************************************************************************

        Dim sNewData As String = ""
        Dim strCurNum As String

        sNewData = pValue

        Select Case pDataType.ToLower
            Case "guid"     'GUID data type
                If sNewData = "" Then
                    sNewData = "NULL"
                ElseIf pDataProvider = "JET" Then
                    sNewData = "{guid {" & sNewData & "}}"

                Else
                    sNewData = "'{" & sNewData & "}'"

                End If

            Case "number" '[# added: case to change Number Format to US Dec]
                If sNewData = "" Then
                    sNewData = "NULL"
                Else
                    strCurNum = ""

                    strCurNum = CStr(CDec(gf_ConvertUSNumToGlobalDecimal(sNewData)))

                    If IsNumeric(strCurNum) Then

                        'Cast strCurNum into gf_ConvertNumToUSDecimal (US decimal value)
                        strCurNum = gf_ConvertNumToUSDecimal(strCurNum)

                        sNewData = "" & strCurNum & ""
                    Else
                        sNewData = ""

                    End If

                End If

            Case "currency"
                If sNewData = "" Then
                    sNewData = "NULL"
                Else
                    sNewData = gf_ConvertNumToUSDecimal(FormatNumber(CDec(gf_ConvertUSNumToGlobalDecimal(sNewData)), 2, False, False, False))
                End If


            Case "date", "date2"
                If sNewData = "" Then
                    sNewData = "NULL"
                Else
                    If pDataType.ToLower = "date2" Then

                        ' "date2" parses the text with CDate under the current culture, shifts it
                        ' to UTC and rewrites it in a fixed culture-independent format. For
                        ' example, 10:00 local in a UTC+2 zone is written as 08:00. Plain "date"
                        ' values pass through unchanged apart from the delimiters below.
                        sNewData = System.TimeZone.CurrentTimeZone.ToUniversalTime(CDate(sNewData)).ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture)

                    End If
                    If pDataProvider = "JET" Then
                        sNewData = "#" & sNewData & "#"
                    Else
                        sNewData = "'" & sNewData & "'"
                    End If
                End If


            Case Else 'Default: String data type
                If sNewData = "" Then
                    sNewData = "NULL"      ' No Record
                Else
                    sNewData = gf_CleanString(sNewData)
                    sNewData = "'" & sNewData & "'"
                End If
        End Select
        ' The caller places this literal in the VALUES list at the position of its column.
        Return sNewData

    End Function
End Module
