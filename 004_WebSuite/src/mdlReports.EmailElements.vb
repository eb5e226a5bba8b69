Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Math
Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web
Imports Microsoft.VisualBasic

Partial Public Module mdlReports
    ''' <summary>
    ''' Looks up e-mail templates for the given report type, fills their {TOKEN} placeholders from
    ''' one aggregated database row and from the session, and returns them in a four-slot array.
    ''' Slot 0 is the subject, slot 1 the attachment name and slot 2 the message, and a slot whose
    ''' setting is empty keeps Nothing. pLsSelectionFormula is ByVal, so the parsing below that
    ''' overwrites it does not reach the caller. pReportType and pInvNumber are only read.
    ''' </summary>
    Public Function gf_BuildEmailElements(ByRef pReportType As String, ByRef pInvNumber As String, Optional ByVal pLsSelectionFormula As String = "") As String()
        ' Read before the Try, so an exception here reaches the caller instead of making the
        ' function return Nothing. The value fills {COMPANY_NAME} in every branch.
        Dim lsClientCompany As String = HttpContext.Current.Session("gs_CoName")

        Try
            Dim lsAttachmentName As String = ""
            Dim lsCompanyName As String = ""
            Dim lsLoggedName As String = ""
            Dim lsMailArray() As String
            Dim lsSql As String
            Dim lrstRecords As IDataReader
            Dim lsProjectManagerName As String
            Dim lsProjectManagerID As String
            Dim lsProjectID As String
            Dim lsProjectName As String
            Dim lsClientName As String
            Dim lsclientID As String
            Dim lsInvoiceAmount As String
            Dim lsInvoiceDate As String
            Dim lsClientManagerName As String
            Dim lsClientManagerID As String
            Dim lsEmail As String
            Dim lsClientCompanyName As String
            Dim lsJointInv As String
            Dim lsInvSubject As String
            Dim lsClientNameSql As String
            Dim lsClientManagerSql As String

            'Initialize emai element array
            ReDim lsMailArray(3)

            ' lsAttachmentName is first borrowed to hold the outgoing mail server setting. Its
            ' only use is to set lsCompanyName, which the general template lookups below pass as
            ' their last argument: empty when a server is set, the session user ID when not.
            lsAttachmentName = gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPOUTGOINGMAILSERVER", "", False, "")

            'Check email setting
            If lsAttachmentName <> "" Then
                lsCompanyName = ""
            Else
                lsCompanyName = HttpContext.Current.Session("gs_UserID")
            End If

            'Get Logged User Name

            If HttpContext.Current.Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' Doubling single quotes keeps a user ID that contains an apostrophe inside the
                ' SQL string literal. The test is case-insensitive, so "supervisor" also skips the
                ' query. The name fills {LOGGED_USER_NAME}.
                lsLoggedName = gf_ExecuteQueryScalar("SELECT EmpFName + ' ' + EmpLName FROM Employee WHERE EmployeeID='" & Replace(HttpContext.Current.Session("gs_UserID"), "'", "''") & "';", CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection))
            Else
                lsLoggedName = "SUPERVISOR"
            End If

            'Build sql query

            lrstRecords = Nothing

            'Initialize variables
            lsSql = ""
            ' Every value starts empty, so a token whose data is missing or null is replaced with
            ' empty text rather than left in the template.
            lsClientNameSql = ""
            lsProjectID = ""
            lsProjectName = ""
            lsProjectManagerName = ""
            lsclientID = ""
            lsClientName = ""
            lsClientCompanyName = ""
            lsInvoiceAmount = ""
            lsInvoiceDate = ""
            lsClientManagerID = ""
            lsClientManagerName = ""
            lsProjectManagerID = ""
            lsJointInv = ""
            lsInvSubject = ""
            lsClientManagerSql = ""

            ' Both dialects build the same names. SQL Server uses ISNULL(x, '') and the other
            ' provider uses IIF(ISNULL(x), ...). A null first name drops its trailing space too:
            ' null and Smith gives "Smith", while Ann and null gives "Ann ". The &= on the empty
            ' lsClientManagerSql works as a plain assignment.
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                lsClientNameSql = "ISNULL(MAX(ClientFName) + ' ','') + ISNULL(MAX(ClientLName),'') AS ClientName, ISNULL(MAX(EmpFName) + ' ','')+ ISNULL(MAX(EmpLName),'') AS ProjectManager"
                lsClientManagerSql &= " ISNULL(MAX(CliEmpFName) + ' ','')+ ISNULL(MAX(CliEmpLName),'') AS ClientManager"
            Else
                lsClientNameSql = "IIF(ISNULL(MAX(ClientFName)),'',MAX(ClientFName) + ' ') + IIF(ISNULL(MAX(ClientLName)),'',MAX(ClientLName)) AS ClientName,IIF(ISNULL(MAX(EmpFName)),'',MAX(EmpFName) + ' ') + IIF(ISNULL(MAX(EmpLName)),'',MAX(EmpLName)) AS ProjectManager"
                lsClientManagerSql &= " IIF(ISNULL(MAX(CliEmpFName)),'',MAX(CliEmpFName) + ' ') + IIF(ISNULL(MAX(CliEmpLName)),'',MAX(CliEmpLName)) AS ClientManager"
            End If
            'Buil sql

            lsSql = "SELECT MAX(Project.ProjectID) AS ProjectID ,MAX(Project.ProjectName) AS ProjectName,"

            ' Every column is aggregated and there is no GROUP BY, so the query returns exactly
            ' one row. InvoiceAmount sums TransactionInvBillAmt over every matched transaction,
            ' and MAX picks a single project or client value when several match, as on a joint
            ' invoice. When nothing matches, that row holds only nulls.
            lsSql &= " MAX(Cli.ClientID) AS ClientID," & lsClientNameSql & "," & lsClientManagerSql & ",MAX(Cli.ClientCompany) AS ClientCompany,"
            lsSql &= " SUM(TransactionInvBillAmt) AS InvoiceAmount,MAX(TransactionTable.InvoiceDate) AS InvoiceDate,"
            lsSql &= " MAX(Cli.EmployeeID) AS ClientManagerID, MAX(Project.EmployeeID) AS ProjectManagerID "
            lsSql &= " ,MAX(TransactionJointInv) AS JointInv "
            ' Cli is Client left-joined to Employee, so a client with no manager still matches,
            ' and CliEmpFName and CliEmpLName give the client manager's name. The outer Employee
            ' join supplies the project manager and is an inner join, so a project whose
            ' EmployeeID has no employee row matches nothing.
            lsSql &= " FROM ((Project "
            lsSql &= "INNER JOIN TransactionTable ON TransactionTable.ProjectID=Project.ProjectID) INNER JOIN "
            lsSql &= "(SELECT C.*,E.EmpFName  AS CliEmpFName , E.EmpLName  as CliEmpLName FROM Client C LEFT JOIN Employee E ON C.EmployeeID=E.EmployeeID) Cli"
            lsSql &= " ON Project.ClientID=Cli.ClientID) INNER JOIN Employee ON Project.EmployeeID=Employee.EmployeeID  "


            ' Only a numeric invoice number is put into the SQL, and only rows with no PayID are
            ' counted. A missing or non-numeric number gets WHERE 1=2, which matches nothing, so
            ' every token is later replaced with empty text.
            If pReportType = "INVOICE" Then
                If pInvNumber <> "" AndAlso IsNumeric(pInvNumber) Then
                    lsSql &= " WHERE TransactionInvNum=" & pInvNumber & " AND PayID IS NULL;"
                Else
                    lsSql &= " WHERE 1=2;"
                End If
            ElseIf pReportType = "STATEMENT" Then
                ' The filter value is cut out of the Crystal selection formula. Take
                ' "{TransactionTable.ProjectID} = '1001:01'": the substring from the field name,
                ' split on "=", gives " '1001:01'". Trimming and dropping the first character give
                ' "1001:01'", and cutting at the next quote gives 1001:01. The value must be
                ' quoted and must follow the first "=" after the field. With no closing quote,
                ' Substring gets -1 and throws, and the function returns Nothing. Only the first
                ' field matched in this chain is used.
                If pLsSelectionFormula.Contains("{TransactionTable.ProjectID}") Then
                    pLsSelectionFormula = pLsSelectionFormula.Substring(pLsSelectionFormula.IndexOf("TransactionTable.ProjectID}")).Split("=")(1).Trim
                    pLsSelectionFormula = pLsSelectionFormula.Substring(1)
                    pLsSelectionFormula = pLsSelectionFormula.Substring(0, pLsSelectionFormula.IndexOf("'"))
                    lsSql &= " WHERE Project.ProjectID='" & pLsSelectionFormula & "';"
                ElseIf pLsSelectionFormula.Contains("{Project.ProjectID}") Then
                    pLsSelectionFormula = pLsSelectionFormula.Substring(pLsSelectionFormula.IndexOf("Project.ProjectID}")).Split("=")(1).Trim
                    pLsSelectionFormula = pLsSelectionFormula.Substring(1)
                    pLsSelectionFormula = pLsSelectionFormula.Substring(0, pLsSelectionFormula.IndexOf("'"))
                    lsSql &= " WHERE Project.ProjectID='" & pLsSelectionFormula & "';"
                ElseIf pLsSelectionFormula.Contains("{Client.ClientID}") Then
                    ' Client filters are applied to Project.ClientID, so the row aggregates every
                    ' transaction on that client's projects.
                    pLsSelectionFormula = pLsSelectionFormula.Substring(pLsSelectionFormula.IndexOf("Client.ClientID}")).Split("=")(1).Trim
                    pLsSelectionFormula = pLsSelectionFormula.Substring(1)
                    pLsSelectionFormula = pLsSelectionFormula.Substring(0, pLsSelectionFormula.IndexOf("'"))
                    lsSql &= " WHERE Project.ClientID='" & pLsSelectionFormula & "';"
                ElseIf pLsSelectionFormula.Contains("{TransactionTable.ClientID}") Then
                    pLsSelectionFormula = pLsSelectionFormula.Substring(pLsSelectionFormula.IndexOf("TransactionTable.ClientID}")).Split("=")(1).Trim
                    pLsSelectionFormula = pLsSelectionFormula.Substring(1)
                    pLsSelectionFormula = pLsSelectionFormula.Substring(0, pLsSelectionFormula.IndexOf("'"))
                    lsSql &= " WHERE Project.ClientID='" & pLsSelectionFormula & "';"
                Else
                    ' A formula with none of the four fields matches nothing.
                    lsSql &= " WHERE 1=2;"
                End If
            ElseIf pReportType = "PAYMENT" Then
                ' Expects the text after the first "=" to be a quoted, braced GUID. "{X.PayID} =
                ' '{abc}'" becomes "abc" once the '{ and }' pairs are removed and the text is
                ' trimmed. A formula without "=" makes Split return one element, index 1 throws,
                ' and the function returns Nothing.
                pLsSelectionFormula = pLsSelectionFormula.Split("=")(1).Replace("'{", "").Replace("}'", "").Trim
                If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
                    lsSql &= " WHERE PayID='" & pLsSelectionFormula.Replace("'", "''") & "';"
                Else
                    ' For the non-SQL provider the value is written as a {guid {...}} literal, but
                    ' only after Guid.TryParse accepts it. Otherwise 1=2 matches nothing.
                    Dim lgPayID As Guid
                    If Guid.TryParse(pLsSelectionFormula, lgPayID) Then
                        lsSql &= " WHERE PayID={guid {" & pLsSelectionFormula & "}};"
                    Else
                        lsSql &= " WHERE 1=2;"
                    End If
                End If
            End If
            ' Report types other than the three above append no WHERE, so the query runs over all
            ' joined rows. A database error here goes to gp_ExceptionHandler with False, and the
            ' function carries on with empty values. Finally passes the reader to gp_CloseReader
            ' whether or not reading failed.
            Try
                lrstRecords = gf_ExecuteReader(lsSql, CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection))

                ' The aggregate query yields one row, so this body normally runs once. The
                ' IsDBNull guards leave a null column's variable empty.
                Do While lrstRecords.Read
                    If Not IsDBNull(lrstRecords("ProjectID")) Then
                        lsProjectID = lrstRecords("ProjectID").ToString
                    End If
                    If Not IsDBNull(lrstRecords("ProjectName")) Then
                        lsProjectName = lrstRecords("ProjectName").ToString
                    End If
                    If Not IsDBNull(lrstRecords("ClientID")) Then
                        lsclientID = lrstRecords("ClientID").ToString
                    End If
                    If Not IsDBNull(lrstRecords("InvoiceAmount")) Then
                        lsInvoiceAmount = lrstRecords("InvoiceAmount").ToString
                    End If
                    If Not IsDBNull(lrstRecords("ClientName")) Then
                        lsClientName = lrstRecords("ClientName").ToString
                    End If
                    If Not IsDBNull(lrstRecords("ProjectManager")) Then
                        lsProjectManagerName = lrstRecords("ProjectManager").ToString
                    End If
                    If Not IsDBNull(lrstRecords("InvoiceDate")) Then
                        ' The value goes through its string form back to a Date, and .Date drops
                        ' the time. Assigning a midnight Date to a String under Option Strict Off
                        ' gives the short date in the current culture with no time part.
                        Dim ldte As Date = CDate(lrstRecords("InvoiceDate").ToString)
                        lsInvoiceDate = ldte.Date
                    End If
                    If Not IsDBNull(lrstRecords("ClientCompany")) Then
                        lsClientCompanyName = lrstRecords("ClientCompany").ToString
                    End If
                    If Not IsDBNull(lrstRecords("ClientManagerID")) Then
                        lsClientManagerID = lrstRecords("ClientManagerID").ToString
                    End If
                    If Not IsDBNull(lrstRecords("ClientManager")) Then
                        lsClientManagerName = lrstRecords("ClientManager").ToString
                    End If
                    If Not IsDBNull(lrstRecords("ProjectManagerID")) Then
                        lsProjectManagerID = lrstRecords("ProjectManagerID").ToString
                    End If
                    ' JointInv decides the project tokens and the attachment setting below. "" or
                    ' "0" is a single-project invoice, and "-1" or "1" is a joint one.
                    If Not IsDBNull(lrstRecords("JointInv")) Then
                        lsJointInv = lrstRecords("JointInv").ToString
                    End If
                Loop
            Catch Exp As Exception
                gp_ExceptionHandler(Exp, False)
            Finally
                gp_CloseReader(lrstRecords)
            End Try

            'get the email message
            If pReportType = "INVOICE" Then
                ' With an empty invoice number no template is read, and every slot of the array
                ' stays Nothing.
                If pInvNumber <> "" Then

                    ' The index in this array is also the output slot. Entry 1 is reset on each
                    ' pass below, and entry 2 is used only when no per-user message exists.
                    Dim lsSettingField() As String = {"EMAIL_SUBJECT_INV", "EMAIL_ATTACHMENT_INV", "EMAIL_MESSAGE"}


                    For i As Integer = 0 To lsSettingField.Length - 1

                        If i = 2 Then 'Email message
                            ' A per-user EMAIL_MESSAGE, read with True and the upper-cased user
                            ' ID, comes first. When found it is stored as read, and Continue For
                            ' skips the token replacement, so placeholders in a per-user message
                            ' stay as written.
                            lsInvSubject = CRTF2Text(gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "EMAIL_MESSAGE", "", True, UCase(HttpContext.Current.Session("gs_UserID"))))
                            'Store the value in the Array

                            If lsInvSubject <> "" Then
                                lsMailArray(i) = lsInvSubject
                                Continue For
                            End If
                        End If

                        'Email attachment
                        'If the invoice has no pj invoices, use attachment filename inv
                        If i = 1 AndAlso (lsJointInv = "" OrElse lsJointInv = "0") Then
                            ' An empty or "0" JointInv keeps the invoice attachment setting. A
                            ' joint invoice switches to EMAIL_ATTACHMENT_JINV.
                            lsSettingField(i) = "EMAIL_ATTACHMENT_INV"
                        ElseIf i = 1 Then 'Attachment name
                            lsSettingField(i) = "EMAIL_ATTACHMENT_JINV"
                        End If

                        ' The general template for this slot, read with the lsCompanyName set near
                        ' the top. An empty result leaves the slot as Nothing.
                        lsAttachmentName = gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), lsSettingField(i), "", False, lsCompanyName)

                        If lsAttachmentName <> "" Then

                            If i = 2 Then 'Convert the message field  to text
                                lsAttachmentName = CRTF2Text(lsAttachmentName)
                            End If

                            ' Project tokens are filled only on single-project invoices and
                            ' removed on joint ones. Any other JointInv text leaves them as
                            ' written. Colons in the project ID become spaces, so 1001:01 gives
                            ' 1001 01.
                            If lsAttachmentName.Contains("{PROJECTID") AndAlso (lsJointInv = "" OrElse lsJointInv = "0") Then
                                lsAttachmentName = lsAttachmentName.Replace("{PROJECTID}", lsProjectID.Replace(":", " "))
                            ElseIf lsJointInv = "-1" OrElse lsJointInv = "1" Then
                                lsAttachmentName = lsAttachmentName.Replace("{PROJECTID}", "")
                            End If


                            ' Each Contains test checks only the start of a token, but Replace
                            ' needs the whole upper-case name with both braces. So {clientname},
                            ' or {CLIENTNAME without its closing brace, stays in the text.
                            If lsAttachmentName.Contains("{CLIENTNAME") Then
                                lsAttachmentName = lsAttachmentName.Replace("{CLIENTNAME}", lsClientName)
                            End If
                            If lsAttachmentName.Contains("{PROJECTNAME") AndAlso (lsJointInv = "" OrElse lsJointInv = "0") Then
                                lsAttachmentName = lsAttachmentName.Replace("{PROJECTNAME}", lsProjectName)
                            ElseIf lsJointInv = "-1" OrElse lsJointInv = "1" Then
                                lsAttachmentName = lsAttachmentName.Replace("{PROJECTNAME}", "")
                            End If

                            If lsAttachmentName.Contains("{INVOICE_AMOUNT") Then
                                lsAttachmentName = lsAttachmentName.Replace("{INVOICE_AMOUNT}", lsInvoiceAmount)
                            End If
                            If lsAttachmentName.Contains("{INVOICE_NUMBER") Then
                                lsAttachmentName = lsAttachmentName.Replace("{INVOICE_NUMBER}", pInvNumber)
                            End If
                            If lsAttachmentName.Contains("{INVOICE_DATE") Then
                                lsAttachmentName = lsAttachmentName.Replace("{INVOICE_DATE}", lsInvoiceDate)
                            End If
                            If lsAttachmentName.Contains("{PROJECTMANAGER") Then
                                lsAttachmentName = lsAttachmentName.Replace("{PROJECTMANAGER}", lsProjectManagerName)
                            End If

                            If lsAttachmentName.Contains("{CLIENTID") Then
                                lsAttachmentName = lsAttachmentName.Replace("{CLIENTID}", lsclientID)
                            End If

                            If lsAttachmentName.Contains("{CLIENTCOMPANY") Then
                                lsAttachmentName = lsAttachmentName.Replace("{CLIENTCOMPANY}", lsClientCompanyName)
                            End If
                            ' Because the full token is replaced, {CLIENTMANAGERID} and
                            ' {CLIENTMANAGER} never disturb each other, whichever is tested first.
                            ' The same holds for the project manager pair.
                            If lsAttachmentName.Contains("{CLIENTMANAGERID") Then
                                lsAttachmentName = lsAttachmentName.Replace("{CLIENTMANAGERID}", lsClientManagerID)
                            End If
                            If lsAttachmentName.Contains("{CLIENTMANAGER") Then
                                lsAttachmentName = lsAttachmentName.Replace("{CLIENTMANAGER}", lsClientManagerName)
                            End If
                            If lsAttachmentName.Contains("{PROJECTMANAGERID") Then
                                lsAttachmentName = lsAttachmentName.Replace("{PROJECTMANAGERID}", lsProjectManagerID)
                            End If
                            If lsAttachmentName.Contains("{TODAY_DATE") Then
                                ' Today is converted to its short date string in the current
                                ' culture.
                                lsAttachmentName = lsAttachmentName.Replace("{TODAY_DATE}", Today)
                            End If
                            If lsAttachmentName.Contains("{CURRENT_TIME") Then
                                ' Colons in the short time become spaces, so 2:30 PM gives 2 30
                                ' PM.
                                lsAttachmentName = lsAttachmentName.Replace("{CURRENT_TIME}", Now.ToShortTimeString.Replace(":", " "))
                            End If

                            If lsAttachmentName.Contains("{LOGGED_USER_NAME") Then
                                lsAttachmentName = lsAttachmentName.Replace("{LOGGED_USER_NAME}", lsLoggedName)
                            End If
                            If lsAttachmentName.Contains("{COMPANY_NAME") Then
                                lsAttachmentName = lsAttachmentName.Replace("{COMPANY_NAME}", lsClientCompany)
                            End If
                            ' The subject and attachment name pass through gf_CleanFileName, while
                            ' the message is passed to CRTF2Text instead.
                            If i <> 2 Then
                                lsAttachmentName = gf_CleanFileName(lsAttachmentName)
                                lsMailArray(i) = lsAttachmentName
                            Else
                                lsMailArray(i) = CRTF2Text(lsAttachmentName)
                            End If
                        End If
                    Next
                End If
            ElseIf pReportType = "STATEMENT" OrElse pReportType = "PAYMENT" Then


                ' Statement and payment templates get only the client, date, time, user and
                ' company tokens. Project and invoice tokens are left as written. A payment has an
                ' empty attachment setting name, and only statements check for a per-user message
                ' first.
                Dim lsSettingField(2) As String
                If pReportType <> "STATEMENT" Then
                    lsSettingField(0) = "EMAIL_SUBJECT_PAYMENTRECEIPT"
                    lsSettingField(1) = ""
                    lsSettingField(2) = "EMAIL_MESSAGE_PAYMENTRECEIPT"
                Else
                    lsSettingField(0) = "EMAIL_SUBJECT_STMTS"
                    lsSettingField(1) = "EMAIL_ATTACHMENT_STMTS"
                    lsSettingField(2) = "EMAIL_MESSAGESTATEMENTS"
                End If
                For i As Integer = 0 To lsSettingField.Length - 1
                    If i = 2 AndAlso pReportType = "STATEMENT" Then 'Email message
                        ' As with invoices, a per-user statement message found here is stored
                        ' without token replacement.
                        lsInvSubject = CRTF2Text(gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "EMAIL_MESSAGESTATEMENTS", "", True, UCase(HttpContext.Current.Session("gs_UserID"))))
                        'Store the value in the Array

                        If lsInvSubject <> "" Then
                            lsMailArray(i) = lsInvSubject
                            Continue For
                        End If
                    End If
                    lsAttachmentName = gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), lsSettingField(i), "", False, lsCompanyName)


                    If lsAttachmentName <> "" Then
                        If i = 2 Then
                            lsAttachmentName = CRTF2Text(lsAttachmentName) 'Convert the message field  to text
                        End If

                        If lsAttachmentName.Contains("{CLIENTID") Then
                            lsAttachmentName = lsAttachmentName.Replace("{CLIENTID}", lsclientID)
                        End If

                        If lsAttachmentName.Contains("{CLIENTCOMPANY") Then
                            lsAttachmentName = lsAttachmentName.Replace("{CLIENTCOMPANY}", lsClientCompanyName)
                        End If
                        If lsAttachmentName.Contains("{CLIENTNAME") Then
                            lsAttachmentName = lsAttachmentName.Replace("{CLIENTNAME}", lsClientName)
                        End If

                        If lsAttachmentName.Contains("{CLIENTMANAGERID") Then
                            lsAttachmentName = lsAttachmentName.Replace("{CLIENTMANAGERID}", lsClientManagerID)
                        End If
                        If lsAttachmentName.Contains("{CLIENTMANAGER") Then
                            lsAttachmentName = lsAttachmentName.Replace("{CLIENTMANAGER}", lsClientManagerName)
                        End If
                        If lsAttachmentName.Contains("{TODAY_DATE") Then
                            lsAttachmentName = lsAttachmentName.Replace("{TODAY_DATE}", Today)
                        End If
                        If lsAttachmentName.Contains("{CURRENT_TIME") Then
                            lsAttachmentName = lsAttachmentName.Replace("{CURRENT_TIME}", Now.ToShortTimeString.Replace(":", " "))
                        End If
                        If lsAttachmentName.Contains("{LOGGED_USER_NAME") Then
                            lsAttachmentName = lsAttachmentName.Replace("{LOGGED_USER_NAME}", lsLoggedName)
                        End If
                        If lsAttachmentName.Contains("{COMPANY_NAME") Then
                            lsAttachmentName = lsAttachmentName.Replace("{COMPANY_NAME}", lsClientCompany)
                        End If
                        If i <> 2 Then


                            lsAttachmentName = gf_CleanFileName(lsAttachmentName)
                            lsMailArray(i) = lsAttachmentName
                        Else
                            lsMailArray(i) = CRTF2Text(lsAttachmentName)
                        End If

                    End If

                Next
            ElseIf pReportType = "ALLOCATE" Then

                Dim lsSettingField(2) As String

                ' The sender name comes from a setting whose key is the user ID followed by
                ' SMTP_YOUR_NAME, so user U1 reads U1SMTP_YOUR_NAME. Without it, the bare user ID
                ' is used. These texts use no template and no query data.
                lsEmail = gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), HttpContext.Current.Session("gs_UserID") & "SMTP_YOUR_NAME", "", False, "")

                If lsEmail = "" Then
                    lsEmail = HttpContext.Current.Session("gs_UserID")
                End If


                lsMailArray(0) = lsEmail & " has allocated units to you"


                ' Slot 1 is set empty, so an allocation notice names no attachment.
                lsMailArray(1) = ""
                lsMailArray(2) = lsEmail & " has allocated units to you - WebSuite Notification"

            Else

                ' Any other report type, including REPORT, lands here. Slot 2's general key is
                ' prefixed by the upper-cased user ID, for example U1_EMAIL_MESSAGEREPORTS. Only
                ' REPORT first tries EMAIL_MESSAGEREPORTS through the per-user lookup.
                Dim lsSettingField() = {"EMAIL_SUBJECT_REPORTS", "EMAIL_ATTACHMENT_REPORTS", UCase(HttpContext.Current.Session("gs_UserID")) & "_EMAIL_MESSAGEREPORTS"}

                For i As Integer = 0 To lsSettingField.Length - 1

                    If i = 2 AndAlso pReportType = "REPORT" Then 'get the email message
                        lsInvSubject = CRTF2Text(gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "EMAIL_MESSAGEREPORTS", "", True, UCase(HttpContext.Current.Session("gs_UserID"))))
                        'Store the value in the Array

                        If lsInvSubject <> "" Then
                            lsMailArray(i) = lsInvSubject
                            Continue For
                        End If
                    End If


                    lsAttachmentName = gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), lsSettingField(i), "", False, lsCompanyName)


                    'Replace parameters

                    If lsAttachmentName <> "" Then
                        ' Replace runs here without a Contains test, and both {COMPANY NAME} and
                        ' {COMPANY_NAME} are accepted. Query values are not used in these
                        ' templates.
                        lsAttachmentName = lsAttachmentName.Replace("{TODAY_DATE}", Today)
                        lsAttachmentName = lsAttachmentName.Replace("{CURRENT_TIME}", Now.ToShortTimeString.Replace(":", " "))
                        lsAttachmentName = lsAttachmentName.Replace("{LOGGED_USER_NAME}", lsLoggedName)
                        lsAttachmentName = lsAttachmentName.Replace("{COMPANY NAME}", lsClientCompany).Replace("{COMPANY_NAME}", lsClientCompany)

                        If i <> 2 Then
                            lsAttachmentName = gf_CleanFileName(lsAttachmentName)
                            lsMailArray(i) = lsAttachmentName
                        Else
                            lsMailArray(i) = CRTF2Text(lsAttachmentName)
                        End If
                    End If

                Next

            End If

            Return lsMailArray
        Catch Exp As Exception
            gp_ExceptionHandler(Exp, False)
            ' Callers get Nothing, not a partly filled array, when anything outside the reader
            ' block fails, such as a selection formula that cannot be parsed.
            Return Nothing
        Finally
        End Try

    End Function

End Module
