Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Security
Imports System.Data
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports System.Globalization
Imports System.Threading
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports Jayrock.Json.Conversion
Imports System.ComponentModel
Imports System.Text
Imports System.Reflection
Imports System.Security.Cryptography

Partial Public Module mdlGProc

#Region " GLOBAL CONSTANTS "

    ''' <summary>
    ''' Every member has an explicit value from 0 to 17, and enWorkFlowScreens takes several of its
    ''' values from this enum, so renumbering a member here also changes the matching workflow
    ''' screen value.
    ''' </summary>
    Public Enum enTables
        Employees = 0
        Vendors = 1
        Clients = 2
        Projects = 3
        Activities = 4
        ExpenseCodes = 5
        Accounts = 6
        ExpenseLog = 7
        TimeEntries = 8
        Invoices = 9
        Payments = 10
        VendorBill = 11
        Estimates = 12
        All = 13
        CreditMemo = 14
        Purchase_Order = 15
        PTO = 16
        General = 17
    End Enum

    
    ''' <summary>
    ''' Members share values (Company, Client, Employee and Vendor are all 5), so turning a number
    ''' back into a member name cannot tell which member was meant; read these counts through the
    ''' member names, not by reverse lookup.
    ''' </summary>
    Public Enum enCustomFieldCount

        Company = 5
        Activity = 6
        Expense = 6
        Project = 7
        Client = 5
        ClientContact = 3
        Employee = 5
        Vendor = 5
        Budget = 3
        Estimate = 3
        TimeEntry = 6
        ExpenseLog = 6
        InvoiceReview = 5

    End Enum

    Public Enum NotificationType
        Allocation = 0
        Invoice = 1
    End Enum

    ''' <summary>
    ''' Each member's Description attribute holds a numeric string, and several strings repeat
    ''' (TimeEntry and ExpenseLog both carry "43"), so the description cannot identify a member on
    ''' its own; the member value runs 0 to 73 in declaration order.
    ''' </summary>
    Public Enum SecurityModuleID
        <Description("73")> Main = 0
        <Description("12")> Activity = 1
        <Description("7")> BillingSchedule = 2
        <Description("3")> ArchiveRestore = 3
        <Description("13")> BillingFunction = 4
        <Description("9")> Budget = 5
        <Description("17")> Client = 6
        <Description("2")> Company = 7
        <Description("43")> TimeEntry = 8
        <Description("14")> Employee = 9
        <Description("43")> ExpenseLog = 10
        <Description("7")> ServiceFeeSchedule = 11
        <Description("7")> ExpenseFeeSchedule = 12
        <Description("20")> InvoiceReview = 13
        <Description("11")> Payment = 14
        <Description("2")> UserPreferences = 15
        <Description("17")> Project = 16
        <Description("14")> StandardReports = 17
        <Description("5")> CustomReports = 18
        <Description("10")> ReportCenter = 19
        <Description("4")> GlobalSettings = 20
        <Description("12")> Expense = 21
        <Description("9")> UtilitiesMenu = 22
        <Description("11")> Timer = 23
        <Description("2")> Import = 24
        <Description("2")> Export = 25
        <Description("2")> Reminder = 26
        <Description("20")> Find = 27
        <Description("5")> Security = 28
        <Description("15")> Vendor = 29
        <Description("2")> CustomLabels = 30
        <Description("5")> ProjectControl = 31
        <Description("6")> Integration = 32
        <Description("9")> Estimate = 33
        <Description("5")> DocumentManagement = 34
        <Description("3")> LogViewer = 35
        <Description("5")> CurrencyMultiplier = 36
        <Description("3")> Message = 37
        <Description("5")> Terms = 38
        <Description("2")> RetainerHistory = 39
        <Description("6")> AutoComplete = 40
        <Description("6")> CreditMemo = 41
        <Description("5")> ProjectJournal = 42
        <Description("10")> Navigators = 43
        <Description("12")> PurchaseOrder = 44
        <Description("5")> ChartOfAccounts = 45
        <Description("12")> VendorBill = 46
        <Description("18")> Dashboard = 47
        <Description("5")> ProjectJournalCategory = 48
        <Description("6")> PersonalTimeOff = 49
        <Description("10")> Reviewer = 50
        <Description("4")> Attachments = 51
        <Description("7")> Assign = 52
        <Description("4")> MemorizedInvoices = 53
        <Description("11")> AllocationAndForecasting = 54
        <Description("5")> ToDoTasks = 55
        <Description("3")> Workflow = 56
        <Description("4")> Deposits = 57
        <Description("3")> PayVendorBills = 58
        <Description("5")> WriteChecks = 59
        <Description("4")> TransferFunds = 60
        <Description("6")> GeneralJournal = 61
        <Description("5")> AccountsPayable = 62
        <Description("4")> AccountsReceivable = 63
        <Description("5")> AccountJournal = 64
        <Description("5")> BankAccountJournal = 65
        <Description("4")> CreditCard = 66
        <Description("4")> CreditCardPayment = 67
        <Description("4")> EnterCredits = 68
        <Description("3")> PrintChecks = 69
        <Description("4")> Reconcile = 70
        <Description("4")> ProjectCenter = 71
        <Description("3")> Collections = 72
        <Description("3")> OvertimeCalculator = 73
    End Enum

#End Region

#Region "Attachment Types"

    'Changes here should be applied to properties too
    Public Enum FileAttachmentEntryType
        ''' <summary>
        ''' Only None has an explicit value, so the rest count up from it (ExpenseLog 1 through
        ''' CustomInvoice 22); inserting or reordering a member shifts every later value. These
        ''' numbers differ from enTables (TimeEntry is 2 here but TimeEntries is 8 there), so the
        ''' two enums cannot be cast into each other.
        ''' </summary>
        None = 0
        ExpenseLog
        TimeEntry
        Project
        Client
        Vendor
        Employee
        VendorBill
        Purchase_Order
        Invoice
        Payment
        ServiceFeeSchedule
        ExpenseFeeSchedule
        Budget
        Estimate
        ClientContact
        Messaging
        ProjectJournal
        PTO
        Activity
        Expense
        CustomReport
        CustomInvoice
    End Enum

#End Region

#Region "Workflow Constants"
    ''' <summary>
    ''' The screens reuse enTables values so a screen can be compared with a table number directly;
    ''' Invoices is written as 9, which equals enTables.Invoices.
    ''' </summary>
    Public Enum enWorkFlowScreens
        All = 0
        TimeEntry = enTables.TimeEntries
        ExpenseLog = enTables.ExpenseLog
        VendorBill = enTables.VendorBill
        Purchase_Order = enTables.Purchase_Order
        Invoices = 9
        PTO = enTables.PTO
    End Enum

    ''' <summary>
    ''' Values 0 to 5 line up with enWorkFlowAction, so the two enums can be converted by value for
    ''' those actions; Billed and UnBilled (8 and 9) have no matching action.
    ''' </summary>
    Public Enum ApprovalTypes
        SUBMIT = 1
        APPROVE = 2
        FORWARD = 3
        REJECT = 4
        UNSUBMIT = 0
        UNAPPROVE = 5
        Billed = 8
        UnBilled = 9
    End Enum

    Public Enum enWorkFlowAction
        UnSubmit = 0
        Submit = 1
        Approve = 2
        Forward = 3
        Reject = 4
        UnApprove = 5
    End Enum
#End Region

    ''' <summary>
    ''' Builds the literal text for a linked record ID, ready to be concatenated into a SQL WHERE
    ''' clause, choosing the quoting from the entry type and the session's data provider.
    ''' pLinkedRecordID must not be Nothing, because And evaluates both sides and ToUpper runs for
    ''' every entry type.
    ''' </summary>
    Public Function gf_GetFileLinkedRecordIDFormat(ByVal pFileEntryType As FileAttachmentEntryType, ByVal pLinkedRecordID As String) As String

        Dim strRecordID As String
        strRecordID = ""

        ' The Payment placeholder for unsaved attachments is not a GUID, so it is quoted as plain
        ' text instead of getting braces.
        If pFileEntryType = FileAttachmentEntryType.Payment And pLinkedRecordID.ToUpper() = "{}UNSAVEDPAYMENTATTACHMENTS{}" Then
            strRecordID = "'" & pLinkedRecordID & "'"
        Else
            Select Case pFileEntryType
                Case FileAttachmentEntryType.TimeEntry, FileAttachmentEntryType.VendorBill, FileAttachmentEntryType.Purchase_Order, FileAttachmentEntryType.ProjectJournal, FileAttachmentEntryType.PTO, FileAttachmentEntryType.ExpenseLog, FileAttachmentEntryType.Messaging
                    ' These entry types link by GUID. The JET provider needs its own GUID literal
                    ' syntax, while the other providers take the braced GUID as a quoted string,
                    ' for example "abc" becomes '{abc}'.
                    If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                        strRecordID = "{guid {" & pLinkedRecordID & "}}"
                    Else
                        strRecordID = "'{" & pLinkedRecordID & "}'"
                    End If
                Case Else
                    strRecordID = "'" & pLinkedRecordID & "'"
            End Select
        End If

        Return strRecordID
    End Function

    ''' <summary>
    ''' Returns a String even though ToLocalTime yields a DateTime, so the result depends on the
    ''' implicit conversion and the current culture's format. A DBNull, or any value that cannot be
    ''' parsed, falls back to the current time instead of failing.
    ''' </summary>
    Public Function gf_ConvertUTCDateTimeToLocalTime(ByVal objInputUtcDate As Object) As String
        Try
            If IsDBNull(objInputUtcDate) Then
                ' Round-tripping UtcNow through a string drops its Kind, and ToLocalTime treats an
                ' Unspecified value as UTC, so the result is the local current time with the
                ' seconds precision of the string.
                Return DateTime.Parse(DateTime.UtcNow().ToString()).ToLocalTime()
            Else
                ' Parsed values are likewise Unspecified, so the input is always read as UTC,
                ' whatever zone it was stored in.
                Return DateTime.Parse(objInputUtcDate.ToString()).ToLocalTime()
            End If
        Catch ex As Exception
            Return DateTime.Parse(DateTime.UtcNow().ToString()).ToLocalTime()
        End Try
    End Function

    ''' <summary>
    ''' Counts rows whose GUID column equals the provider-formatted GUID. When the conversion yields
    ''' an empty string, no query runs and the function ends with the default False. Query errors
    ''' are logged and also give False.
    ''' </summary>
    Public Function gf_IsGuidValueExists(ByVal pTableName As String, ByVal pGuidFieldName As String, ByVal pGuidID As String) As Boolean
        Dim strSQL As String
        Dim intCount As Integer
        Dim strTempGuidID As String = gf_GetBackendCompatibleGuidString(pGuidID)

        Try

            If strTempGuidID <> "" Then
                strSQL = ""
                intCount = 0

                strSQL = "SELECT COUNT(*) FROM " & pTableName & " WHERE " & pGuidFieldName & "=" & strTempGuidID & ";"
                ' The scalar is requested as a Double and narrowed into an Integer; any count
                ' above zero means the GUID exists.
                intCount = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"), "Double")

                If intCount > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Produces a quoted UTC timestamp literal for SQL text. The SQL provider takes a single-quoted
    ''' string, while every other provider gets the hash-delimited form used by Jet date literals,
    ''' with a trailing space.
    ''' </summary>
    Public Function gf_GetLastUpdatedDateString() As String
        Dim strReturnValue As String = ""
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            strReturnValue = "'" & MakeUSDATE(DateTime.UtcNow(), True) & "'"
        Else
            strReturnValue = "#" & MakeUSDATE(DateTime.UtcNow(), True) & "# "
        End If

        Return strReturnValue
    End Function


    ''' <summary>
    ''' Maps the week-begin-day setting to a day number from "1" (Sunday) to "7" (Saturday). The
    ''' default passed in is the current culture's name for Sunday, and an empty setting also
    ''' becomes Sunday.
    ''' </summary>
    Public Function gf_GetDefaultWeekBeginDay() As String
        Dim strReturnValue As String
        Dim strWeekBeginDay As String

        'WEEK_WEEKBEGINDAY 
        strWeekBeginDay = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, "") & ""
        If strWeekBeginDay.Trim().Length = 0 Then
            strWeekBeginDay = "SUNDAY"
        End If

        ' Day names are compared in lower case against the current culture's names, so a setting
        ' stored in another language matches no case and falls to "1". For example, "Wednesday"
        ' under an English culture matches WeekdayName(4) and returns "4".
        Select Case strWeekBeginDay.Trim().ToLower()
            Case WeekdayName(1, , FirstDayOfWeek.Sunday).ToLower()
                strReturnValue = "1"
            Case WeekdayName(2, , FirstDayOfWeek.Sunday).ToLower()
                strReturnValue = "2"
            Case WeekdayName(3, , FirstDayOfWeek.Sunday).ToLower()
                strReturnValue = "3"
            Case WeekdayName(4, , FirstDayOfWeek.Sunday).ToLower()
                strReturnValue = "4"
            Case WeekdayName(5, , FirstDayOfWeek.Sunday).ToLower()
                strReturnValue = "5"
            Case WeekdayName(6, , FirstDayOfWeek.Sunday).ToLower()
                strReturnValue = "6"
            Case WeekdayName(7, , FirstDayOfWeek.Sunday).ToLower()
                strReturnValue = "7"
            Case Else
                strReturnValue = "1"
        End Select

        Return strReturnValue
    End Function

    ''' <summary>
    ''' Resolves, and creates when needed, the folder that report exports are written to. In HOST
    ''' mode a configured root gets the session's DBID appended, so each database keeps separate
    ''' exports. Any unexpected error is logged and the function returns Nothing.
    ''' </summary>
    Public Function gf_GetReportExportsPhysicalFolderPath(Optional ByVal pUseSessionIDAsFolder As Boolean = False) As String
        Dim strReturnValue As String = ""
        Dim strReportExportsPath As String
        Dim dirInfo As System.IO.DirectoryInfo
        Dim fileDeletion As System.IO.FileInfo
        Try
            If HttpContext.Current.Session("Mode") & "" = "HOST" Then
                strReportExportsPath = HttpContext.Current.Session("gs_ReportExportsPath") & ""
                If strReportExportsPath = "" Then
                    strReturnValue = HttpContext.Current.Request.PhysicalApplicationPath & "ReportExports\"
                ElseIf strReportExportsPath.EndsWith("\") Then
                    ' With a configured root such as D:\Exports\ and a DBID of 42, the result is
                    ' D:\Exports\42, with no trailing backslash. Only the default path ends in
                    ' one.
                    strReturnValue = HttpContext.Current.Session("gs_ReportExportsPath") & HttpContext.Current.Session("DBID")
                Else
                    strReturnValue = HttpContext.Current.Session("gs_ReportExportsPath") & "\" & HttpContext.Current.Session("DBID")
                End If
            Else
                strReturnValue = HttpContext.Current.Request.PhysicalApplicationPath & "ReportExports\"
            End If
            ' The session subfolder keeps one user's exports apart from another's. A trailing
            ' backslash is added only when the base already ended in one, so callers should not
            ' assume the separator is present.
            If pUseSessionIDAsFolder Then
                If strReturnValue.EndsWith("\") Then
                    strReturnValue = strReturnValue & HttpContext.Current.Session.SessionID & "\"
                Else
                    strReturnValue = strReturnValue & "\" & HttpContext.Current.Session.SessionID
                End If
            End If
            ' A new folder gets permissions applied and is returned at once, which skips the
            ' cleanup below because it holds no files yet. If it cannot be created, an empty
            ' string tells the caller there is no usable folder.
            If Not System.IO.Directory.Exists(strReturnValue) Then
                Try
                    System.IO.Directory.CreateDirectory(strReturnValue)
                    gp_ApplyFolderFilePermission(strReturnValue)
                    Return strReturnValue
                Catch
                    Return ""
                End Try
            End If

            ' Deletes top-level files whose creation is at least three whole days old
            ' (TimeSpan.Days greater than 2). Errors here are swallowed so that cleanup never
            ' blocks the export.
            Try
                dirInfo = New DirectoryInfo(strReturnValue)
                For Each fileDeletion In dirInfo.GetFiles("*.*")
                    If (Now - fileDeletion.CreationTime).Days > 2 Then
                        fileDeletion.Delete()
                    End If
                Next
            Catch ex As Exception
            End Try
            Return strReturnValue

        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' Turns a two-letter ISO region code into its three-letter ISO code by scanning every specific
    ''' culture, for example "gb" becomes "GBR". Any other length, no match, or any exception during
    ''' the scan returns "USA".
    ''' </summary>
    Public Function gf_ConvertISOCountryCodeToUNCode(ByVal name As String) As String
        Try
            ' A Nothing name passes this check, then fails at ToUpper, and the Catch turns that
            ' into "USA".
            If name IsNot Nothing AndAlso name.Length <> 2 Then
                Return "USA"
            End If

            name = name.ToUpper()
            Dim cultures() As CultureInfo = CultureInfo.GetCultures(CultureTypes.SpecificCultures)
            For Each cultureInfo As CultureInfo In cultures
                Dim regionInfo As New RegionInfo(cultureInfo.Name)
                If regionInfo.TwoLetterISORegionName.ToUpper() = name Then
                    Return regionInfo.ThreeLetterISORegionName
                End If
            Next
            Return "USA"
        Catch ex As Exception
            Return "USA"
        End Try
    End Function

    ''' <summary>
    ''' Escapes a value for a filter expression: single quotes are doubled and every other listed
    ''' character is wrapped in brackets, for example a*b'c becomes a[*]b''c. The brackets and
    ''' quotes that get added are not in the list, so nothing is escaped twice.
    ''' </summary>
    Public Function EscapeFilter(ByVal pRawFilter As String) As String
        Dim strSpecialCharacters() As String
        Dim strData As String = pRawFilter

        strSpecialCharacters = New String() {"~", "(", ")", "#", "\", "/", "=", ">", "<", "+", "-", "*", "%", "&", "|", "^", "'", """"}
        For Each strChar As String In strSpecialCharacters
            If strChar = "'" Then
                strData = strData.Replace(strChar, "'" & strChar)
            Else
                strData = strData.Replace(strChar, "[" & strChar & "]")
            End If
        Next
        strSpecialCharacters = Nothing

        Return strData
    End Function

    ''' <summary>
    ''' Prefixes the text with its length as five zero-padded digits, for example 42 characters
    ''' gives "00042", so decryption can cut away any trailing bytes. The length limit is counted in
    ''' characters, not bytes.
    ''' </summary>
    Public Function DoEncryptSafeMode(ByVal strData As String) As String
        'Calculate the length of the data being encrypted
        If strData.Length > 92160 Then
            ' Errors come back as ordinary text, not exceptions. The limit here applies before the
            ' five-digit prefix, so input of 92156 to 92160 characters passes this check and then
            ' gets the same error from EncryptWithoutDataLength.
            Return "Error. Data String too large. Keep within 90Kb."
        End If

        Dim strDataLength As String
        strDataLength = String.Format("{0,5:00000}", strData.Length)
        strData = strDataLength & Convert.ToString(strData)

        Return EncryptWithoutDataLength(strData)
    End Function

    ''' <summary>
    ''' DES-encrypts the UTF-8 bytes with a fixed key and IV and returns Base64. Empty or
    ''' whitespace-only input returns an empty string.
    ''' </summary>
    Public Function EncryptWithoutDataLength(ByVal strData As String) As String
        Dim strReturnValue As String = String.Empty
        If String.IsNullOrWhiteSpace(strData) = False Then
            If strData.Length > 92160 Then
                Return "Error. Data String too large. Keep within 90Kb."
            End If


            Dim InputData() As Byte = System.Text.Encoding.UTF8.GetBytes(strData)
            Dim desEncrypt As New Security.Cryptography.DESCryptoServiceProvider
            Dim encryptKey() As Byte
            encryptKey = System.Text.Encoding.ASCII.GetBytes("CHANGEME")

            Dim encryptInitializationVector() As Byte
            encryptInitializationVector = System.Text.Encoding.ASCII.GetBytes("CHANGEME")
            Dim encryptor As System.Security.Cryptography.ICryptoTransform
            ' The same literal supplies both the key and the IV, so equal plaintexts always
            ' produce equal ciphertexts; decryption must use the same pair.
            encryptor = desEncrypt.CreateEncryptor(encryptKey, encryptInitializationVector)
            Dim encryptMemoryStream As New MemoryStream(InputData)
            ' In Read mode the CryptoStream encrypts as the input is pulled through it in
            ' 1024-byte chunks, and it finishes with the final padded block once the source is
            ' exhausted.
            Dim encryptCryptoStream As New Security.Cryptography.CryptoStream(encryptMemoryStream, encryptor, Security.Cryptography.CryptoStreamMode.Read)
            Dim outputMemoryStream As New System.IO.MemoryStream

            Dim iBytesRead As Integer = 0
            Dim byteData(1023) As Byte
            Do
                iBytesRead = encryptCryptoStream.Read(byteData, 0, 1024)
                If iBytesRead = 0 Then
                    Exit Do
                End If
                outputMemoryStream.Write(byteData, 0, iBytesRead)
            Loop While iBytesRead > 0
            If outputMemoryStream.Length = 0 Then
                Return strReturnValue
            End If
            ' GetBuffer can return unused capacity past the written data, so only Length bytes are
            ' encoded.
            strReturnValue = Convert.ToBase64String(outputMemoryStream.GetBuffer(), 0, Convert.ToInt32(outputMemoryStream.Length))
        End If
        Return strReturnValue
    End Function

    ''' <summary>
    ''' Decrypts, then returns exactly the number of characters given in the five-digit prefix,
    ''' which strips any trailing bytes after the text. Fewer than five characters gives "". A
    ''' prefix that is not numeric, or that claims more text than is present, throws.
    ''' </summary>
    Public Function Decrypt(ByVal strData As String) As String

        Dim strDataLength As String
        Dim DataLength As Integer
        Dim decryptedmsg As String


        decryptedmsg = DecryptWithoutDataLength(strData)    'Decrypt the encrypted message
        If decryptedmsg.Length < 5 Then
            Return ""
        End If
        strDataLength = decryptedmsg.Substring(0, 5)
        DataLength = Convert.ToInt32(strDataLength)
        strData = decryptedmsg.Substring(5, DataLength)    'Obtain the original message from the string
        Return strData
    End Function

    ''' <summary>
    ''' Gives the same results as Decrypt, but returns "" for blank input before any decryption is
    ''' attempted.
    ''' </summary>
    Public Function DoDecryptSafeMode(ByVal strData As String) As String
        Dim strReturnValue As String = ""
        Dim strDataLength As String
        Dim DataLength As Integer
        Dim decryptedmsg As String
        If String.IsNullOrWhiteSpace(strData) = False Then


            decryptedmsg = DecryptWithoutDataLength(strData)    'Decrypt the encrypted message
            If decryptedmsg.Length > 4 Then
                strDataLength = decryptedmsg.Substring(0, 5)

                DataLength = Convert.ToInt32(strDataLength)
                strReturnValue = decryptedmsg.Substring(5, DataLength)    'Obtain the original message from the string
            Else
                strReturnValue = ""
            End If
        End If
        Return strReturnValue
    End Function

    ''' <summary>
    ''' Base64-decodes the input and pushes it through a DES decryptor with the same fixed key and
    ''' IV. Invalid Base64 throws a FormatException that is not caught here.
    ''' </summary>
    Public Function DecryptWithoutDataLength(ByVal strData As String) As String
        Dim strReturnValue As String = ""
        If String.IsNullOrWhiteSpace(strData) Then
            Return strReturnValue
        End If

        Dim desDecrypt As New Security.Cryptography.DESCryptoServiceProvider
        Dim decryptKey() As Byte
        Dim decryptInitializationVector() As Byte
        Dim atransform As System.Security.Cryptography.ICryptoTransform
        decryptKey = System.Text.Encoding.ASCII.GetBytes("CHANGEME")
        decryptInitializationVector = System.Text.Encoding.ASCII.GetBytes("CHANGEME")
        atransform = desDecrypt.CreateDecryptor(decryptKey, decryptInitializationVector)
        Dim decryptMemorystream As New MemoryStream()
        Dim decryptCryptoStream As New Security.Cryptography.CryptoStream(decryptMemorystream, atransform, Security.Cryptography.CryptoStreamMode.Write)
        Dim decryptedbytes(strData.Length - 1) As Byte
        decryptedbytes = Convert.FromBase64CharArray(strData.ToCharArray(), 0, strData.Length)
        Dim index As Long = 0
        Dim len As Long = strData.Length
        ' After each Write, the loop restarts from the number of bytes the output already holds,
        ' and it stops once the output is as long as the input. The stream is never flushed or
        ' closed, so the text can carry trailing padding; callers that need exact text cut it with
        ' the length prefix.
        While decryptedbytes.Length > index

            decryptCryptoStream.Write(decryptedbytes, CInt(index), CInt(decryptedbytes.Length - index))
            index = decryptMemorystream.Length
        End While
        strReturnValue = System.Text.Encoding.UTF8.GetString(decryptMemorystream.GetBuffer(), 0, CInt(decryptMemorystream.Length))
        Return strReturnValue
    End Function

    ''' <summary>
    ''' Runs a round trip on a long string full of quotes, symbols and punctuation, and returns True
    ''' only when DoDecryptSafeMode gives back exactly the original.
    ''' </summary>
    Public Function ValidateEncryptAlgo() As Boolean
        Dim str1, str2, str3 As String
        str1 = "THis IS Such A Funny Text With Lots of $'s and #'s INVOLVED. e ,.;'[]-0987654321`';'[]098765431qwereriorrororororod  jdsjdjdjd jdjdjdjdjdjdjjdjdjdjdddddd sjkfjs THis IS Such A Funny Text With Lots of $'s and #'s INVOLVED. e ,.;'[]-0987654321`';'[]098765431qwereriorrororororod  jdsjdjdjd jdjdjdjdjdjdjjdjdjdjdddddd sjkfjs %!@#$%^&*()<>?:'''\"""
        str2 = DoEncryptSafeMode(str1)
        str3 = DoDecryptSafeMode(str2)
        If str3.Equals(str1) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function gf_CurrentAppURL() As String
        Dim strReturnValue As String = ""
        Dim pRequest As HttpRequest = HttpContext.Current.Request
        Dim appvirtualPath As String
        appvirtualPath = HttpRuntime.AppDomainAppVirtualPath
        ' A blank virtual path is replaced with "/" so the URL always has a path part.
        If String.IsNullOrWhiteSpace(appvirtualPath) Then
            appvirtualPath = appvirtualPath & "/"
        End If
        strReturnValue = String.Format("{0}://{1}{2}", pRequest.Url.Scheme, pRequest.Url.Authority, appvirtualPath)

        Return strReturnValue
    End Function

    ''' <summary>
    ''' Increments the trailing run of digits in a string and keeps its zero padding. For example,
    ''' INV0099 reverses to 9900VNI; the digits 9900 read back as 0099, which becomes 100 padded to
    ''' 0100, giving INV0100.
    ''' </summary>
    Public Function ff_AppendNextIncrementToString(ByVal pParamString As String) As Object
        Dim strNumber As String = ""
        Dim blnFound As Boolean = False
        Dim strReturnString As String
        Dim strReverseString() As Char
        strReverseString = StrReverse(pParamString).ToCharArray()
        strReturnString = StrReverse(pParamString)
        ' Scanning the reversed string stops at the first non-digit, whichever branch is taken, so
        ' only digits at the end of the original count. Each digit is removed from the front of
        ' the reversed copy.
        For Each strChar As Char In strReverseString
            If IsNumeric(strChar) Then
                strNumber = strNumber & strChar
                blnFound = True
                strReturnString = strReturnString.Remove(0, 1)
            Else
                If blnFound Then
                    Exit For
                Else
                    Exit For
                End If
            End If
        Next
        ' With no trailing digits, counting starts from 0, so ABC becomes ABC1 and an empty string
        ' becomes 1.
        If strNumber = "" Then
            strNumber = "0"
        End If
        strNumber = StrReverse(strNumber)
        ' PadLeft only widens, so a carry that adds a digit simply grows the number, for example
        ' X99 becomes X100. A run of digits too long for Decimal makes Parse throw.
        strNumber = (Decimal.Parse(strNumber, CultureInfo.InvariantCulture) + 1).ToString(CultureInfo.InvariantCulture).PadLeft(strNumber.Length, "0"c)
        Return StrReverse(strReturnString) & strNumber
    End Function

End Module
