' Holds process-wide number, date, work-week and display settings, fills them from the current
' culture and from database settings, and keeps per-user defaults in Session.
' gp_InitializeGlobilization copies culture separators and the short date pattern. gp_SetDecFormat
' reads the decimal-place settings and builds the number and currency formats.
' gp_SetDefaultSession stores the fiscal year start, company currency symbol, earliest data year,
' attachment folder and an employee value in Session, and uses gf_ConvertDateToString to build
' culture-ordered dates. The attachment helpers count or delete LinkedFiles rows for one record
' and entry type. Module fields are shared by every session in the process, while Session values
' belong to one user.
Imports System.Web
Imports System.Globalization
Imports Jayrock.Json.Conversion
Imports System
Imports System.Reflection
Imports System.Runtime.CompilerServices

Partial Public Module mdlGProc
  Public gs_LinkTEAttachments() As String
  Public gs_LinkELAttachments() As String
  Public gs_lastDraftInvNum As String
  ''' <summary>
  ''' Set by gp_SetDecFormat from the BQSTable row, or from the culture's currency digits when that
  ''' row is empty.
  ''' </summary>
  Public gs_DecimalPlaces As Integer
  Public gs_DecimalPlacesForRates As Integer
  Public gs_DecimalPlacesForUnits As Integer
  Public gs_DecimalPlacesForAmounts As Integer
  ''' <summary>
  ''' Built by gp_SetDecFormat as "0." followed by one zero per decimal place, so two places give
  ''' "0.00".
  ''' </summary>
  Public gs_NumberFormat As String
  Public gs_CurrencyFormat As String
  Public gb_CheckEmpty As Boolean = False
  Public gs_BQNumberFormatInfo As NumberFormatInfo
  ''' <summary>
  ''' Filled by gp_InitializeGlobilization from the culture's currency settings, not its plain
  ''' number settings.
  ''' </summary>
  Public gs_decChar, gs_decGroupSep, gs_decCurrSym As String
  Public QBIncomeAccount As String
  Public QBExpenseAccount As String

  Public gs_dateFormat As String

  Public gs_DateSeparator, gs_TimeSeparator As String
  ' The single-email option of the invoice being sent is the user's own, so it is kept in Session.
  Public Property gbAttachInvtoSingleEmail As Boolean
    Get
      ' A missing Session entry is Nothing, so If turns it into False before CBool converts the
      ' stored object.
      Return CBool(If(HttpContext.Current.Session("gbAttachInvtoSingleEmail"), False))
    End Get
    Set(ByVal value As Boolean)
      HttpContext.Current.Session("gbAttachInvtoSingleEmail") = value
    End Set
  End Property
  Public gs_EmailstrOption As String = ""

  Public gi_AutoProjectID As Short = 0
  Public gs_LastProjectID As String = ""
  Public AutoProjectID As Boolean = False

  ''' <summary>
  ''' The defaults mark Monday to Friday as working days, which agrees with this count of five.
  ''' </summary>
  Public NumberOfWorkingDays As Integer = 5
  Public SunAsWorkingDay As Boolean = False
  Public MonAsWorkingDay As Boolean = True
  Public TueAsWorkingDay As Boolean = True
  Public WedAsWorkingDay As Boolean = True
  Public ThuAsWorkingDay As Boolean = True
  Public FriAsWorkingDay As Boolean = True
  Public SatAsWorkingDay As Boolean = False


  ' Security
  Public Const gc_SECURITYMODULESCOUNT As Byte = 73
  Public Const cWorkFlowTypeBilling As String = "Billing"
  Public Const cWorkFlowTypePayroll As String = "Payroll"
  Public Const gc_BLANK_TAX As Integer = 1234567890
  ''' <summary>
  ''' Unlike the three messages below, its icon URL has no "../" prefix, so the browser resolves it
  ''' from the requesting page's own folder.
  ''' </summary>
  Public gs_SecurityPermissionMessageRoot As String = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""imagescss/AlertIcons/info.png"");'><center>You do not have permission to access this page<br>Please contact your System Administrator.<br></center></div>"
  ''' <summary>
  ''' Field initializers run once, so the product name is fixed at whatever TimeLockRegLic held when
  ''' this module was first used.
  ''' </summary>
  Public gs_ProdFlavorPermissionMessage As String = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'><center>This feature is not available in Web Suite " & TimeLockRegLic.gs_ProdFlavorFullName & "<br></center></div>"
  Public gs_NotASupervisorFeatureMessage As String = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'><center>This feature is not available in Web Suite to SUPERVISOR " & TimeLockRegLic.gs_ProdFlavorFullName & "<br></center></div>"
  Public gs_NoRecordMessage As String = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'><center>There are no records for this module.<br></center></div>"
  ''' <summary>
  ''' ColorTranslator.FromHtml parses the "#RRGGBB" text into a Color.
  ''' </summary>
  Public gColor_DefaultGridRowTextColor As Drawing.Color = System.Drawing.ColorTranslator.FromHtml("#000000")
  Public gColor_BilledGridRowTextColor As Drawing.Color = System.Drawing.ColorTranslator.FromHtml("#1A69D2")
  Public gColor_LockedGridRowTextColor As Drawing.Color = System.Drawing.ColorTranslator.FromHtml("#666666")
  Public gi_CustomCount As Integer = 6


  ''' <summary>
  ''' Initializes the separators and formats from the current culture
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub gp_InitializeGlobilization()
    ' Initialize numeric and date variables with globilization settings
    gs_DateSeparator = DateTimeFormatInfo.CurrentInfo.DateSeparator
    gs_TimeSeparator = DateTimeFormatInfo.CurrentInfo.TimeSeparator

    ' Numeric Formating
    gs_DecimalSeperator = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    ' Currency and plain number separators can differ in a culture, and these three fields use the
    ' currency ones.
    gs_decChar = CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
    gs_decGroupSep = CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator
    gs_decCurrSym = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol

    ' For example, en-US gives "M/d/yyyy".
    gs_dateFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
  End Sub

  ''' <summary>
  ''' Return No. of attachments for ARSetup, APSetup, DefMemo, Company Actually this fn only gets the number of attachments, not info needed to open the attachments.
  ''' </summary>
  ''' <remarks></remarks>
  Friend Function gf_GetCountofAttachments(ByVal pID As String, ByVal pCallingform As String, ByVal pFileAttachType As FileAttachmentEntryType) As Integer
    Dim sSQLQuery As String
    Dim sCommand As String
    Dim retIntCount As Integer
    Dim retStrCount As String

    ' Returns -1 when any input is empty or the type is None, so callers can tell bad input from
    ' zero attachments. pCallingform is only checked here and is not used in the query.
    If pID = "" Or pCallingform = "" Or pFileAttachType = FileAttachmentEntryType.None Then
      Return -1
    End If

    ' The entry type goes in as its integer value, and gf_GetFileLinkedRecordIDFormat formats the
    ' record ID to suit that type.
    sSQLQuery = "SELECT COUNT(*) FROM LinkedFiles WHERE (EntryType = " & CInt(pFileAttachType) & ") AND (LinkedRecordID=" & gf_GetFileLinkedRecordIDFormat(pFileAttachType, pID) & ");"
    retStrCount = gf_ExecuteQueryScalar(sSQLQuery, HttpContext.Current.Session("cnGlobal"))

    ' An empty scalar result is counted as zero attachments.
    If retStrCount = "" Then
      retStrCount = 0
    End If

    ' Text that is not a number goes to gp_ExceptionHandler and the count becomes 0.
    Try
      retIntCount = CInt(retStrCount)
    Catch ex As Exception
      gp_ExceptionHandler(ex, False)
      retIntCount = 0
    End Try

    Return retIntCount
  End Function

  ''' <summary>
  ''' Deletes the linked file records of a record and returns how many were deleted.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function gp_DeleteAttachedFiles(ByVal pID As String, ByVal pCallingform As String, ByVal pFileAttachType As FileAttachmentEntryType) As Integer
    Dim sSQLQuery As String
    Dim sCommand As String
    Dim retIntCount As Integer

    ' The same guard as gf_GetCountofAttachments: -1 means the inputs were empty or the type was
    ' None.
    If pID = "" Or pCallingform = "" Or pFileAttachType = FileAttachmentEntryType.None Then
      Return -1
    End If

    Dim totalRecordsDeleted As Integer
    ' Only LinkedFiles rows are removed here; no file on disk is touched.
    sSQLQuery = "DELETE FROM LinkedFiles WHERE (EntryType = " & CInt(pFileAttachType) & ") AND (LinkedRecordID=" & gf_GetFileLinkedRecordIDFormat(pFileAttachType, pID) & ");"
    totalRecordsDeleted = gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQLQuery)

    Try
      retIntCount = totalRecordsDeleted
    Catch ex As Exception
      gp_ExceptionHandler(ex, False)
      retIntCount = 0
    End Try

    Return retIntCount
  End Function

  ''' <summary>
  ''' Function to convert 3 parameters to a correct date string
  ''' </summary>
  ''' <remarks></remarks>
  Public Function gf_ConvertDateToString(ByVal pddDay As String, ByVal pddMonth As String, ByVal pddYear As String) As String
    Dim strDateSeparator As String = DateTimeFormatInfo.CurrentInfo.DateSeparator

    Dim strShortDatePatternMask1 As String = "d" & strDateSeparator & "MM" & strDateSeparator & "yyyy"
    Dim strShortDatePatternMask2 As String = "dd" & strDateSeparator & "MM" & strDateSeparator & "yyyy"
    Dim strShortDatePatternMask3 As String = "d" & strDateSeparator & "M" & strDateSeparator & "yyyy"
    Dim strShortDatePatternMask4 As String = "dd" & strDateSeparator & "MMM" & strDateSeparator & "yy"

    ' A short date pattern matching one of the four day-first masks gives day-first output. With
    ' the arguments "5", "3" and a year, "dd/MM/yyyy" gives "5/3/year", while "M/d/yyyy" fails
    ' every mask and gives "3/5/year". Any other pattern, such as a year-first one, also takes the
    ' month-first branch.
    If (DateTimeFormatInfo.CurrentInfo.ShortDatePattern = strShortDatePatternMask1 _
        OrElse DateTimeFormatInfo.CurrentInfo.ShortDatePattern = strShortDatePatternMask2 _
        OrElse DateTimeFormatInfo.CurrentInfo.ShortDatePattern = strShortDatePatternMask3 _
        OrElse DateTimeFormatInfo.CurrentInfo.ShortDatePattern = strShortDatePatternMask4) Then

      ' The parts are joined as given, with no zero padding, so CDate on the result relies on the
      ' culture accepting single digits.
      Return pddDay & strDateSeparator & pddMonth & strDateSeparator & pddYear

    Else

      Return pddMonth & strDateSeparator & pddDay & strDateSeparator & pddYear

    End If
  End Function

  ''' <summary>
  ''' Function to return the Short Month name
  ''' </summary>
  ''' <remarks></remarks>
  Public Function gf_ConvertMonthNumberToName(ByVal pMonthNumber As String) As String
    Dim lsMonthNames() As String
    lsMonthNames = CultureInfo.CurrentCulture.DateTimeFormat.AbbreviatedMonthNames

    ' pMonthNumber is 1-based, so "3" reads index 2, "Mar" in en-US. Text that is not numeric, or
    ' a value outside the array's 13 entries, throws.
    Return lsMonthNames(CDbl(pMonthNumber) - 1)
  End Function

  Public Function gp_IsInvoiceNumValid(ByVal strText As String) As Boolean
    ' strText is the Company Format e.g. {inv%%-%}
    Dim Retvalue As Boolean = True

    Try
      ' Nothing converts to False for a Boolean return, so an empty format is invalid.
      If strText = "" Then Return Nothing

      If strText.IndexOf("{") < 0 Then
        Retvalue = False
        Return Retvalue
      End If


      ' The closing brace is searched only after the first "{", so "}{" fails here.
      If strText.IndexOf("}", strText.IndexOf("{") + 1) < 0 Then
        Retvalue = False
        Return Retvalue
      End If

      ' Takes the text between the first "{" and the next "}". "{inv%%-%}" yields "inv%%-%", which
      ' fails to parse and returns False through the handler, while "INV{1000}" yields "1000" and
      ' returns True. "{}" yields an empty string and also fails.
      strText = strText.Substring(strText.IndexOf("{") + 1, strText.IndexOf("}", strText.IndexOf("{") + 1) - strText.IndexOf("{") - 1)
      ' The parsed value is discarded; only success or failure matters.
      Long.Parse(strText)

    Catch ex As Exception
      gp_ExceptionHandler(ex, False)
      Retvalue = False
    End Try

    Return Retvalue
  End Function

  Public Sub gp_SetDecFormat()
    Dim strDecSeperator As String
    'Update the Global variable for the Decimal places control
    Dim strTempDecimal As String
    strTempDecimal = gf_ExecuteQueryScalar("SELECT ParamValue from BQSTable where ParamName = 'MISC_DECIMAL_PLACES'", HttpContext.Current.Session("cnGlobal"))

    Dim iDecimalPlaces As Integer
    ' An empty setting falls back to the culture's currency digits, for example 2 in en-US.
    If strTempDecimal = "" Then
      iDecimalPlaces = CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits
    Else
      ' Text that is not numeric makes Convert.ToInt16 throw, and nothing in this sub catches it.
      iDecimalPlaces = Convert.ToInt16(strTempDecimal)
    End If
    gs_DecimalPlaces = iDecimalPlaces

    Dim i As Short

    strDecSeperator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    ' Overwrites the separator that gp_InitializeGlobilization set, with the same culture value.
    gs_DecimalSeperator = strDecSeperator

    ' With 2 places this builds "0.00"; the "." is shown as the culture's decimal separator.
    ' With 0 places it stays "0." and keeps the separator.
    Dim strNumberFormat As String = "0."

    For i = 0 To iDecimalPlaces - 1
      strNumberFormat = strNumberFormat & "0"
    Next

    gs_NumberFormat = strNumberFormat
    ' The symbol is prefixed literally, giving "$0.00" in en-US with two places.
    gs_CurrencyFormat = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & strNumberFormat
    ' The copy is writable even when the culture's own NumberFormat is read-only, so the digit
    ' counts can be changed without touching the shared culture.
    Dim bqFormatInfo As NumberFormatInfo = CType(CultureInfo.CurrentCulture.NumberFormat.Clone, NumberFormatInfo)
    bqFormatInfo.NumberDecimalDigits = iDecimalPlaces
    bqFormatInfo.CurrencyDecimalDigits = iDecimalPlaces
    gs_BQNumberFormatInfo = bqFormatInfo
    Dim strTempValue As String

    ' The same MISC_DECIMAL_PLACES key is read again, this time with a default of "2". So an empty
    ' setting leaves amounts at 2 places while gs_DecimalPlaces follows the culture.
    strTempValue = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "MISC_DECIMAL_PLACES_RATE", "2", False, "")
    gs_DecimalPlacesForRates = Convert.ToInt16(strTempValue)
    ' Copied into Session so each user's pages can read the values without the module fields.
    HttpContext.Current.Session("DecimalPlacesForRates") = gs_DecimalPlacesForRates

    strTempValue = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "MISC_DECIMAL_PLACES_UNITS", "2", False, "")
    gs_DecimalPlacesForUnits = Convert.ToInt16(strTempValue)
    HttpContext.Current.Session("DecimalPlacesForUnits") = gs_DecimalPlacesForUnits

    strTempValue = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "MISC_DECIMAL_PLACES", "2", False, "")
    gs_DecimalPlacesForAmounts = Convert.ToInt16(strTempValue)
    HttpContext.Current.Session("DecimalPlacesForAmounts") = gs_DecimalPlacesForAmounts

  End Sub
  ''' <summary>
  ''' Sub to get rate or currency multiplier given the currency.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub gp_subGetCurMF(ByVal strCurID As String, ByRef sngCurMultiplier As Single, ByRef strCurFormat As String)


    Dim strSQLQuery As String
    Dim datCurMF As IDataReader
    Dim tempstrCurFormat As String
    ' These defaults are what callers get back when the ID is empty or not a GUID, when no row
    ' matches, or when the query fails. In en-US the format is "$|,|.".
    sngCurMultiplier = 1
    strCurFormat = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & "|" & CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator & "|" & CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator


    If strCurID & "" = "" Then
      Exit Sub
    End If
    Dim parsedCurID As Guid
    If Not Guid.TryParse(strCurID, parsedCurID) Then
      Exit Sub
    End If
    ' Guid.ToString gives the plain hyphenated form without braces, so the braces added below are
    ' not doubled.
    strCurID = parsedCurID.ToString()
    strSQLQuery = "SELECT CurrentMultiplier, CurrencySymbol, SeparatorChar, DecimalChar FROM CurrencyMultiplier "

    ' SQL Server takes the GUID as a quoted braced string. Other providers get the ODBC {guid
    ' {...}} literal.
    If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then

      strSQLQuery = strSQLQuery & " WHERE CurrencyID = '{" & strCurID & "}'"
    Else
      strSQLQuery = strSQLQuery & " WHERE CurrencyID = {guid {" & strCurID & "}}"
    End If

    Try
      datCurMF = gf_ExecuteReader(strSQLQuery, HttpContext.Current.Session("cnGlobal"))

      tempstrCurFormat = ""
      ' Each row overwrites the outputs, so when several rows match, the last one read wins.
      While datCurMF.Read

        ' A null multiplier counts as 1, leaving amounts unscaled.
        sngCurMultiplier = IIf(IsDBNull(datCurMF!CurrentMultiplier), 1, datCurMF!CurrentMultiplier)
        ' Each of the three parts falls back on its own to the culture value when its column is
        ' empty, keeping the "symbol|group|decimal" layout.
        tempstrCurFormat = IIf(datCurMF!CurrencySymbol & "" = "", CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol, datCurMF!CurrencySymbol) & "|"
        tempstrCurFormat = tempstrCurFormat & IIf(datCurMF!SeparatorChar & "" = "", CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator, datCurMF!SeparatorChar) & "|"
        tempstrCurFormat = tempstrCurFormat & IIf(datCurMF!DecimalChar & "" = "", CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator, datCurMF!DecimalChar)
        strCurFormat = tempstrCurFormat
      End While


    Catch ex As Exception
      gp_ExceptionHandler(ex, False)
    Finally
      ' Runs after both success and failure, so the reader is closed before the sub returns.
      gp_CloseReader(datCurMF)
    End Try
  End Sub

  ''' <summary>
  ''' Function used to clean strings with special characters
  ''' </summary>
  ''' <remarks></remarks>
  Public Function gf_CleanString2(ByVal strInput As String) As String
    If strInput Is Nothing Then Return ""
    If strInput.Trim = "" Then Return ""
    Try
      strInput = strInput.Trim
      ' Only this exact text, after trimming, is blanked.
      If strInput = "_Add New ..." Then strInput = ""
      ' Single quotes are removed, not escaped, so "it's" becomes "its".
      strInput = strInput.Replace("'", "")
      Return strInput

    Catch ex As Exception
      Return strInput
    End Try

  End Function

  Public Sub gp_SetDefaultSession()
    Dim strValue As String = String.Empty
    Dim strSQLQuery As String

    'added to set the default for the CoFYBeginDate
    Try
      ' Any error here goes to gp_ExceptionHandler, and gs_CoFYBeginDate keeps whatever value it had before.
      strValue = gf_ExecuteQueryScalar("SELECT MAX(CoFYBeginDate) FROM Company;", HttpContext.Current.Session("cnGlobal"))
      If strValue.Trim <> "" Then
        HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate(strValue)
      Else
        HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate("")
      End If
    Catch ex As Exception
      gp_ExceptionHandler(ex, False)
    End Try

    Try

      ' Jet takes MAX on the ID directly, while other providers convert the ID to text before MAX.
      If HttpContext.Current.Session("gs_DataProvider").ToUpper = "JET" Then
        strValue = gf_ExecuteQueryScalar("SELECT MAX(CurrencyID) AS MaxOfCurrencyID FROM Company;", HttpContext.Current.Session("cnGlobal"))
      Else
        strValue = gf_ExecuteQueryScalar("SELECT MAX(CONVERT(VARCHAR(40),CurrencyID)) AS MaxOfCurrencyID FROM Company;", HttpContext.Current.Session("cnGlobal"))
      End If

      'REtrieve the default Company Symbol
      If strValue <> "" Then

        If HttpContext.Current.Session("gs_DataProvider").ToUpper = "JET" Then
          ' The GUID literal form depends on the provider, as in gp_subGetCurMF, but the test here
          ' is for "JET" rather than "SQL".
          strValue = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID={guid {" & strValue & "}}", HttpContext.Current.Session("cnGlobal"))
        Else
          strValue = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID='{" & strValue & "}'", HttpContext.Current.Session("cnGlobal"))
        End If

        If strValue.Trim <> "" Then
          HttpContext.Current.Session("gs_CoCurrencySymbol") = strValue
        Else
          HttpContext.Current.Session("gs_CoCurrencySymbol") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
        End If
      Else
        HttpContext.Current.Session("gs_CoCurrencySymbol") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
      End If

      If HttpContext.Current.Session("gs_CoCurrencySymbol") <> "" Then

        ' A culture built from an LCID is writable, so its currency symbol can be replaced.
        ' Assigning it to the current thread makes later currency formatting on that thread use
        ' the company symbol.
        Dim tmpCulture As New CultureInfo(System.Threading.Thread.CurrentThread.CurrentCulture.LCID)
        Dim currValue As String
        currValue = HttpContext.Current.Session("gs_CoCurrencySymbol")
        tmpCulture.NumberFormat.CurrencySymbol = currValue
        System.Threading.Thread.CurrentThread.CurrentCulture = tmpCulture
      End If

    Catch ex As Exception
      gp_ExceptionHandler(ex, False)
    End Try

    Dim datLow As Date


    strSQLQuery = ""

    ' MIN over the UNION ALL gives the earliest date across expense, time, invoice and payment
    ' records, and tables with no rows add only nulls, which MIN ignores.
    strSQLQuery = "SELECT MIN(MinDate)  AS [Date] FROM ( "
    strSQLQuery = strSQLQuery & "SELECT Min(ELDate) AS MinDate from ExpenseLog "
    strSQLQuery = strSQLQuery & "UNION ALL "
    strSQLQuery = strSQLQuery & "select Min(TEDAte) AS MinDate from TimeEntry "
    strSQLQuery = strSQLQuery & "UNION ALL "
    strSQLQuery = strSQLQuery & "SELECT Min(TransactionTable.InvoiceDate )AS MinDate " & " FROM TransactionTable "
    strSQLQuery = strSQLQuery & "UNION ALL "
    strSQLQuery = strSQLQuery & "SELECT Min(Payment.PayDate) AS MinDate " & " FROM Payment) TempTable;"

    strValue = gf_ExecuteQueryScalar(strSQLQuery, HttpContext.Current.Session("cnGlobal"))

    If strValue <> "" Then
      ' The implicit conversion parses the text with the current culture.
      datLow = strValue
      ' If the earliest data falls in last year or before, the from-date is the first of January
      ' of that year. Otherwise the fixed first-of-January default in the code is used.
      If datLow.Year <= (Today.Year - 1) Then
        ' Day and month are both 1, so their order does not matter here; only the culture's
        ' separator and the year shape the text that CDate parses.
        HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", CDate(strValue).Year))
      Else
        HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", "1970"))
      End If
    Else
      HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", "1970"))
    End If

    ' In HOST mode every catalog gets its own subfolder under the configured attachment path, and
    ' a backslash is added only when the path lacks one.
    If HttpContext.Current.Session("Mode") = "HOST" Then
      HttpContext.Current.Session("LinkedFilePath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "FileAttachmentPath", HttpContext.Current.Session("gs_SettingPath"))
      If HttpContext.Current.Session("LinkedFilePath").ToString.EndsWith("\") Then
        HttpContext.Current.Session("LinkedFilePath") += HttpContext.Current.Session("gs_InitialCatalog")
      Else
        HttpContext.Current.Session("LinkedFilePath") += "\" & HttpContext.Current.Session("gs_InitialCatalog")
      End If
      If Not IO.Directory.Exists(HttpContext.Current.Session("LinkedFilePath")) Then
        ' A folder that cannot be created is ignored here, and the Session path is kept anyway.
        Try
          IO.Directory.CreateDirectory(HttpContext.Current.Session("LinkedFilePath"))
        Catch
        End Try
      End If
    Else
      ' Outside HOST mode the configured path is read only when the session has none, so an
      ' existing value is kept.
      If HttpContext.Current.Session("LinkedFilePath") = "" Then
        HttpContext.Current.Session("LinkedFilePath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "FileAttachmentPath", HttpContext.Current.Session("gs_SettingPath"))
      End If
    End If
    ' Single quotes in the user ID are doubled so the ID stays inside the SQL string literal.
    HttpContext.Current.Session("gs_EmpNSS") = gf_ExecuteQueryScalar("SELECT EMPNSS FROM Employee WHERE EmployeeID='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "';", HttpContext.Current.Session("cnGlobal"))
  End Sub

End Module
