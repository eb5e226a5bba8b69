' Sets up a web user's session after login and provides shared helpers that read and write that
' session. gf_DoPostLoginWork loads ini and database settings into HttpContext.Current.Session. It
' then checks licence, web user and password in turn. On success it calls
' gp_SetSecuritySessionVariables, which sets every permission flag to True and records through
' gp_IsBQSecurityOn whether per-user security loaders should run afterwards. The remaining
' functions compute a project's retainer balance, map the configured first weekday to a number,
' convert between "h:mm" and decimal hours using gs_DecimalSeperator, and insert or update a
' SecurityTable row; all rely on a live request session and on Option Strict Off letting strings
' take part in arithmetic.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Linq
Imports System.Globalization
Imports System.Web

Partial Public Module mdlGProc


    ''' <summary>
    ''' Separator written between whole hours and the fraction by gf_ConvertTimeInToDecimal and
    ''' searched for by gf_ConvertDecimalInToTime. Nothing here assigns it, so it must be set before
    ''' either runs, and it must match the separator that CDec and CDbl expect under the current
    ''' culture.
    ''' </summary>
    Public gs_DecimalSeperator As String

    ''' <summary>
    ''' Records in gb_SecurityOn whether security is enabled, then writes every permission key the
    ''' pages use into the session as True. In gf_DoPostLoginWork the per-user loaders run after
    ''' this and only when gb_SecurityOn is True, so with security off everything stays allowed. A
    ''' new permission key added here gets a True default for every user.
    ''' </summary>
    Public Sub gp_SetSecuritySessionVariables() 'Added to simplify use of Security variables
        'gs_SecurityOn
        HttpContext.Current.Session("gb_SecurityOn") = gp_IsBQSecurityOn()

        'These variable should have been defined in ResolveSecurityLevel  sub - in earlier Version  of classic
        'If this variable is not defined then defered others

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

        'Setting from BQ Module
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

        'SetReportSecurity()  sub in SecurityObject Class
        HttpContext.Current.Session("giAllowRead") = True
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
        HttpContext.Current.Session("MainSecurity_PROJECTJOURNAL") = True
        HttpContext.Current.Session("MainSecurity_CHARTOFACCOUNTS") = True

        'In Main form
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

        'BQ2009 Settings
        HttpContext.Current.Session("MainSecurity_CurrencyMultiplier") = True
        HttpContext.Current.Session("MainSecurity_ToDoTask") = True
        HttpContext.Current.Session("MainSecurity_WorkFlow") = True
        HttpContext.Current.Session("MainSecurity_RetainerHistory") = True

        'BQ2011
        HttpContext.Current.Session("MainSecurity_Credit_Memo") = True
        HttpContext.Current.Session("MainSecurity_Assign") = True
        HttpContext.Current.Session("MainSecurity_AutoComplete") = True

        'BQ2015
        HttpContext.Current.Session("MainSecurity_ProjectCenter") = True
        HttpContext.Current.Session("MainSecurity_Collection") = True
        HttpContext.Current.Session("MainSecurity_Dashboard") = True
        HttpContext.Current.Session("MainSecurity_Class") = True


    End Sub

    ''' <summary>
    ''' Reads the settings string stored for module 0 under "SUPERVISOR" and treats security as on
    ''' only when its first character is the digit 1. Example: "1|..." gives True; "0|...", "" or a
    ''' string starting with "x" give False, because CShort throws for "x" and the Catch substitutes
    ''' 0.
    ''' </summary>
    Public Function gp_IsBQSecurityOn() As Boolean

        Dim iTmp As Short
        Dim sTmp As String

        ' Uses Session("cnGlobal"), so the session connection must already exist;
        ' gf_DoPostLoginWork calls this only after gp_cnGlobal(True).
        sTmp = gf_GetSecuritySettings(0, CStr("SUPERVISOR"), HttpContext.Current.Session("cnGlobal"), True, False)

        If sTmp <> "" Then
            Try
                iTmp = CShort(Left(sTmp, 1))
            Catch
                iTmp = 0
            End Try

            If iTmp = 1 Then
                gp_IsBQSecurityOn = True
            Else
                gp_IsBQSecurityOn = False
            End If
        Else
            gp_IsBQSecurityOn = False
        End If

    End Function

    ''' <summary>
    ''' Returns the message to show the user, starting from "" for success. Settings are loaded
    ''' first, then three nested checks run: licence, known web user, password. The first check that
    ''' returns False stops the rest, and only the logon-log branch puts text into the result, taken
    ''' from Session("gsMessage").
    ''' </summary>
    Public Function gf_DoPostLoginWork(pUserID As String, pPassword As String, pUserHostName As String) As String

        Dim sTmp As String
        Dim sErrMsg As String
        Dim sSettingPath As String
        Dim dsTmp As DataSet

        '*************************************************************
        'Performs post login work as per old main form
        '*************************************************************----

        gf_DoPostLoginWork = "" 'Assume OK

        ' The ini file lives in a Setting folder one level above the current request's folder, so
        ' the path depends on the page that calls this. Every later ff_GetSettings call reads the
        ' path back from the session rather than rebuilding it.
        sSettingPath = HttpContext.Current.Server.MapPath("..") & "\Setting\BQWEBIS2015.ini"
        HttpContext.Current.Session("gs_SettingPath") = sSettingPath

        HttpContext.Current.Session("ID") = HttpContext.Current.Session.SessionID

        'Retreives BQ System settings
        'get if BQ security is on or off
        HttpContext.Current.Session("gb_SecurityOn") = False

        'Initialise Globalisation
        gp_InitializeGlobilization()

        'Get BQAPPMODE from ini file
        sTmp = CStr(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "BQAPPMODE", HttpContext.Current.Session("gs_SettingPath")))
        HttpContext.Current.Session("BQAppMode") = sTmp

        'Get NOOFAJAXRECORDS from ini file
        sTmp = CStr(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "NOOFAJAXRECORDS", HttpContext.Current.Session("gs_SettingPath")))
        HttpContext.Current.Session("NOOFAJAXRECORDS") = sTmp
        ' A missing or blank NOOFAJAXRECORDS gives 29. The stored value is then an Integer rather
        ' than the string read from the file.
        If HttpContext.Current.Session("NOOFAJAXRECORDS") = "" Then HttpContext.Current.Session("NOOFAJAXRECORDS") = 29
        'Get DataProvider from ini file
        sTmp = CStr(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataProvider", HttpContext.Current.Session("gs_SettingPath")))
        HttpContext.Current.Session("gs_DataProvider") = sTmp
        'Get Database name from ini file
        sTmp = CStr(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DBName", HttpContext.Current.Session("gs_SettingPath")))
        HttpContext.Current.Session("DBName") = sTmp
        'Get InitialCatalog from ini file
        sTmp = CStr(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "InitialCatalog", HttpContext.Current.Session("gs_SettingPath")))
        HttpContext.Current.Session("gs_InitialCatalog") = sTmp

        'get client machine IP Address
        HttpContext.Current.Session("gs_ClientIPAddress") = gf_GetClientIPAddress()

        ' Must come before the first query, since every query below passes Session("cnGlobal").
        gp_cnGlobal(True)

        'Get closing date
        Try
            ' When no company row has a closing date, MAX returns blank and 1 Jan 1900 is stored.
            ' Any failure, including a Nothing result whose Trim throws, is swallowed and leaves
            ' gs_ClosingDate as it was.
            sTmp = gf_ExecuteQueryScalar("SELECT MAX(ClosingDate) FROM Company", HttpContext.Current.Session("cnGlobal"))
            If sTmp.Trim <> "" Then
                HttpContext.Current.Session("gs_ClosingDate") = CDate(sTmp)
            Else
                HttpContext.Current.Session("gs_ClosingDate") = gf_ConvertDateToString("1", "1", "1900")
            End If
        Catch
        End Try

        ' Setting 0 before the Try ensures DisplayExceptions holds 0 even if reading the ini
        ' throws. The ShowErrors text replaces it only when non-blank.
        HttpContext.Current.Session("DisplayExceptions") = 0
        Try
            sTmp = CStr(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ShowErrors", HttpContext.Current.Session("gs_SettingPath")))
            If sTmp.Trim <> "" Then
                HttpContext.Current.Session("DisplayExceptions") = sTmp
            Else
                HttpContext.Current.Session("DisplayExceptions") = 0
            End If
        Catch
        End Try

        ' Same pattern: 0 stays unless BQSTable holds a non-blank value for this parameter, and a
        ' failed query leaves the 0 in place.
        HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = 0
        Try
            sTmp = gf_ExecuteQueryScalar("SELECT ParamValue FROM BQSTable WHERE ParamName ='BQWS2009_TURN_OFF_SAVEUPDATE_MESSAGE';", HttpContext.Current.Session("cnGlobal"))
            If sTmp.Trim <> "" Then
                HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = sTmp
            End If
        Catch
            'Do nothing
        End Try
        HttpContext.Current.Session("LinkedFilePath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "FileAttachmentPath", HttpContext.Current.Session("gs_SettingPath")) 'Added for BQ2009
        'For simplicity let me assume that logs are always on web server
        HttpContext.Current.Session("LogFilePath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", HttpContext.Current.Session("gs_SettingPath"))

        ' Culture sessions are set before the licence and user checks, so they exist even when
        ' login is refused.
        gp_SetCultureSessions()

        'Check if copy is licenced
        sTmp = ""
        sErrMsg = ""
        ' sTmp and sErrMsg are handed to the checks. Neither one is copied into the function's
        ' result.
        If gf_IsRegistered(sTmp, sErrMsg) = True Then

            'Check if the User Name and password are known in the database
            If gf_IsWebUser(pUserID, sErrMsg) = True Then

                'check password
                If gf_IsValidBQPassword(pUserID, pPassword, sErrMsg) = True Then

                    ' At this point flags default to True. The four loaders below run afterwards
                    ' and can therefore replace those defaults; they read the user from
                    ' Session("gs_UserID"), not from pUserID.
                    gp_SetSecuritySessionVariables()
                    If HttpContext.Current.Session("gb_SecurityOn") = True Then
                        gp_GetMainSecurity(HttpContext.Current.Session("gs_UserID").ToString)
                        gp_GetStandardReportsSecurity(HttpContext.Current.Session("gs_UserID").ToString)
                        gp_getOtherUserSecurity(HttpContext.Current.Session("gs_UserID").ToString)
                        gf_GetSystemSettingUserSecurity(HttpContext.Current.Session("gs_UserID").ToString)
                    End If

                    gp_GetWebiSettings() 'Enable for WEBIS

                    gp_SetDecFormat()

                    'get custom labels for BQ function
                    gp_GetCustomLabels()
                    'Get the activities
                    gp_GetCustomActivities()

                    'start the program log info if needed
                    If gf_UserLog(HttpContext.Current.Session("gs_UserID"), "LOGON") = True Or HttpContext.Current.Session("InEvalMode") = True Then

                        ' The If above joins its tests with Or rather than OrElse, so gf_UserLog
                        ' is called for "LOGON" even in evaluation mode. A failure to write the
                        ' event log is swallowed, so it cannot turn a successful login into an
                        ' error.
                        Try
                            WriteToEventLogFile(System.Web.HttpContext.Current.Session("gs_UserID").ToString, "Login", "Logged In", Trim(System.Web.HttpContext.Current.Session("gs_CoName") & "") & " -- " & System.Web.HttpContext.Current.Request.PhysicalApplicationPath & " (" & System.Web.HttpContext.Current.Session("gs_UserID").ToString & ")")
                        Catch ex As Exception
                        End Try

                    Else

                        ' This branch refuses the login: the session message becomes the result,
                        ' and the stored user ID and password are blanked.
                        gf_DoPostLoginWork = HttpContext.Current.Session("gsMessage")
                        HttpContext.Current.Session("gs_UserID") = ""
                        HttpContext.Current.Session("gs_UserPassword") = ""

                    End If

                End If

            End If

        End If

    End Function

    ''' <summary>
    ''' Returns the retainer left for a project: retainer payments received, minus retainer already
    ''' applied to invoices, minus billable time not yet billed. Example: payments 1000, applied
    ''' 400, unbilled 5 h at 50 gives 1000 − 400 − 250 = 350. After an exception gp_ExceptionHandler
    ''' runs and the function falls through, returning 0.
    ''' </summary>
    Public Function gp_CheckRetainer(project As String) As Double

        Dim TRetainer As Double
        Dim TRetainerApplied As Double
        Dim PRetainerUsed As Double
        Dim VRetainerLeft As Double
        Dim sSQL As String

        Try


            sSQL = "SELECT Sum(Payment.PayAmt) AS SumOfPayAmt " 'Replaced SortTotRetainer query
            sSQL = sSQL & "FROM [TransactionTable] INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ' Quotes in the project ID are doubled so the value stays inside the SQL literal; the
            ' same is done in the two later queries.
            sSQL = sSQL & "WHERE TransactionTable.ProjectID ='" & Replace(project, "'", "''") & "' "
            ' PayRetainer = -1 matches a True flag stored as -1, so only payments marked as
            ' retainer are summed.
            sSQL = sSQL & "AND Payment.PayRetainer=-1;"

            TRetainer = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"), "Double")

            sSQL = "SELECT Sum(TransactionTable.InvRetainerAmtApplied) AS RetAmtApplied "
            sSQL = sSQL & "From TransactionTable "
            sSQL = sSQL & "Where (TransactionTable.InvRetainerAmtApplied <> 0) "
            sSQL = sSQL & "AND (TransactionTable.ProjectID ='" & Replace(project, "'", "''") & "') "
            ' With the WHERE limited to one project, the GROUP BY yields at most one row.
            sSQL = sSQL & "GROUP BY TransactionTable.ProjectID;"

            TRetainerApplied = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"), "Double")

            ' The subtraction is done in Decimal to avoid binary rounding before the result is
            ' stored back in a Double.
            PRetainerUsed = CDec(TRetainer) - CDec(TRetainerApplied)

            VRetainerLeft = PRetainerUsed
            sSQL = "SELECT SUM(TEHours*TEBillRate) as Amount FROM TimeEntry "
            sSQL = sSQL & "WHERE (TEBill = -1) AND (ProjectID = '" & Replace(project, "'", "''") & "') "
            ' Only time marked billable (TEBill = -1) whose status is 'N', NULL or blank counts as
            ' unbilled and reduces the balance.
            sSQL = sSQL & "AND ((TEBillStatus = 'N') OR (TEBillStatus IS NULL) OR (TEBillStatus = ''));"

            Dim varTemp As Double = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"), "Double")

            ' FormatCurrency rounds to Session("No_Decimals") places. Its string result is
            ' converted back to Double implicitly because Option Strict is Off.
            VRetainerLeft = FormatCurrency(CDec(PRetainerUsed) - CDec(varTemp), HttpContext.Current.Session("No_Decimals"))

            Return VRetainerLeft

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try



    End Function

    ''' <summary>
    ''' Maps the stored week-begin day name to 1–7, in the order of the current culture's DayNames,
    ''' and stores the same number as text in Session("FirstDayOfWeek"). Example: in an English
    ''' culture "Monday" matches DayNames(1) and gives 2. A name matching DayNames(0), or no entry
    ''' at all, gives 1; integers assigned to the String result become "1" to "7".
    ''' </summary>
    Public Function gf_ConvertWeekDayToNumber(WeekDay As String) As String

        Dim strWeekDay As String = ""
        Dim Tweekday As String = ""
        Dim FullWeekdName As String() = CultureInfo.CurrentCulture.DateTimeFormat.DayNames

        ' DayNames(0) is passed as the default, and a blank result is also replaced by
        ' DayNames(0), so an unset value always ends at 1.
        strWeekDay = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, "")

        If Trim(strWeekDay) = "" Then
            Tweekday = FullWeekdName(0)
        Else
            Tweekday = strWeekDay
        End If

        gf_ConvertWeekDayToNumber = 1
        ' Both sides are lowercased, so "MONDAY" and "monday" match alike; the first matching Case
        ' wins.
        Select Case Tweekday.ToLower
            Case FullWeekdName(1).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "2"
                gf_ConvertWeekDayToNumber = 2
            Case FullWeekdName(2).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "3"
                gf_ConvertWeekDayToNumber = 3
            Case FullWeekdName(3).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "4"
                gf_ConvertWeekDayToNumber = 4
            Case FullWeekdName(4).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "5"
                gf_ConvertWeekDayToNumber = 5
            Case FullWeekdName(5).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "6"
                gf_ConvertWeekDayToNumber = 6
            Case FullWeekdName(6).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "7"
                gf_ConvertWeekDayToNumber = 7
            Case Else
                HttpContext.Current.Session("FirstDayOfWeek") = "1"
        End Select

    End Function

    ''' <summary>
    ''' Converts "h:mm" to decimal hours. Input with no colon, such as "7.5", is read as decimal
    ''' hours; empty input returns 0. Nothing throws before the Try is reached.
    ''' </summary>
    Public Function gf_ConvertTimeInToDecimal(strHours As String, Optional ByVal pDecimalPlaces As Short = 2) As Decimal

        Dim lngHoursMinutes As Long

        If strHours.Contains(":") Then
            ' Appending "00" ensures two characters follow the colon, so "7:" reads as 0 minutes
            ' and "7:3" as 30. Exactly two minute digits are taken, so "7:305" is also read as 30
            ' minutes.
            strHours = strHours & "00"
        End If
        Try
            If Not strHours.Contains(":") Then
                ' Without a colon the text is parsed as a decimal under the current culture; text
                ' such as "abc" throws and the Catch returns 0.
                Return CType(strHours, Decimal)
            End If

            If strHours.Length - strHours.IndexOf(":") > 1 Then

                ' Minutes become a scaled fraction of an hour. With two places, "30" gives
                ' 30/60×100 = 50, and "05" gives 8.33, which CLng rounds to 8.
                lngHoursMinutes = CLng((strHours.Substring(strHours.IndexOf(":") + 1, 2) / 60) * (10 ^ pDecimalPlaces))

                Dim DEC_Sep_Mask_SysHrs As String = lngHoursMinutes

                'Pad with 00/000 in front
                If DEC_Sep_Mask_SysHrs.Trim.Length < pDecimalPlaces Then
                    ' Padding keeps the fraction's leading zero: 8 becomes "08", so "7:05" yields
                    ' 7.08 and not 7.8.
                    DEC_Sep_Mask_SysHrs = DEC_Sep_Mask_SysHrs.PadLeft(pDecimalPlaces, "0")
                End If

                Dim iInt As String


                ' A scaled value above 10^p − 1 (99 for two places) means 60 minutes or more:
                ' "7:60" gives 100 and "7:90" gives 150.
                If CDbl(DEC_Sep_Mask_SysHrs) > CDbl((10 ^ pDecimalPlaces) - 1) Then

                    ' The leading digit is split off as a carried hour, and the remaining digits
                    ' become the fraction.
                    iInt = DEC_Sep_Mask_SysHrs.Substring(0, 1)

                    DEC_Sep_Mask_SysHrs = DEC_Sep_Mask_SysHrs.Substring(1)
                    DEC_Sep_Mask_SysHrs = strHours.Substring(0, strHours.IndexOf(":")) & gs_DecimalSeperator & DEC_Sep_Mask_SysHrs

                    ' With a String and a number, + adds numerically under Option Strict Off. With
                    ' a "." separator, "7.00" + 1 gives 8 and "7.50" + 1 gives 8.5.
                    DEC_Sep_Mask_SysHrs = DEC_Sep_Mask_SysHrs + Int(iInt)

                Else
                    ' Usual path: "7:30" becomes "7", the separator, then "50", which CDec reads
                    ' as 7.5.
                    DEC_Sep_Mask_SysHrs = strHours.Substring(0, strHours.IndexOf(":")) & gs_DecimalSeperator & DEC_Sep_Mask_SysHrs
                End If

                If DEC_Sep_Mask_SysHrs.Contains(":") Then
                    DEC_Sep_Mask_SysHrs = DEC_Sep_Mask_SysHrs.Substring(0, DEC_Sep_Mask_SysHrs.IndexOf(":"))   'if unable to find ":", should get entire string.
                End If
                ' CDec parses with the current culture, so a gs_DecimalSeperator that differs from
                ' the culture's separator changes or breaks the result.
                gf_ConvertTimeInToDecimal = CDec(DEC_Sep_Mask_SysHrs)
            End If

        Catch ex As Exception
            gf_ConvertTimeInToDecimal = 0
        Finally

        End Try

    End Function
    '-----------------------
    '-----------------------
    'Convert Decimal to time
    '-----------------------
    '-----------------------
    Public Function gf_ConvertDecimalInToTime(ByVal strDecimal As String) As String

        Dim dblTime As Double
        Dim strTime As String = Nothing

        ' Converts decimal hours to "h:mm". Appending "00" lets "7.5" read as 50 hundredths, which
        ' is 30 minutes. Only two digits after the separator are used, so "7.999" becomes 7:59.
        ' Input with no separator, such as "8", gives "8:00". Empty input returns Nothing.
        If strDecimal.Contains(gs_DecimalSeperator) Then
            strDecimal = strDecimal & "00"
        End If

        ' The Contains test above runs outside the Try, so a Nothing strDecimal or
        ' gs_DecimalSeperator throws to the caller instead of returning Nothing.
        Try
            If strDecimal <> "" AndAlso Not strDecimal.Contains(gs_DecimalSeperator) Then
                Return strDecimal & ":00"
            End If

            If strDecimal.Length - strDecimal.IndexOf(gs_DecimalSeperator) > 1 Then

                ' The two digits after the separator are hundredths of an hour, and multiplying by
                ' 60 gives minutes: "33" gives 19.8 and "05" gives 3.
                dblTime = (strDecimal.Substring(strDecimal.IndexOf(gs_DecimalSeperator) + 1, 2) / 100) * 60

                strTime = dblTime

                If strTime.Trim.Length = 1 Then
                    strTime = "0" & strTime
                End If

                Dim iInt As String

                'If 60, add to hours
                If CDbl(strTime) > 99 Then
                    iInt = strTime.Substring(0, 1)
                    strTime = strTime.Substring(1)
                    strTime = Math.Round(CDbl(strTime), 0).ToString
                    If strTime.Length <= 1 Then
                        strTime = "0" & strTime
                    End If

                    strTime = strDecimal.Substring(0, strDecimal.IndexOf(gs_DecimalSeperator)) & ":" & strTime
                    strTime = strTime + Int(iInt)

                Else
                    ' Minutes are rounded to whole numbers and single digits are zero-padded. So
                    ' "7.33" becomes "7:20", and "7.05" becomes "7:03".
                    strTime = Math.Round(CDbl(strTime), 0).ToString
                    If strTime.Length <= 1 Then
                        strTime = "0" & strTime
                    End If


                    strTime = strDecimal.Substring(0, strDecimal.IndexOf(gs_DecimalSeperator)) & ":" & strTime
                End If

                If strTime.Contains(gs_DecimalSeperator) Then
                    strTime = strTime.Substring(0, strTime.IndexOf(gs_DecimalSeperator))
                End If
                gf_ConvertDecimalInToTime = CStr(strTime)
            Else
                gf_ConvertDecimalInToTime = Nothing
            End If
        Catch ex As Exception
            gf_ConvertDecimalInToTime = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Saves one module's settings string for one employee, updating the SecurityTable row if the
    ''' pair already exists and inserting one otherwise. Returns 0 on success and 1 on failure;
    ''' pStrErrMsg receives the message and stack trace only on failure. LastUpdated is the current
    ''' time converted to UTC.
    ''' </summary>
    Public Function gf_setSecuritySettings(pModuleID As Integer, pEmpID As String, pStrSettings As String, ByRef pStrErrMsg As String) As Integer

        'pModuleID = Module ID from Lists Table
        'pEmpID = Employee ID
        'pStrSettings =  the string holding the settings (same setting as Main form when app specific)
        'pStrErrMsg = the provided variable to store the error message used when a False result is returned 
        '             default value should be vbNullstring

        Dim rsData As IDataReader = Nothing
        Dim strSelect As String = ""
        Dim strInsert As String = ""
        Dim strUpdate As String = ""

        ' Called before the reader opens, because every statement below runs on
        ' Session("cnGlobal").
        gp_cnGlobal(True)

        'Make sure the settings end with the separator
        If Not pStrSettings.EndsWith("|") Then
            ' The trailing "|" is added only when missing: "1|0|1" is stored as "1|0|1|", and a
            ' string that already ends in "|" is stored unchanged.
            pStrSettings = pStrSettings + "|"
        End If

        'Define the select SQL string to pin point the specified security settings
        strSelect = "SELECT * FROM SecurityTable WHERE ModuleID="
        strSelect = strSelect & CStr(pModuleID)
        ' ModuleID is an Integer and is placed unquoted; the employee ID is quoted with its quotes
        ' doubled. The update below uses the same pair as its key.
        strSelect = strSelect + " AND EmployeeId='" + Replace(pEmpID, "'", "''") + "'"

        'Define the insert SQL string to future hold the specified security settings
        strInsert = "INSERT INTO SecurityTable(ModuleID,EmployeeID,Settings,LastUpdated) VALUES("
        strInsert = strInsert & CStr(pModuleID) + ",'"
        strInsert = strInsert + Replace(pEmpID, "'", "''") + "','"
        strInsert = strInsert + Replace(pStrSettings, "'", "''") + "'"

        Try
            ' The "SQL" provider (compared case-insensitively) gets a quoted ISO date. Any other
            ' provider gets an unquoted number from gf_GetDecimalDate; the update below makes the
            ' same choice.
            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then 'format for SQL update
                strInsert = strInsert + ",'" + gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) + "'"
            Else
                strInsert = strInsert & "," & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
            End If

            strInsert = strInsert & ")"
        Catch ex As Exception
        End Try
        
        'Define the update SQL string to update specified settings to the existing record
        strUpdate = "UPDATE SecurityTable SET Settings='"
        Try
            strUpdate = strUpdate & Replace(pStrSettings, "'", "''") & "'"
            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then 'format for SQL update
                strUpdate = strUpdate & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
            Else
                strUpdate = strUpdate & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
            End If
            strUpdate = strUpdate & " WHERE EmployeeId='"
        Catch ex As Exception
        End Try

        strUpdate = strUpdate & Replace(pEmpID, "'", "''") & "' AND ModuleID="
        strUpdate = strUpdate & CStr(pModuleID) & ""

        Try 'performing the update action

            rsData = gf_ExecuteReader(strSelect, HttpContext.Current.Session("cnGlobal"))

            ' A first successful Read is the only existence test, so a row for the pair leads to
            ' the update and no row leads to the insert.
            If (rsData.Read()) Then 'Update db record if exists

                ' The reader must be closed before the update or insert runs, because an OleDb
                ' connection cannot execute another command while a data reader on it is open.
                gp_CloseReader(rsData)

                Try
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strUpdate)
                    gf_setSecuritySettings = 0
                Catch ex As Exception
                    gf_setSecuritySettings = 1
                    pStrErrMsg = ex.Message + vbNewLine + "(" + ex.StackTrace + ")" + vbNewLine
                End Try

            Else

                gp_CloseReader(rsData)

                Try
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strInsert)
                    gf_setSecuritySettings = 0
                Catch ex As Exception
                    gf_setSecuritySettings = 1
                    pStrErrMsg = ex.Message + vbNewLine + "(" + ex.StackTrace + ")" + vbNewLine
                End Try

            End If

        Catch ex As Exception
            pStrErrMsg = ex.Message + vbNewLine + "(" + ex.StackTrace + ")" + vbNewLine
            gf_setSecuritySettings = 1
            ' This outer Catch covers failures of the select itself; inner update or insert
            ' failures are handled above and do not reach it.
            gp_ExceptionHandler(ex, "True", "")
        Finally
            ' Closes the reader again, for the path where an exception occurred before either
            ' branch closed it.
            gp_CloseReader(rsData)
        End Try

    End Function

End Module
