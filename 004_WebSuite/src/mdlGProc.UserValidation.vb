Option Strict Off
Option Explicit On

Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web

Partial Public Module mdlGProc


    ''' <summary>
    ''' Copies the first row of the Company table into the session keys gs_CoName through gs_CoFax,
    ''' trimmed. When the table is empty or CoName is blank, no key is written and earlier session
    ''' values stay. Errors while reading go to gp_ExceptionHandler, and the Finally block closes
    ''' the reader in every case.
    ''' </summary>
    Public Sub gf_GetCompanyInfo()
        Dim oRs As IDataReader = Nothing
        Dim bOpenedRs As Boolean = False
        Dim SQL As String = "SELECT CoName, COAddress, COAddress2, COCity, COState, COZip,CoPhone,CoFax FROM Company;"
        oRs = gf_ExecuteReader(SQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        Try
            If oRs.Read = True Then
                If oRs("CoName").ToString.Trim <> "" Then
                    HttpContext.Current.Session("gs_CoName") = oRs("CoName").ToString.Trim
                    HttpContext.Current.Session("gs_CoAddress") = oRs("CoAddress").ToString.Trim
                    HttpContext.Current.Session("gs_CoAddress2") = oRs("CoAddress2").ToString.Trim
                    HttpContext.Current.Session("gs_CoCity") = oRs("CoCity").ToString.Trim
                    HttpContext.Current.Session("gs_CoState") = oRs("CoState").ToString.Trim
                    HttpContext.Current.Session("gs_CoZip") = oRs("CoZip").ToString.Trim
                    HttpContext.Current.Session("gs_CoPhone") = oRs("CoPhone").ToString.Trim
                    HttpContext.Current.Session("gs_CoFax") = oRs("CoFax").ToString.Trim
                End If
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        Finally
            gp_CloseReader(oRs)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the stored registration key passes TimeLockRegLic.gf_IsRegKeyOK, or while
    ''' the evaluation period is still running. It also sets Session("InEvalMode"), which
    ''' gf_IsWebUser reads to skip its user checks. On expiry it fills RtnEvalMsg and clears
    ''' RtnStatusMsg.
    ''' </summary>
    Public Function gf_IsRegistered(ByRef RtnEvalMsg As String, ByRef RtnStatusMsg As String) As Boolean
        Dim RetValue As Boolean
        ' Once passed through DoDecrypt, this DataMode value is read below as the evaluation end
        ' date.
        Dim sMode As String = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataMode", CStr(HttpContext.Current.Session("gs_SettingPath")))
        Dim sRegKey As String
        Dim sDate As String
        Dim DaysLeft As Object
        ' A missing key reads as "" and goes straight to the evaluation check in the Else branch.
        sRegKey = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "WS2014_REGKEY", "", False, "")
        If sRegKey <> "" Then
            RetValue = TimeLockRegLic.gf_IsRegKeyOK(sRegKey, CStr(HttpContext.Current.Session("gs_CoName")), "WS2014E", "2014V150")
            ' An invalid key is treated like a missing one. This evaluation block is repeated in
            ' the Else branch below, so both copies must be changed together.
            If RetValue = False Then
                ' Check for Evaluation days
                sDate = DoDecrypt(sMode)       ' Has Current date for SQL server being pointed to
                ' Empty or unparseable date text becomes yesterday, which fails the range test
                ' below and so counts as expired.
                If sDate <> "" Then
                    If IsDate(sDate) = False Then
                        sDate = CDate(Today).AddDays(-1).ToShortDateString
                    End If
                Else
                    sDate = CDate(Today).AddDays(-1).ToShortDateString
                End If
                ' The end date must be strictly after today and strictly before today plus 31
                ' days. An end date 15 days ahead passes with DaysLeft 15, while today, any past
                ' date, or a date 31 or more days ahead counts as expired.
                If CDate(sDate) > Today And CDate(sDate) < CDate(Today).AddDays(31) Then
                    DaysLeft = DateDiff(DateInterval.Day, Today, CDate(sDate))
                    HttpContext.Current.Session("EvalMessage") = "You are currently using an evaluation copy of " + HttpContext.Current.Session("gs_MyProductName") + "."
                    HttpContext.Current.Session("EvalMessage") += "The program will expire on " & sDate
                    HttpContext.Current.Session("EvalMessage") += ". Days remaining = " & DaysLeft
                    RetValue = True
                    ' Marking the key "EVAL" is what sets InEvalMode to True below. A valid key or
                    ' an expired evaluation leaves it False.
                    sRegKey = "EVAL"
                Else
                    RtnEvalMsg = "Your Evaluation period has expired." & vbLf
                    RtnEvalMsg += "Please call 800-555-0199 to purchase license keys." & vbLf
                    RetValue = False
                    RtnStatusMsg = ""
                End If
            End If
        Else
            ' Check for Evaluation days
            sDate = DoDecrypt(sMode)       ' Has Current date for SQL server being pointed to
            If sDate <> "" Then
                If IsDate(sDate) = False Then
                    sDate = CDate(Today).AddDays(-1).ToShortDateString
                End If
            Else
                sDate = CDate(Today).AddDays(-1).ToShortDateString
            End If
            ' Same window as above: an end date 1 to 30 days ahead is accepted.
            If CDate(sDate) > Today And CDate(sDate) < CDate(Today).AddDays(31) Then
                DaysLeft = DateDiff(DateInterval.Day, Today, CDate(sDate))
                HttpContext.Current.Session("EvalMessage") = "You are currently using an evaluation copy of " + HttpContext.Current.Session("gs_MyProductName") + "."
                HttpContext.Current.Session("EvalMessage") += "The program will expire on " & sDate
                HttpContext.Current.Session("EvalMessage") += ". Days remaining = " & DaysLeft
                RetValue = True
                sRegKey = "EVAL"
            Else
                RtnEvalMsg = "Your Evaluation period has expired." & vbLf
                RtnEvalMsg += "Please call 800-555-0199 to purchase license keys." & vbLf
                RetValue = False
                RtnStatusMsg = ""
            End If
        End If

        If sRegKey = "EVAL" Then
            HttpContext.Current.Session("InEvalMode") = True
        Else
            HttpContext.Current.Session("InEvalMode") = False
        End If
        Return RetValue
    End Function

    ''' <summary>
    ''' Returns True in evaluation mode, for the SUPERVISOR login, and for any other login that has
    ''' a WebUsers row for the session's ProdCode. iResp starts at -1, meaning allowed, and only 0
    ''' denies.
    ''' </summary>
    Public Function gf_IsWebUser(ByVal UID As String, _
                              ByRef RtnStatusMsg As String) As Boolean
        ' **********************************************************************************
        '   Description: Returns true/false as to whether you can create/change reports.
        '
        '   Returns:     True or False
        '   Created: 8/97
        ' **********************************************************************************
        If HttpContext.Current.Session("InEvalMode") = True Then
            Return True
        End If

        Dim iNum As Integer
        Dim iResp As Short      ' 0 = No
        Dim SQL As String = String.Empty
        iResp = -1

        Try
            ' The SUPERVISOR comparison ignores case, so "supervisor" also skips the WebUsers
            ' lookup and stays allowed.
            If UID.ToUpper <> "SUPERVISOR" Then
                SQL = "SELECT COUNT(WebUsers.EmployeeID) FROM WebUsers " & _
                      "INNER JOIN Employee ON WebUsers.EmployeeID =Employee.EmployeeID " & _
                      "WHERE WebUsers.ProductID='" & HttpContext.Current.Session("ProdCode") & "' " & _
                      "AND Employee.LoginID='" & gf_CleanString(UID) & "';"
                ' Counts rows joining WebUsers to the employee with this LoginID for the current
                ' product; a count of zero denies.
                iNum = gf_ExecuteQueryScalar(SQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "Number")
                If iNum > 0 Then       ' must be a valid web user
                    HttpContext.Current.Session("giBQWebUsers") = iNum
                    If iNum < 1 Then
                        iResp = 0
                    End If
                Else
                    iResp = 0
                End If
            Else
                iResp = -1
            End If

            ' This product-wide total runs for every caller, including SUPERVISOR, and overwrites
            ' the per-login count stored above. giBQWebUsers therefore ends as the product total,
            ' or 0 when there are none.
            SQL = "SELECT COUNT(*) FROM WebUsers " &
                  "WHERE  WebUsers.ProductID = '" & HttpContext.Current.Session("ProdCode") & "';"
            iNum = CInt(gf_ExecuteQueryScalar(SQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection)))
            If iNum > 0 Then
                HttpContext.Current.Session("giBQWebUsers") = iNum
            Else
                HttpContext.Current.Session("giBQWebUsers") = 0     ' Best guess for now
            End If

        Catch oErr As Exception
            ' Any database or conversion failure in the Try denies access.
            iResp = 0
            RtnStatusMsg = "An Error Occurred While Validating Web Users" & vbNewLine & _
                           "Error: " & oErr.Message & vbNewLine & _
                           "Please Contact Technical Support for Assistance."
        End Try

        If iResp = 0 Then
            RtnStatusMsg = "You are not authorized to use " + HttpContext.Current.Session("gs_MyProductName") + "." & vbNewLine & _
            "Please contact your system administrator."
        End If
        ' An iResp of -1 gives True and 0 gives False.
        Return (iResp <> 0)

    End Function

    ''' <summary>
    ''' Checks a login by reading the stored password from the start of the user's module-0 security
    ''' string. On success, Session("gs_UserID") holds the EmployeeID for ordinary logins, or
    ''' "SUPERVISOR" for the supervisor. Session("gs_UserPassword") holds the trimmed password.
    ''' </summary>
    Public Function gf_IsValidBQPassword(ByVal UID As String, _
                                        ByVal PWD As String, _
                                        ByRef RtnStatusMsg As String) As Boolean
        ' *********************************************************************************
        '   Description: Function to look up UID (userID) and PWD (Password) in the
        '                Security table of the global database.
        '
        '   Returns:        TRUE if user exists and the password matches
        '                   FALSE if user or password is invalid
        '
        '   Parameters:     UID = User ID entered in the logon dialog
        '                   PWD = Password entered in the logon dialog
        '   Created: 9/23/93
        ' *********************************************************************************
        Dim sSecuritySettings As String = ""
        Dim iPosition As Integer
        Dim sUsePWD As String = ""
        Dim iResp As Short = 0

        Try
            Try
                If UID.ToUpper.Trim <> "SUPERVISOR" Then
                    ' Looks up the EmployeeID for the trimmed login; no match gives "" and denies
                    ' at once. A failing query is only logged, and the check goes on with whatever
                    ' gs_UserID already holds.
                    HttpContext.Current.Session("gs_UserID") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Employee WHERE LoginID = '" & gf_CleanString(UID.Trim) & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                    If HttpContext.Current.Session("gs_UserID") = "" Then
                        iResp = 0
                        RtnStatusMsg = "Access Denied: Not a Valid User ID or Password."
                        Return (iResp <> 0)
                    End If
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False)
            End Try

            If UID.ToUpper.Trim <> "SUPERVISOR" Then
                ' Ordinary users' security strings are fetched by EmployeeID, the supervisor's by
                ' the login text itself.
                sSecuritySettings = gf_GetSecuritySettings(0, CStr(HttpContext.Current.Session("gs_UserID")), CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), False, False)
            Else
                sSecuritySettings = gf_GetSecuritySettings(0, UID, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), False, False)
            End If

            If sSecuritySettings.Trim <> "" Then     ' must be a valid global user
                iPosition = sSecuritySettings.IndexOf("|")
                If iPosition <> -1 Then
                    ' The password is the text before the first "|": for "secret|1|0|1" it is
                    ' "secret". A string with no "|" denies.
                    sUsePWD = sSecuritySettings.Substring(0, iPosition)
                    ' When GENERAL_MPCS is "0", its default, the comparison ignores case, so
                    ' "SECRET" matches "secret"; any other value requires an exact match. Neither
                    ' side is trimmed before comparing.
                    If gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "GENERAL_MPCS", "0", False, "") = "0" Then
                        If PWD.ToUpper = sUsePWD.ToUpper Then
                            ' True stored in a Short becomes -1, which the final test reads as a
                            ' pass.
                            iResp = True
                        Else
                            iResp = 0
                        End If
                    Else
                        If PWD = sUsePWD Then
                            iResp = True           ' True
                        Else
                            iResp = 0
                        End If
                    End If

                Else
                    iResp = 0
                End If
            Else
                iResp = 0
            End If
            '**************************************************************************

            If iResp = 0 Then
                RtnStatusMsg = "Access Denied: Not a Valid User ID or Password."
            Else
                ' The supervisor keeps "SUPERVISOR" as gs_UserID. Other logins are replaced below
                ' by their EmployeeID, looked up again.
                HttpContext.Current.Session("gs_UserID") = UID.ToUpper.Trim
                Try
                    If UID.ToUpper.Trim <> "SUPERVISOR" Then
                        HttpContext.Current.Session("gs_UserID") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Employee WHERE LoginID = '" & gf_CleanString(UID.Trim) & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                        ' If this second lookup finds no employee, the function returns False and
                        ' leaves RtnStatusMsg as it was.
                        If HttpContext.Current.Session("gs_UserID") = "" Then
                            iResp = 0
                        End If
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex, False)
                End Try
                HttpContext.Current.Session("gs_UserPassword") = PWD.Trim
            End If
            Return (iResp <> 0)
        Catch ex As Exception
            ' Any other failure denies without setting RtnStatusMsg.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Loads the user's module-0 security string and copies its flags into MainSecurity_* session
    ''' keys, such as MainSecurity_Message, which gp_MessageAlert checks. After splitting on "|",
    ''' flag n is Temp(n); Temp(0), the text before the first "|", is not read.
    ''' </summary>
    Public Sub gp_GetMainSecurity(ByVal UID As String)
        ' ********************************************************************************************
        '   Description: determines that actual setting permitted within a module
        '
        '   Created:    2/4/00
        ' ********************************************************************************************
        On Error Resume Next
        ' Under On Error Resume Next, an error skips just the failing line, so that session key
        ' keeps any earlier value. Errors come from an index past the end of Temp or from text
        ' that CBool cannot convert.
        Dim sSecuritySettings As String = ""
        Dim Temp() As String

        sSecuritySettings = gf_GetSecuritySettings(0, UID, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), True, False)
        ' Empty slots read as "1", so a missing flag allows access. Three passes are needed to
        ' fill runs of adjacent empty slots.
        sSecuritySettings = sSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' An empty string sets no keys at all, and every MainSecurity_* value stays as it was.
        If sSecuritySettings <> "" Then
            Temp = Split(sSecuritySettings, "|")
            ' CBool turns "1" into True and "0" into False.
            HttpContext.Current.Session("MainSecurity_AC") = CBool(Temp(1))
            HttpContext.Current.Session("MainSecurity_BillingSchedule") = CBool(Temp(2))
            ' Some keys share a slot and so always hold the same value: BR and MI both read slot
            ' 4, and PurchaseOrder and ReceiveItems both read slot 44. Slot 3 and several others
            ' are not read here.
            HttpContext.Current.Session("MainSecurity_BR") = CBool(Temp(4))
            HttpContext.Current.Session("MainSecurity_MI") = CBool(Temp(4))
            HttpContext.Current.Session("MainSecurity_BUDGET") = CBool(Temp(5))
            HttpContext.Current.Session("MainSecurity_CLIENT") = CBool(Temp(6))
            HttpContext.Current.Session("MainSecurity_COMPANY") = CBool(Temp(7))

            HttpContext.Current.Session("MainSecurity_TC") = CBool(Temp(8))
            ' These four Only flags do not come from Temp. They come from bits 31 and 32 of the
            ' TimeEntry and ExpenseLog module strings, through gf_GetSingleSecuritySetting. They
            ' are True whenever gb_SecurityOn is not True.
            HttpContext.Current.Session("Module_AllowToUse_SV_Only") = gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 31)
            HttpContext.Current.Session("Module_AllowToUse_STC_Only") = gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 32)

            HttpContext.Current.Session("MainSecurity_EMPLOYEE") = CBool(Temp(9))
            HttpContext.Current.Session("MainSecurity_EL") = CBool(Temp(10))
            HttpContext.Current.Session("Module_AllowToUse_EL_Only") = gf_GetSingleSecuritySetting(SecurityModuleID.ExpenseLog, 31)
            HttpContext.Current.Session("Module_AllowToUse_SEL_Only") = gf_GetSingleSecuritySetting(SecurityModuleID.ExpenseLog, 32)

            HttpContext.Current.Session("MainSecurity_SFS") = CBool(Temp(11))
            HttpContext.Current.Session("MainSecurity_EFS") = CBool(Temp(12))
            HttpContext.Current.Session("MainSecurity_IR") = CBool(Temp(13))
            HttpContext.Current.Session("MainSecurity_PAYMENT") = CBool(Temp(14))
            HttpContext.Current.Session("MainSecurity_USER_SETTINGS") = CBool(Temp(15))
            HttpContext.Current.Session("MainSecurity_PROJECT") = CBool(Temp(16))
            HttpContext.Current.Session("MainSecurity_REPORTS") = CBool(Temp(17))
            HttpContext.Current.Session("MainSecurity_MOREREPORTS") = CBool(Temp(19))
            HttpContext.Current.Session("MainSecurity_SYS_SETTINGS") = CBool(Temp(20))
            HttpContext.Current.Session("MainSecurity_EC") = CBool(Temp(21))
            HttpContext.Current.Session("MainSecurity_UTILITIES") = CBool(Temp(22))
            HttpContext.Current.Session("MainSecurity_TIMER") = CBool(Temp(23))
            HttpContext.Current.Session("MainSecurity_Reminder") = CBool(Temp(26))

            HttpContext.Current.Session("MainSecurity_Find") = CBool(Temp(27))       '07/30/2009 Added
            HttpContext.Current.Session("MainSecurity_SECURITY") = CBool(Temp(28))   '07/30/2009 Added

            HttpContext.Current.Session("MainSecurity_Vendor") = CBool(Temp(29))   '08/05/2009 Added
            HttpContext.Current.Session("MainSecurity_CL") = CBool(Temp(30))       '10/07/2009 Added Cash Ledger
            HttpContext.Current.Session("MainSecurity_PROJECTCONTROL") = CBool(Temp(31))   '12/16/2011 Added Project Control
            HttpContext.Current.Session("MainSecurity_ESTIMATE") = CBool(Temp(33))     ' 03/15/2013 Added Estimate
            HttpContext.Current.Session("MainSecurity_LOGVIEWER") = CBool(Temp(35))    ' 08/04/2013 Added LogViewer
            HttpContext.Current.Session("MainSecurity_CurrencyMultiplier") = CBool(Temp(36))   ' 08/04/2013 Added Currency Multiplier
            HttpContext.Current.Session("MainSecurity_Message") = CBool(Temp(37))      ' 09/17/2013 Added New Message system
            HttpContext.Current.Session("MainSecurity_Terms") = CBool(Temp(38))        ' 10/17/2013 Added new terms
            HttpContext.Current.Session("MainSecurity_RetainerHistory") = CBool(Temp(39))      ' 03/6/2014 Added Retainer History
            HttpContext.Current.Session("MainSecurity_AutoComplete") = CBool(Temp(40))         ' 4/14/2014 Add Auto Complete
            HttpContext.Current.Session("MainSecurity_Credit_Memo") = CBool(Temp(41))        '10/22/2013 Add Credit Memo
            HttpContext.Current.Session("MainSecurity_PROJECTJOURNAL") = CBool(Temp(42))       '02/28/2014 Add ProjectJournal
            HttpContext.Current.Session("MainSecurity_PurchaseOrder") = CBool(Temp(44))        '02/28/2014 Purchase Order
            HttpContext.Current.Session("MainSecurity_ReceiveItems") = CBool(Temp(44))
            HttpContext.Current.Session("MainSecurity_CHARTOFACCOUNTS") = CBool(Temp(45))        '07/03/2014 Chart Of Accounts
            HttpContext.Current.Session("MainSecurity_VendorBill") = CBool(Temp(46))           '07/03/2014 Vendor Bill
            HttpContext.Current.Session("MainSecurity_ProjectJournalCategory") = CBool(Temp(48))    '10/20/2014 Project Journal Category
            HttpContext.Current.Session("MainSecurity_PTO") = CBool(Temp(49))      ' 04/15/2015 <%=gs_TimeoffTitle%>
            HttpContext.Current.Session("MainSecurity_Reviewer") = CBool(Temp(50))   'Reviewer
            HttpContext.Current.Session("MainSecurity_FileAttach") = CBool(Temp(51))   'FileAttach
            HttpContext.Current.Session("MainSecurity_Assign") = CBool(Temp(52))   'Assign to todo
            HttpContext.Current.Session("MainSecurity_MemorizedInvoice") = CBool(Temp(53))   'MemorizedInvoice
            HttpContext.Current.Session("MainSecurity_AllocateHoursAndUnits") = CBool(Temp(54))    'AllocateHoursAndUnits
            HttpContext.Current.Session("MainSecurity_ToDoTask") = CBool(Temp(55))       ' MainSecurity_ToDoTask
            HttpContext.Current.Session("MainSecurity_WorkFlow") = CBool(Temp(56))
            ' The highest slots read are 71, 72 and 74. A shorter string leaves these keys
            ' unchanged through On Error Resume Next.
            HttpContext.Current.Session("MainSecurity_ProjectCenter") = CBool(Temp(71))
            HttpContext.Current.Session("MainSecurity_Collection") = CBool(Temp(72))
            HttpContext.Current.Session("MainSecurity_Dashboard") = CBool(Temp(47))    ' 12/6/2016
            HttpContext.Current.Session("MainSecurity_Class") = CBool(Temp(74))    ' 1/1/2017
        End If
    End Sub

End Module
