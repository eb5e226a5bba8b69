Imports System.IO
Imports System
Imports System.Data.OleDb
Imports System.Reflection.Assembly
Imports System.Diagnostics
Imports System.Xml
Imports Jayrock.Json 'To make Jayrock work (with Jayrock-JSON reference), copy the following files to bin\debug directory as well:
'Jayrock-JSON.dll, mscorlib.dll and System.dll.  These are found under the DLL folder in the debug folder.
Imports Jayrock.Json.Conversion


''' <summary>
''' Validates a product subscription against a remote web service and falls back to a locally stored
''' last-success date when the service cannot be reached. Callers supply company name, product code
''' and connection string through the constructor or the write-only setters, optionally set
''' DisplayMessagePrompts, call ValidateProductSubscription, and then read the Get properties for
''' the status code, message, expiry date and days remaining. Reminder flags and the last-success
''' date persist across runs as settings keyed by product code through
''' BRINOMEXProductSubscriptionCommonModule.
''' </summary>
Public Class BRINOMEXProductSubscription
    'Constants
    Private Const BQEAPI_URL_Address1 As String = "http://userservice.service.example/subscription/"
    ''' <summary>
    ''' These fixed addresses are the fallbacks that gf_GetAndSetBQEAPIServerAPIURLs applies to any
    ''' server or renewal URL still empty after it tries to read the remote address file.
    ''' </summary>
    Private Const BQEAPI_URL_Address2 As String = "http://www.vendor.example/subscription/"
    Private Const BQEAPI_URL_SubscriptionRenewalURL1 As String = "http://www.product.example/renewsubscription/"
    Private Const BQEAPI_URL_SubscriptionRenewalURL2 As String = "http://userservice.service.example/renewsubscription/"
    Private Const BQEAPI_URL_ADDRESS_FILE_NAME As String = "BQEAPI_URL_ADDRESS.txt"

    'Variables
    Private gs_BQEAPIServerAddress1 As String
    ''' <summary>
    ''' Each of these starts as a bare base URL, taken from the address file or a constant.
    ''' ValidateProductSubscription then appends a query string to it, so that append has to come
    ''' after gf_GetAndSetBQEAPIServerAPIURLs.
    ''' </summary>
    Private gs_BQEAPIServerAddress2 As String
    Private gs_BQEAPISubscriptionRenewalURL1 As String
    Private gs_BQEAPISubscriptionRenewalURL2 As String
    ''' <summary>
    ''' Values parsed from the service's JSON reply. The expiry date is defaulted when missing and
    ''' rewritten as a local date string, while the user count and company name keep their previous
    ''' values if the reply lacks them or fails to parse.
    ''' </summary>
    Private gs_ExpirationDateFromAPI As String
    Private gs_NumberOfUsersFromAPI As String
    Private gs_CompanyNameFromAPI As String
    ''' <summary>
    ''' The status holds one of the fixed FAILED: or SUCCESS: codes set in
    ''' ValidateProductSubscription. The message is derived from it by
    ''' gp_SetAndDisplayValidationMessage and is left unchanged on paths that do not call that
    ''' method.
    ''' </summary>
    Private gs_SubscriptionValidationStatus As String
    Private gs_SubscriptionValidationMessage As String
    ''' <summary>
    ''' False by default, so the class leaves messages for the host application instead of showing
    ''' dialogs or opening a browser.
    ''' </summary>
    Private gb_DisplayMessagePrompts As Boolean = False
    ''' <summary>
    ''' Whole days from today to the API expiry date. It is only assigned when the service returned
    ''' a date, so after an offline run it still holds any earlier value.
    ''' </summary>
    Private gi_GetNumberOfDaysToExpiration As Integer

    'PRIVATE properties to contain values for variables
    Private gs_ConnectionString, gs_CompanyName, gs_LicenseKey, gs_NumOfUsers, gs_DataProvider, gs_UserID As String
    ''' <summary>
    ''' The company fields and the license key are all reloaded from the database during
    ''' ValidateProductSubscription, replacing whatever the write-only setters stored. The caller's
    ''' company name therefore matters only for the required-input check.
    ''' </summary>
    Private gs_CompanyPhone, gs_CompanyState, gs_CompanyAddress, gs_CompanyCity, gs_ProductCode As String

    'WRITE-ONLY properties to SET values for the above PRIVATE variables
    Public WriteOnly Property SetCompanyName()
        Set(ByVal Value)
            gs_CompanyName = Value
        End Set
    End Property
    Public WriteOnly Property SetProductCode()
        Set(ByVal Value)
            gs_ProductCode = Value
        End Set
    End Property
    ''' <summary>
    ''' The key stored here is replaced by the database lookup inside ValidateProductSubscription
    ''' before anything is sent.
    ''' </summary>
    Public WriteOnly Property SetLicenseKey()
        Set(ByVal Value)
            gs_LicenseKey = Value
        End Set
    End Property
    Public WriteOnly Property SetDataProvider()
        Set(ByVal Value)
            gs_DataProvider = Value
        End Set
    End Property
    Public WriteOnly Property SetUserID()
        Set(ByVal Value)
            gs_UserID = Value
        End Set
    End Property
    Public WriteOnly Property SetCompanyPhone()
        Set(ByVal Value)
            gs_CompanyPhone = Value
        End Set
    End Property
    Public WriteOnly Property SetCompanyState()
        Set(ByVal Value)
            gs_CompanyState = Value
        End Set
    End Property
    Public WriteOnly Property SetCompanyCity()
        Set(ByVal Value)
            gs_CompanyCity = Value
        End Set
    End Property
    Public WriteOnly Property SetCompanyAddress()
        Set(ByVal Value)
            gs_CompanyAddress = Value
        End Set
    End Property
    ''' <summary>
    ''' Forwarding the value to the data access module lets gp_cnGlobal and cnGlobal work from the
    ''' same connection string. The parameterised constructor goes through this setter so that the
    ''' module receives it too.
    ''' </summary>
    Public WriteOnly Property SetConnectionString()
        Set(ByVal Value)
            gs_ConnectionString = Value
            '*****
            'Also set global DBM connection string
            BRINOMEXProductSubscriptionDataAccessModule.SetDBMConnectionString(Value)
            '*****
        End Set
    End Property

    ''' <summary>
    ''' Besides gating the message box, this also switches message line breaks between real newlines
    ''' and the literal text \n, and decides whether the renewal page is launched on expiry.
    ''' </summary>
    Public Property DisplayMessagePrompts() As Boolean
        Get
            'Returns to the end-user

            'This property will be set to False by default

            'Set to True to display with Message Prompts.
            'When the product is called by a main application, no Message Prompts:
            'the main application will manage this.
            DisplayMessagePrompts = gb_DisplayMessagePrompts
        End Get
        Set(ByVal l_DisplayMessagePrompts As Boolean)
            gb_DisplayMessagePrompts = l_DisplayMessagePrompts
        End Set
    End Property
    Public ReadOnly Property GetExpirationDateFromAPI() As String
        Get
            'Returns to the end-user
            GetExpirationDateFromAPI = gs_ExpirationDateFromAPI
        End Get
    End Property
    Public ReadOnly Property GetNumberOfUsersFromAPI() As String
        Get
            'Returns to the end-user
            GetNumberOfUsersFromAPI = gs_NumberOfUsersFromAPI
        End Get
    End Property
    Public ReadOnly Property GetCompanyNameFromAPI() As String
        Get
            'Returns to the end-user
            GetCompanyNameFromAPI = gs_CompanyNameFromAPI
        End Get
    End Property
    Public ReadOnly Property GetSubscriptionValidationStatus() As String
        Get
            'Returns to the end-user
            GetSubscriptionValidationStatus = gs_SubscriptionValidationStatus
        End Get
    End Property
    Public ReadOnly Property GetSubscriptionValidationMessage() As String
        Get
            'Returns to the end-user
            GetSubscriptionValidationMessage = gs_SubscriptionValidationMessage
        End Get
    End Property
    ''' <summary>
    ''' The Integer field is returned as a String through implicit conversion.
    ''' </summary>
    Public ReadOnly Property GetNumberOfDaysToExpiration() As String
        Get
            'Returns number of days left to expiration.
            GetNumberOfDaysToExpiration = gi_GetNumberOfDaysToExpiration
        End Get
    End Property

    'INSTANTIATION
    Public Sub New()
        'Instantiation without parameters.
    End Sub
    ''' <summary>
    ''' Company name and product code are stored directly, but the connection string goes through
    ''' SetConnectionString so the data access module is updated as well.
    ''' </summary>
    Public Sub New(ByVal CompanyName As String, ByVal ProductCode As String, ByVal ConnectionString As String)
        'Overloaded instantiation with parameters.
        gs_CompanyName = CompanyName
        gs_ProductCode = ProductCode
        SetConnectionString = ConnectionString
    End Sub

    ''' <summary>
    ''' Returns True when the subscription is valid or the offline grace period still allows use,
    ''' and False otherwise. Every path that does not throw sets gs_SubscriptionValidationStatus.
    ''' The order is fixed: database lookups refresh company and license data, the URL fields are
    ''' reset from the address file, the query strings are appended, then the service is called. A
    ''' successful, unexpired result also records today as the last successful validation date for
    ''' later offline checks.
    ''' </summary>
    Public Function ValidateProductSubscription() As Boolean

        'EXPIRATION PROCESS AND TASKS:
        'Unable to contact the API:
        'Within 5 days of the last successful validation, run normally.
        'Between 5 and 10 days, show a message and run normally.
        'After 10 days, show a message and quit.

        'API reachable:
        'Check for 30-20 day expiry, show message once.
        'Check for 20-10 day expiry, show message once.
        'Check for 10-5 day expiry, show message once.
        'Check for 5-1 day expiry, show message once per day.
        'Show message on the day of expiry.
        'Expired: show message and go to the renewal page.

        Dim ls_FirstRunDate, ls_ProductSubscriptionExpirationDate, ls_EncodedLicenseKey, ls_EncodedCompanyName As String
        Dim ls_EncodedCompanyAddress, ls_EncodedCompanyCity, ls_FinalWebAPIParameters As String
        Dim ls_BQEAPINoCacheRandomKey As String
        Dim ls_EncodedProductCode As String
        Dim ls_EncodedCompanyState As String
        Dim ls_EncodedCompanyPhone As String

        'Validation inputs are required.
        If gs_ConnectionString = "" Or gs_CompanyName = "" Or gs_ProductCode = "" Then
            gs_SubscriptionValidationStatus = "FAILED:VALIDATION INPUTS"
            gp_SetAndDisplayValidationMessage()
            Return False
        End If

        Try

            ls_FirstRunDate = ""
            ls_ProductSubscriptionExpirationDate = ""

            'Get company data and license codes again.
            'In case the table names are different...
            gp_GetCompanyInfoFromDB(gs_ProductCode)
            gp_GetLicKeyAndNumOfUsersFromDB(gs_ProductCode)
            ' This must run before the appends below, because it assigns the base URLs that the
            ' query string is added to.
            gf_GetAndSetBQEAPIServerAPIURLs()

            'URL Encodings
            ls_EncodedLicenseKey = BRINOMEXProductSubscriptionCommonModule.gf_EncodeURL(gs_LicenseKey)
            ls_EncodedCompanyName = BRINOMEXProductSubscriptionCommonModule.gf_EncodeURL(gs_CompanyName)
            ls_EncodedProductCode = BRINOMEXProductSubscriptionCommonModule.gf_EncodeURL(gs_ProductCode)
            ls_EncodedCompanyAddress = BRINOMEXProductSubscriptionCommonModule.gf_EncodeURL(gs_CompanyAddress)
            ls_EncodedCompanyCity = BRINOMEXProductSubscriptionCommonModule.gf_EncodeURL(gs_CompanyCity)
            ls_EncodedCompanyState = BRINOMEXProductSubscriptionCommonModule.gf_EncodeURL(gs_CompanyState)
            ls_EncodedCompanyPhone = BRINOMEXProductSubscriptionCommonModule.gf_EncodeURL(gs_CompanyPhone)

            'Random key so that the request is not served from a cache.
            ls_BQEAPINoCacheRandomKey = Date.Now.Ticks.ToString()
            ' Both validation servers receive the identical string, for example
            ' ?LK=key&CN=name&PC=code&Address=...&Phone=...&NoCacheRandomKey=ticks.
            ls_FinalWebAPIParameters = "?LK=" & ls_EncodedLicenseKey & _
            "&CN=" & ls_EncodedCompanyName & _
            "&PC=" & ls_EncodedProductCode & _
            "&Address=" & ls_EncodedCompanyAddress & _
            "&City=" & ls_EncodedCompanyCity & _
            "&State=" & ls_EncodedCompanyState & _
            "&Phone=" & ls_EncodedCompanyPhone & _
            "&NoCacheRandomKey=" & ls_BQEAPINoCacheRandomKey

            ' Appending with &= relies on each field holding a bare base URL at this point.
            gs_BQEAPIServerAddress1 &= ls_FinalWebAPIParameters
            gs_BQEAPIServerAddress2 &= ls_FinalWebAPIParameters

            'Renewal parameters WITHOUT company name.
            ls_FinalWebAPIParameters = "?LK=" & ls_EncodedLicenseKey & _
            "&City=" & ls_EncodedCompanyCity & _
            "&Phone=" & ls_EncodedCompanyPhone & _
            "&NoCacheRandomKey=" & ls_BQEAPINoCacheRandomKey


            ' The renewal URLs get a shorter query made of key, city, phone and the same no-cache
            ' value. Only RenewalURL1 is ever opened in this class.
            gs_BQEAPISubscriptionRenewalURL1 &= ls_FinalWebAPIParameters
            gs_BQEAPISubscriptionRenewalURL2 &= ls_FinalWebAPIParameters

            'API RESULTS
            ls_ProductSubscriptionExpirationDate = gf_CallProductSubscritionAPI()
            ' gf_CallProductSubscritionAPI returns a local date string, "null" when the second
            ' server explicitly answered null, or "" when neither server gave a usable reply. A
            ' parsed reply with no EXP_DATE arrives here as a fixed past date and so lands in the
            ' expired branch.
            If Not ls_ProductSubscriptionExpirationDate = "" And Not ls_ProductSubscriptionExpirationDate = "null" Then
                'WebAPI login successful.
                Dim ldt_FinalExpiryDateForLocalComparisons As Date
                Dim ldt_FullCurrentDateOnly As Date

                ' Comparing against the date part only keeps the day count independent of the time
                ' of the run.
                ldt_FullCurrentDateOnly = Now.Date
                ldt_FinalExpiryDateForLocalComparisons = CDate(ls_ProductSubscriptionExpirationDate)

                'Add days until expiration to display. An example may be "You have 19 days until expiration"
                Dim ldtsp_DateDifference As TimeSpan = ldt_FinalExpiryDateForLocalComparisons.Subtract(ldt_FullCurrentDateOnly)

                ' TimeSpan.Days drops any fractional day, so an expiry date three days after today
                ' gives 3.
                gi_GetNumberOfDaysToExpiration = ldtsp_DateDifference.Days

                ' Today equal to the expiry date still counts as valid, which is why Case 0 exists
                ' below. The SVD-1 write that follows stores today's ticks, and the offline grace
                ' check later reads that value.
                If ldt_FullCurrentDateOnly <= ldt_FinalExpiryDateForLocalComparisons Then

                    'Before validating and returning to the application, save the last used date.
                    BRINOMEXProductSubscriptionCommonModule.gp_SaveBQSTableSetting(gs_ProductCode, "SVD-1", ldt_FullCurrentDateOnly.Ticks.ToString(), gs_ProductCode)


                    'PERIODIC REMINDERS
                    Select Case gi_GetNumberOfDaysToExpiration
                        ' Each band shows its reminder once. The persisted flag is read with a
                        ' default of "False" and set to "True" before the message is shown. For
                        ' example, 25 days left picks this case, and a later run at 22 days finds
                        ' the 3020 flag already True and stays silent.
                        Case 20 To 30
                            '20-30 days period remaining.
                            gs_SubscriptionValidationStatus = "SUCCESS:VALID BETWEEN 30-20"
                            'Show status flag is false. Show message and save as true.
                            If gf_GetBQSTableSetting(gs_ProductCode, "DISPLAY_EXP_SUCCESS_MSG_3020", "String", "False", gs_ProductCode) = "False" Then
                                BRINOMEXProductSubscriptionCommonModule.gp_SaveBQSTableSetting(gs_ProductCode, "DISPLAY_EXP_SUCCESS_MSG_3020", "True", gs_ProductCode)
                                gp_SetAndDisplayValidationMessage()
                            End If
                        ' The bands are contiguous whole-day ranges: 20-30, 10-19, 5-9, 1-4 and 0.
                        ' Anything above 30 falls to Case Else, and negative counts cannot reach
                        ' this Select because of the date check above.
                        Case 10 To 19
                            '10-19 days period remaining.
                            gs_SubscriptionValidationStatus = "SUCCESS:VALID BETWEEN 20-10"
                            'Show status flag is false. Show message and save as true.
                            If gf_GetBQSTableSetting(gs_ProductCode, "DISPLAY_EXP_SUCCESS_MSG_2010", "String", "False", gs_ProductCode) = "False" Then
                                BRINOMEXProductSubscriptionCommonModule.gp_SaveBQSTableSetting(gs_ProductCode, "DISPLAY_EXP_SUCCESS_MSG_2010", "True", gs_ProductCode)
                                gp_SetAndDisplayValidationMessage()
                            End If
                        Case 5 To 9
                            '5-9 days period remaining.
                            gs_SubscriptionValidationStatus = "SUCCESS:VALID BETWEEN 10-5"
                            'Show status flag is false. Show message and save as true.
                            If gf_GetBQSTableSetting(gs_ProductCode, "DISPLAY_EXP_SUCCESS_MSG_1005", "String", "False", gs_ProductCode) = "False" Then
                                BRINOMEXProductSubscriptionCommonModule.gp_SaveBQSTableSetting(gs_ProductCode, "DISPLAY_EXP_SUCCESS_MSG_1005", "True", gs_ProductCode)
                                gp_SetAndDisplayValidationMessage()
                            End If
                        ' The flag key includes the day count, so each of days 4, 3, 2 and 1 gets
                        ' its own once-only reminder. With 2 days left, for example, the key ends
                        ' in _2.
                        Case 1 To 4
                            '1-4 days period remaining.
                            gs_SubscriptionValidationStatus = "SUCCESS:VALID BETWEEN 5-0"
                            'Show status flag is false. Show message and save as true.
                            If gf_GetBQSTableSetting(gs_ProductCode, "DISPLAY_EXP_SUCCESS_MSG_0501_" & gi_GetNumberOfDaysToExpiration, "String", "False", gs_ProductCode) = "False" Then
                                BRINOMEXProductSubscriptionCommonModule.gp_SaveBQSTableSetting(gs_ProductCode, "DISPLAY_EXP_SUCCESS_MSG_0501_" & gi_GetNumberOfDaysToExpiration, "True", gs_ProductCode)
                                gp_SetAndDisplayValidationMessage()
                            End If
                        ' No flag is used here, so the expiry-day message appears on every run
                        ' that day.
                        Case 0
                            '0 days period remaining.
                            'Show message everyday until expiration.
                            gs_SubscriptionValidationStatus = "SUCCESS:VALID BETWEEN 0-0"
                            gp_SetAndDisplayValidationMessage()
                        ' With more than 30 days left no message is shown, and all reminder flags
                        ' are cleared so the next approach to expiry starts the reminders afresh.
                        Case Else
                            gs_SubscriptionValidationStatus = "SUCCESS:VALID"
                            gp_ResetDisplayExpSuccessMsgFlags()
                    End Select

                    Return True
                Else

                    'Unfortunately, expired, let's show message and quit (allow user login to validate).

                    gs_SubscriptionValidationStatus = "FAILED:EXPIRED"
                    ' The flags are cleared here too, so once the subscription is renewed the
                    ' reminders for the new term can show again.
                    gp_SetAndDisplayValidationMessage()
                    gp_ResetDisplayExpSuccessMsgFlags()

                    'Show message to renew/upgrade and go to web page to renew.
                    If gb_DisplayMessagePrompts Then
                        ' The URL is launched only if gf_IsWebUrl accepts it as an absolute http
                        ' or https address. Any launch failure is swallowed, so the method still
                        ' returns False with the expired status.
                        Try
                            If gf_IsWebUrl(gs_BQEAPISubscriptionRenewalURL1) Then
                                Process.Start(gs_BQEAPISubscriptionRenewalURL1)
                            End If
                        Catch ex As Exception
                            'We tried to launch the browser but it failed.
                        End Try
                    End If

                    Return False
                End If
            End If

            'The API answered, but the license key is not valid.
            If ls_ProductSubscriptionExpirationDate = "null" Then
                ' This is reached when the service answered but gave no date. "null" means the key
                ' was rejected, and no offline grace period applies.
                gs_SubscriptionValidationStatus = "FAILED:INVALID KEY"
                gp_SetAndDisplayValidationMessage()
                Return False
            End If

            'WebAPI login failed. Use the last used date saved in the database.
            ls_FirstRunDate = gf_GetBQSTableSetting(gs_ProductCode, "SVD-1", "String", Now.Date.Ticks.ToString(), gs_ProductCode)

            ' Offline path. SVD-1 holds the ticks of the last successful validation, and when none
            ' is stored the default is today's ticks, so a product never validated online starts
            ' inside the grace period.
            Dim ldt_LastUsedDateFromDB As Date
            ' CLng throws if the stored value is not a tick count, and the outer Catch passes that
            ' exception to the caller.
            ldt_LastUsedDateFromDB = New Date(CLng(ls_FirstRunDate))
            ' Worked example: a last success 7 days ago is not earlier than ten days back but is
            ' earlier than five, giving FAILED:WITHIN 5 DAYS and True. A last success 11 days ago
            ' gives FAILED:EXCEEDED 10 DAYS and False. Exactly 10 days ago is not strictly
            ' earlier, so the product still runs.
            If ldt_LastUsedDateFromDB < Now.Date.AddDays(-10) Then
                '10-day late. QUIT!
                gs_SubscriptionValidationStatus = "FAILED:EXCEEDED 10 DAYS"
                gp_SetAndDisplayValidationMessage()
                Return False
            ElseIf ldt_LastUsedDateFromDB < Now.Date.AddDays(-5) Then
                '5-day late. Next 5 days reminder and run normally.
                gs_SubscriptionValidationStatus = "FAILED:WITHIN 5 DAYS"
                gp_SetAndDisplayValidationMessage()
                Return True
            Else
                '5-days within the current date.
                gs_SubscriptionValidationStatus = "FAILED:WITHIN 10 DAYS"
                ' A recent success builds no message, and gs_SubscriptionValidationMessage keeps
                ' whatever it held before.
                Return True
            End If

        Catch exError As Exception
            'End app and display an error message.
            Throw exError
        End Try


    End Function

    ''' <summary>
    ''' Fetches a remote text file listing the server and renewal addresses, retrying once on an
    ''' empty or "Error :" reply, then falls back to the class constants for any URL still empty.
    ''' Every exception in the fetch and parse is swallowed, so this method cannot fail the
    ''' validation itself.
    ''' </summary>
    Private Sub gf_GetAndSetBQEAPIServerAPIURLs()
        Dim ls_RawContentFromFile As String
        Dim ls_RawContentFromFileString As String
        Dim lar_RawContentFromFile As String()

        Try
            'Getting the content of the text file with the server addresses.
            'This improves the service when one URL is DOWN.

            'Get server address information
            ls_RawContentFromFile = BRINOMEXProductSubscriptionCommonModule.gf_GenerateWebRequest("http://www.vendor.example/UserService/BQEAPI_URL_ADDRESS.txt", _
                                "", _
                                "application/text;charset=utf-8", _
                                "GET", _
                                False, _
                                "", _
                                0, _
                                "", _
                                "", _
                                "", _
                                2000)

            'If value is empty, try again as it can be a TIMEOUT.
            If ls_RawContentFromFile = "" OrElse ls_RawContentFromFile.StartsWith("Error :") Then
                ' The retry uses identical arguments. A second failure simply leaves the fields
                ' for the fallback step at the end.
                ls_RawContentFromFile = BRINOMEXProductSubscriptionCommonModule.gf_GenerateWebRequest("http://www.vendor.example/UserService/BQEAPI_URL_ADDRESS.txt", _
                                "", _
                                "application/text;charset=utf-8", _
                                "GET", _
                                False, _
                                "", _
                                0, _
                                "", _
                                "", _
                                "", _
                                2000)
            End If

            If ls_RawContentFromFile <> "" AndAlso Not ls_RawContentFromFile.StartsWith("Error :") Then
                ls_RawContentFromFileString = ls_RawContentFromFile
                ' Line feeds are removed before the content is split into entries.
                ls_RawContentFromFileString = ls_RawContentFromFileString.Replace(vbLf, "")
                lar_RawContentFromFile = ls_RawContentFromFileString.Split(vbCrLf)

                ' Entries at indexes 1, 3, 5 and 7 become server 1, server 2, renewal URL 1 and
                ' renewal URL 2. A shorter list throws inside the Try, which keeps any fields
                ' already assigned and lets the fallbacks below fill the rest.
                If UBound(lar_RawContentFromFile) > 0 Then
                    gs_BQEAPIServerAddress1 = lar_RawContentFromFile(1)
                    gs_BQEAPIServerAddress2 = lar_RawContentFromFile(3)

                    gs_BQEAPISubscriptionRenewalURL1 = lar_RawContentFromFile(5)
                    gs_BQEAPISubscriptionRenewalURL2 = lar_RawContentFromFile(7)

                    ' The renewal URLs are later passed to Process.Start, so anything that is not
                    ' an absolute http or https URL is blanked here and replaced by its constant
                    ' below. The server addresses get no such check.
                    If Not gf_IsWebUrl(gs_BQEAPISubscriptionRenewalURL1) Then gs_BQEAPISubscriptionRenewalURL1 = ""
                    If Not gf_IsWebUrl(gs_BQEAPISubscriptionRenewalURL2) Then gs_BQEAPISubscriptionRenewalURL2 = ""
                End If
            End If
        Catch ex As Exception

        End Try

        ' Any field that is still empty, or Nothing, which equals "" in VB, takes its constant.
        If gs_BQEAPIServerAddress1 = "" Then gs_BQEAPIServerAddress1 = BQEAPI_URL_Address1
        If gs_BQEAPIServerAddress2 = "" Then gs_BQEAPIServerAddress2 = BQEAPI_URL_Address2

        If gs_BQEAPISubscriptionRenewalURL1 = "" Then gs_BQEAPISubscriptionRenewalURL1 = BQEAPI_URL_SubscriptionRenewalURL1
        If gs_BQEAPISubscriptionRenewalURL2 = "" Then gs_BQEAPISubscriptionRenewalURL2 = BQEAPI_URL_SubscriptionRenewalURL2

    End Sub


    ''' <summary>
    ''' Returns True only for a non-empty string that parses as an absolute URI with the http or
    ''' https scheme. Relative paths, file paths and other schemes return False.
    ''' </summary>
    Private Function gf_IsWebUrl(ByVal ps_Url As String) As Boolean
        Dim luri_Url As Uri = Nothing
        If String.IsNullOrEmpty(ps_Url) Then Return False
        If Not Uri.TryCreate(ps_Url, UriKind.Absolute, luri_Url) Then Return False
        Return luri_Url.Scheme = Uri.UriSchemeHttp OrElse luri_Url.Scheme = Uri.UriSchemeHttps
    End Function

    ''' <summary>
    ''' Tries server 1 first, then server 2 if server 1 gave an empty, "Error :" or "null" reply. If
    ''' server 2 also fails, it returns "null" when server 2 said null and "" otherwise, without
    ''' touching the parsed fields. On a usable reply it scans the JSON for EXP_DATE, NUM_OF_USERS
    ''' and COMPANY and returns the expiry date as a local date string.
    ''' </summary>
    Private Function gf_CallProductSubscritionAPI() As String
        'Call the first web address, then the second one if the first fails.

        Dim ls_RawProductSubscriptionResult As String
        Dim ls_FinalProductSubsciptionResult As String
        ls_FinalProductSubsciptionResult = ""

        ls_RawProductSubscriptionResult = BRINOMEXProductSubscriptionCommonModule.gf_GenerateWebRequest(gs_BQEAPIServerAddress1, _
                                "", _
                                "application/json;charset=utf-8", _
                                "GET", _
                                False, _
                                "", _
                                0, _
                                "", _
                                "", _
                                "", _
                                2000)

        ' A "null" from server 1 is not taken as final on its own; server 2 decides whether the
        ' key is invalid.
        If ls_RawProductSubscriptionResult <> "" AndAlso Not ls_RawProductSubscriptionResult.StartsWith("Error :") AndAlso _
            ls_RawProductSubscriptionResult <> "null" Then
            ls_FinalProductSubsciptionResult = ls_RawProductSubscriptionResult
        Else

            ls_RawProductSubscriptionResult = BRINOMEXProductSubscriptionCommonModule.gf_GenerateWebRequest(gs_BQEAPIServerAddress2, _
                                "", _
                                "application/json;charset=utf-8", _
                                "GET", _
                                False, _
                                "", _
                                0, _
                                "", _
                                "", _
                                "", _
                                2000)

            If ls_RawProductSubscriptionResult <> "" AndAlso Not ls_RawProductSubscriptionResult.StartsWith("Error :") AndAlso _
                ls_RawProductSubscriptionResult <> "null" Then
                ls_FinalProductSubsciptionResult = ls_RawProductSubscriptionResult
            Else
                If ls_RawProductSubscriptionResult = "null" Then
                    ls_FinalProductSubsciptionResult = "null"
                Else
                    'An error has occured or something.
                    ls_FinalProductSubsciptionResult = ""
                End If

                ' This early return skips the date formatting below, which is how the caller tells
                ' these two results apart from a date.
                Return ls_FinalProductSubsciptionResult
            End If

        End If

        'Loop through the string value >> ls_FinalProductSubsciptionResult
        If ls_FinalProductSubsciptionResult <> "" Then
            Dim reader As JsonTextReader = Nothing
            ' Malformed JSON is ignored. Fields read before the error keep their new values, and
            ' fields not reached keep their earlier ones.
            Try
                reader = New JsonTextReader(New StringReader(ls_FinalProductSubsciptionResult))
                ' Tokens are walked until the first EndObject. Property names are matched
                ' case-insensitively, and the text of the following token is taken as the value,
                ' so a nested object ends the scan early.
                While reader.Read() And reader.Token <> JsonToken.EndObject
                    Select Case reader.Text.ToUpper()
                        Case "EXP_DATE"
                            reader.Read()
                            gs_ExpirationDateFromAPI = reader.Text
                        Case "NUM_OF_USERS"
                            reader.Read()
                            gs_NumberOfUsersFromAPI = reader.Text
                        Case "COMPANY"
                            reader.Read()
                            gs_CompanyNameFromAPI = reader.Text
                    End Select
                End While
            Catch exError As Exception
                'Display nothing.
            Finally
                reader = Nothing
            End Try
        End If

        'Syntax cleanup
        'Local date formatting.
        If gs_ExpirationDateFromAPI = "" Or gs_ExpirationDateFromAPI = "null" Then
            ' A missing or null expiry is replaced by a fixed date long past, which the caller
            ' then treats as expired rather than as an error.
            gs_ExpirationDateFromAPI = "01/01/2000"
        End If
        ' The result of gf_USDateStringToLocalDateString is the string that CDate later parses in
        ' ValidateProductSubscription and gp_SetAndDisplayValidationMessage.
        gs_ExpirationDateFromAPI = BRINOMEXProductSubscriptionCommonModule.gf_USDateStringToLocalDateString(gs_ExpirationDateFromAPI)

        'Return the local expiration date.
        ls_FinalProductSubsciptionResult = gs_ExpirationDateFromAPI
        Return ls_FinalProductSubsciptionResult
    End Function

    ''' <summary>
    ''' Resets the five company fields, then loads them from a table chosen by the first four
    ''' characters of the product code; with an empty code they stay empty. Every row is read and
    ''' the last one wins. An empty table leaves the fields empty, and they then go to the service
    ''' as blank parameters.
    ''' </summary>
    Private Sub gp_GetCompanyInfoFromDB(ByVal pProductCode As String)

        'READ Company Table
        'BQHR => table BQHRCompany.
        'AO20 and EO20 => table ol_client.
        'Others => table Company.

        gs_CompanyName = ""
        gs_CompanyAddress = ""
        gs_CompanyCity = ""
        gs_CompanyState = ""
        gs_CompanyPhone = ""

        If pProductCode <> "" Then

            'PRODUCT CODE PROCESSING
            Dim ls_ProductCodeFirst5Chars As String
            Dim ls_CommandText As String
            Dim ls_CompanyTableName As String = "Company"

            'BQHR, AG20 and EO20
            If pProductCode.Length > 4 Then
                ' Codes of four characters or fewer are used whole. For example, "AG20_X" gives
                ' "AG20", while "AO2" matches no case and falls back to Company.
                ls_ProductCodeFirst5Chars = pProductCode.Substring(0, 4)
            Else
                ls_ProductCodeFirst5Chars = pProductCode
            End If

            Select Case ls_ProductCodeFirst5Chars.ToUpper
                Case "BQHR"
                    ls_CompanyTableName = "BQHRCompany"
                    ls_CommandText = "SELECT * FROM " & ls_CompanyTableName & ";"
                Case "AG20"
                    ls_CompanyTableName = "Company"
                    ls_CommandText = "SELECT * FROM " & ls_CompanyTableName & ";"
                ' ol_client uses its own column names, so they are aliased to CoName, CoAddress,
                ' CoCity, CoState and CoPhone for the shared reading loop. The tables read with
                ' SELECT * must already have columns with those names.
                Case "AO20", "EO20"
                    ls_CompanyTableName = "ol_client"
                    ls_CommandText = "SELECT company_name as CoName,address1 as CoAddress,city as CoCity,state as CoState,phone as CoPhone FROM " & ls_CompanyTableName & ";"
                Case Else
                    ls_CompanyTableName = "Company"
                    ls_CommandText = "SELECT * FROM " & ls_CompanyTableName & ";"
            End Select

            ' The command is built on the shared cnGlobal connection after gp_cnGlobal(True) is
            ' called.
            BRINOMEXProductSubscriptionDataAccessModule.gp_cnGlobal(True)
            Dim cmdGlobal As New OleDbCommand(ls_CommandText, BRINOMEXProductSubscriptionDataAccessModule.cnGlobal)

            Dim drGlobal As OleDbDataReader = Nothing

            Try

                drGlobal = cmdGlobal.ExecuteReader()

                While drGlobal.Read
                    ' Concatenating with "" turns a database null into an empty string before it
                    ' is stored.
                    gs_CompanyName = drGlobal("CoName") & "" & ""
                    gs_CompanyAddress = drGlobal("CoAddress") & "" & ""
                    gs_CompanyCity = drGlobal("CoCity") & ""
                    gs_CompanyState = drGlobal("CoState") & ""
                    gs_CompanyPhone = drGlobal("CoPhone") & ""
                End While

            Catch x As Exception
                Throw (x)
            Finally
                ' The reader is closed whether or not the read failed, and any exception is
                ' rethrown to ValidateProductSubscription.
                If drGlobal IsNot Nothing AndAlso drGlobal.IsClosed = False Then
                    drGlobal.Close()
                    drGlobal = Nothing
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Maps the product code, then reads the license key and the user count with two scalar queries
    ''' on cnGlobal. The queries go to BQLicense, or to ol_client for AO20 and EO20 codes.
    ''' </summary>
    Private Sub gp_GetLicKeyAndNumOfUsersFromDB(ByVal pls_ProdCode As String)
        'FIND License KEY from the License Table by product code.

        BRINOMEXProductSubscriptionDataAccessModule.gp_cnGlobal(True)

        'If product code ends with AE (accrual engine), AB (activity based billing) or AP (group punching)
        'This is for Business Manager only.
        'Thus, trim the last 2 characters to get the main product code (i.e.: BQAG20_20AE to BQAG20_20E)
        If pls_ProdCode.EndsWith("AE") Then
            ' For instance, XYZ20AP becomes XYZ20P: the two-letter suffix is cut and its last
            ' letter is added back.
            pls_ProdCode = pls_ProdCode.Substring(0, pls_ProdCode.Length - 2)
            pls_ProdCode += "E"
        ElseIf pls_ProdCode.EndsWith("AP") Then
            pls_ProdCode = pls_ProdCode.Substring(0, pls_ProdCode.Length - 2)
            pls_ProdCode += "P"
        ElseIf pls_ProdCode.EndsWith("AB") Then
            pls_ProdCode = pls_ProdCode.Substring(0, pls_ProdCode.Length - 2)
            pls_ProdCode += "B"
        End If


        'Setting the select statements for all possible queries.
        Dim ls_CommandText As String
        ' Single quotes are doubled so the code stays inside its SQL string literal, and both
        ' queries use this escaped value.
        Dim ls_SafeProdCode As String = pls_ProdCode.Replace("'", "''")
        Dim ls_BQSourceDBTable1 = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & ls_SafeProdCode & "';"
        Dim ls_BQSourceDBTable2 = "SELECT NumofUsers FROM BQLicense WHERE ProductCode = '" & ls_SafeProdCode & "';"

        'PRODUCT CODE PROCESSING
        Dim ls_ProductCodeFirst5Chars As String
        'BQHR, AG20 and EO20
        If pls_ProdCode.Length > 4 Then
            ' The prefix is taken after the suffix mapping, so the rewritten code decides which
            ' table is queried.
            ls_ProductCodeFirst5Chars = pls_ProdCode.Substring(0, 4)
        Else
            ls_ProductCodeFirst5Chars = pls_ProdCode
        End If

        Select Case ls_ProductCodeFirst5Chars.ToUpper
            ' BQHR, AG20 and every unlisted prefix keep the BQLicense queries.
            Case "BQHR", "AG20"
                'All data is loaded from BQLicense table.
            Case "AO20", "EO20"
                'Query ol_client table instead for license.
                ls_BQSourceDBTable1 = "SELECT license FROM ol_client WHERE ProductCode = '" & ls_SafeProdCode & "';"
                ls_BQSourceDBTable2 = "SELECT license_count FROM ol_client WHERE ProductCode = '" & ls_SafeProdCode & "';"
        End Select

        Try
            ls_CommandText = ls_BQSourceDBTable1
            ' The key read here replaces any value supplied through SetLicenseKey, and the user
            ' count goes to gs_NumOfUsers.
            gs_LicenseKey = BRINOMEXProductSubscriptionDataAccessModule.gf_ExecuteQueryScalar(ls_CommandText, BRINOMEXProductSubscriptionDataAccessModule.cnGlobal, False)

            ls_CommandText = ls_BQSourceDBTable2
            gs_NumOfUsers = BRINOMEXProductSubscriptionDataAccessModule.gf_ExecuteQueryScalar(ls_CommandText, BRINOMEXProductSubscriptionDataAccessModule.cnGlobal, False)

        Catch ex As Exception
            Throw ex
        End Try


    End Sub


    ''' <summary>
    ''' Writes "False" to all eight reminder flag keys, so each band's once-only message can show
    ''' again in the next expiry cycle. Any save failure is rethrown.
    ''' </summary>
    Private Sub gp_ResetDisplayExpSuccessMsgFlags()
        Try
            BRINOMEXProductSubscriptionCommonModule.gp_SaveBQSTableSetting(gs_ProductCode, "DISPLAY_EXP_SUCCESS_MSG_3020", "False", gs_ProductCode)
            BRINOMEXProductSubscriptionCommonModule.gp_SaveBQSTableSetting(gs_ProductCode, "DISPLAY_EXP_SUCCESS_MSG_2010", "False", gs_ProductCode)
            BRINOMEXProductSubscriptionCommonModule.gp_SaveBQSTableSetting(gs_ProductCode, "DISPLAY_EXP_SUCCESS_MSG_1005", "False", gs_ProductCode)
            BRINOMEXProductSubscriptionCommonModule.gp_SaveBQSTableSetting(gs_ProductCode, "DISPLAY_EXP_SUCCESS_MSG_0501_5", "False", gs_ProductCode)
            BRINOMEXProductSubscriptionCommonModule.gp_SaveBQSTableSetting(gs_ProductCode, "DISPLAY_EXP_SUCCESS_MSG_0501_4", "False", gs_ProductCode)
            BRINOMEXProductSubscriptionCommonModule.gp_SaveBQSTableSetting(gs_ProductCode, "DISPLAY_EXP_SUCCESS_MSG_0501_3", "False", gs_ProductCode)
            BRINOMEXProductSubscriptionCommonModule.gp_SaveBQSTableSetting(gs_ProductCode, "DISPLAY_EXP_SUCCESS_MSG_0501_2", "False", gs_ProductCode)
            BRINOMEXProductSubscriptionCommonModule.gp_SaveBQSTableSetting(gs_ProductCode, "DISPLAY_EXP_SUCCESS_MSG_0501_1", "False", gs_ProductCode)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds gs_SubscriptionValidationMessage from the current status and, when prompts are on,
    ''' shows it in a message box. An empty status does nothing.
    ''' </summary>
    Private Sub gp_SetAndDisplayValidationMessage()
        Dim ls_BRINOMEXSubscriptionMessage1 As String
        Dim ls_LineBreak As String
        Dim ls_BRINOMEXSubscriptionMessage2 As String

        Try
            ' With prompts off, the message text holds the literal two characters \n instead of a
            ' newline.
            ls_LineBreak = vbNewLine
            If Not gb_DisplayMessagePrompts Then
                ls_LineBreak = "\n"
            End If

            If gs_SubscriptionValidationStatus <> "" Then
                ls_BRINOMEXSubscriptionMessage2 = ""
                ' This contact block is appended only to the expired, reminder and expiry-day
                ' messages.
                ls_BRINOMEXSubscriptionMessage1 = ls_LineBreak & "USA OFFICE:"
                ls_BRINOMEXSubscriptionMessage1 = ls_BRINOMEXSubscriptionMessage1 & ls_LineBreak & "Sales: (555)-010-0100 or +1555-010-0101"
                ls_BRINOMEXSubscriptionMessage1 = ls_BRINOMEXSubscriptionMessage1 & ls_LineBreak & "Email: Sales@vendor.example"
                ls_BRINOMEXSubscriptionMessage1 = ls_BRINOMEXSubscriptionMessage1 & ls_LineBreak
                ls_BRINOMEXSubscriptionMessage1 = ls_BRINOMEXSubscriptionMessage1 & ls_LineBreak & "AUSTRALIA OFFICE:"
                ls_BRINOMEXSubscriptionMessage1 = ls_BRINOMEXSubscriptionMessage1 & ls_LineBreak & "Sales: 1300 000 000"
                ls_BRINOMEXSubscriptionMessage1 = ls_BRINOMEXSubscriptionMessage1 & ls_LineBreak & "Email: aus-sales@vendor.example"
                ls_BRINOMEXSubscriptionMessage1 = ls_BRINOMEXSubscriptionMessage1 & ls_LineBreak
                ls_BRINOMEXSubscriptionMessage1 = ls_BRINOMEXSubscriptionMessage1 & ls_LineBreak & "EUROPE OFFICE:"
                ls_BRINOMEXSubscriptionMessage1 = ls_BRINOMEXSubscriptionMessage1 & ls_LineBreak & "Sales: +44 20 0000 000"
                ls_BRINOMEXSubscriptionMessage1 = ls_BRINOMEXSubscriptionMessage1 & ls_LineBreak & "Email: uk-sales@vendor.example"
                ls_BRINOMEXSubscriptionMessage1 = ls_BRINOMEXSubscriptionMessage1 & ls_LineBreak

                Select Case gs_SubscriptionValidationStatus.ToUpper
                    Case "FAILED:VALIDATION INPUTS"
                        ls_BRINOMEXSubscriptionMessage2 = "Product validation requires Company Name, Product Code and Connection String."
                        gs_SubscriptionValidationMessage = ls_BRINOMEXSubscriptionMessage2
                    Case "FAILED:EXPIRED"
                        ls_BRINOMEXSubscriptionMessage2 = "Our records indicate that your subscription has expired. "
                        ls_BRINOMEXSubscriptionMessage2 = ls_BRINOMEXSubscriptionMessage2 & "Please renew your subscription by contacting us at:"
                        ls_BRINOMEXSubscriptionMessage2 = ls_BRINOMEXSubscriptionMessage2 & ls_LineBreak & ls_BRINOMEXSubscriptionMessage1
                        gs_SubscriptionValidationMessage = ls_BRINOMEXSubscriptionMessage2
                    Case "FAILED:INVALID KEY"
                        ls_BRINOMEXSubscriptionMessage2 = "Application is unable to validate your subscription. "
                        ls_BRINOMEXSubscriptionMessage2 = ls_BRINOMEXSubscriptionMessage2 & "Please provide the most recent license keys as prompted."
                        gs_SubscriptionValidationMessage = ls_BRINOMEXSubscriptionMessage2
                    Case "FAILED:EXCEEDED 10 DAYS"
                        ls_BRINOMEXSubscriptionMessage2 = "Application is unable to validate your subscription. "
                        ls_BRINOMEXSubscriptionMessage2 = ls_BRINOMEXSubscriptionMessage2 & "To continue using this product, please make sure your system is connected to the Internet."
                        ls_BRINOMEXSubscriptionMessage2 = ls_BRINOMEXSubscriptionMessage2 & ls_LineBreak & ls_LineBreak & "NOTE: Your security or anti virus software can also block the Internet access to the application."
                        gs_SubscriptionValidationMessage = ls_BRINOMEXSubscriptionMessage2
                    Case "FAILED:WITHIN 5 DAYS"
                        ls_BRINOMEXSubscriptionMessage2 = "Application is unable to validate your subscription. "
                        ls_BRINOMEXSubscriptionMessage2 = ls_BRINOMEXSubscriptionMessage2 & "Application will attempt the validation for a few more days. "
                        ls_BRINOMEXSubscriptionMessage2 = ls_BRINOMEXSubscriptionMessage2 & "Subscription validation is required to use this product."
                        ls_BRINOMEXSubscriptionMessage2 = ls_BRINOMEXSubscriptionMessage2 & ls_LineBreak & ls_LineBreak & "NOTE: "
                        ls_BRINOMEXSubscriptionMessage2 = ls_BRINOMEXSubscriptionMessage2 & ls_LineBreak & "1. Please make sure your system is connected to the Internet."
                        ls_BRINOMEXSubscriptionMessage2 = ls_BRINOMEXSubscriptionMessage2 & ls_LineBreak & "2. Your security or anti virus software can also block the validation process."
                        gs_SubscriptionValidationMessage = ls_BRINOMEXSubscriptionMessage2
                    Case "SUCCESS:VALID BETWEEN 30-20", "SUCCESS:VALID BETWEEN 20-10", "SUCCESS:VALID BETWEEN 10-5", "SUCCESS:VALID BETWEEN 5-0"
                        ' CDate parses the local-format string stored by
                        ' gf_CallProductSubscritionAPI. The day count shown is the same
                        ' gi_GetNumberOfDaysToExpiration that chose the band.
                        ls_BRINOMEXSubscriptionMessage2 = "Your subscription will expire on " & CDate(gs_ExpirationDateFromAPI).Date.ToLongDateString & ". "
                        ls_BRINOMEXSubscriptionMessage2 = ls_BRINOMEXSubscriptionMessage2 & "You have " & gi_GetNumberOfDaysToExpiration & " day(s) remaining to renew your subscription."
                        ls_BRINOMEXSubscriptionMessage2 = ls_BRINOMEXSubscriptionMessage2 & ls_LineBreak & ls_LineBreak & "To ensure uninterrupted usage of the software, please contact us at:"
                        ls_BRINOMEXSubscriptionMessage2 = ls_BRINOMEXSubscriptionMessage2 & ls_LineBreak & ls_BRINOMEXSubscriptionMessage1
                        gs_SubscriptionValidationMessage = ls_BRINOMEXSubscriptionMessage2
                    Case "SUCCESS:VALID BETWEEN 0-0"
                        ls_BRINOMEXSubscriptionMessage2 = "Your subscription will expire today! "
                        ls_BRINOMEXSubscriptionMessage2 = ls_BRINOMEXSubscriptionMessage2 & "Please renew your subscription now by contacting us at:"
                        ls_BRINOMEXSubscriptionMessage2 = ls_BRINOMEXSubscriptionMessage2 & ls_LineBreak & ls_BRINOMEXSubscriptionMessage1
                        gs_SubscriptionValidationMessage = ls_BRINOMEXSubscriptionMessage2
                    Case Else
                        'Do nothing.
                End Select


                'Prompt message.
                If gb_DisplayMessagePrompts = "True" Then
                    ' The dialog is modal, so ValidateProductSubscription does not continue until
                    ' the user dismisses it.
                    MessageBox.Show(ls_BRINOMEXSubscriptionMessage2, _
                                    "Message", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Exclamation)
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


End Class
