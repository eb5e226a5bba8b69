' Sends workflow notifications from the current user to a list of employees. It covers submit,
' approve and reject events for time, expenses, invoices, vendor bills, purchase orders, personal
' time off, budgets and estimates, plus task assignments and project due-date reminders. The one
' function first works out the sender's id, the sender's e-mail address and the sender's preferred
' channel, then builds a single subject and body from the notification type. It then walks the
' recipient list, drops each recipient whose notification setting for that type is empty or "0",
' and looks up that recipient's address. Delivery is by e-mail through gf_SendEmail, by message
' through gf_SendMessage, or both. Session values supply the user id, the global connection, the
' product name and the project label, so it must run inside a request that has a session.
Imports System.Data.OleDb


Imports System.Net.Mail
Imports MeldaZa.fnCrypt
Imports System.Web.UI
Imports Microsoft.Exchange.WebServices.Data
Imports System.Data.SqlTypes

Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.DataVisualization.Charting
Imports MeldaZa.UserMasterTableAdapters
Imports MeldaZa.DataTypes
Imports MeldaZa
Imports MeldaZa.dsUserActivityTableAdapters

Partial Public Module mdlGProc

    ''' <summary>
    ''' Returns False only when e-mail is the sender's sole channel and no outgoing address is
    ''' configured, after an alert has been registered on pPage; every other path returns True
    ''' whatever the individual sends did. Recipient settings, recipient addresses and the due-date
    ''' query go through conn, while the sender's address and channel come from the session
    ''' connection. pPurpose only changes the task-assignment body, and a non-Nothing ptxtMemo has
    ''' its trimmed text appended below a divider line.
    ''' </summary>
    Public Function gf_SendNotification(ByVal pPage As System.Web.UI.Page, ByVal pSubmitToList() As String, ByVal pFromID As String, ByVal pType As String, ByVal conn As OleDbConnection, Optional ByVal pPurpose As String = "Submit", Optional ByRef ptxtMemo As TextBox = Nothing) As Boolean
        Dim mstrSQLTimeSubmit, mstrTo, mstrSubject, mstrBody As String, mintCount As Integer = 0
        Dim mstrFrom As String = ""
        Dim mstrEmailTo As String = ""
        Dim mstrEmailSubject As String = ""
        Dim mstrEmailBody As String = ""
        Dim mstrFromID As String = ""
        Dim mstrEmailFrom As String = ""
        Dim mstrDefaultEmail As String = ""

        Dim mstrFromEmail As String = ""
        Dim mstrToEmail As String = ""

        mstrFromID = HttpContext.Current.Session("gs_UserID")

        Dim blnCheckSendMailCapability As Boolean = False
        mstrFromID = HttpContext.Current.Session("gs_UserID")

        ' The session user id takes precedence over pFromID, which is used only when the session
        ' holds an empty id; subjects and bodies below show this resolved id.
        If mstrFromID = "" Then
            mstrFromID = pFromID
        End If

        ' The sender's address is looked up for the session user itself, not for pFromID, and
        ' single quotes in the id are doubled so the value stays inside the SQL string literal.
        mstrSQLTimeSubmit = "SELECT EmpEmail FROM Employee WHERE EmployeeID ='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "';"
        ' mstrEmailFrom is reused: here it briefly holds the sender's employee address, and it is
        ' overwritten with the SMTP_EMAIL_FROM setting a few lines below.
        mstrEmailFrom = gf_ExecuteQueryScalar(mstrSQLTimeSubmit, HttpContext.Current.Session("cnGlobal"))

        If mstrEmailFrom <> "" Then
            mstrDefaultEmail = mstrEmailFrom
        End If

        ' The sender's own address becomes the From address; mstrToEmail is overwritten for every
        ' recipient inside the loop before it is ever read.
        If mstrDefaultEmail <> "" Then
            mstrFromEmail = mstrDefaultEmail
            mstrToEmail = mstrDefaultEmail
        End If


        ' Holds the recipient's opt-in setting for the current notification type while the loop
        ' runs.
        Dim mstrLocation As String = ""
        ' Despite its prefix this is a local, and after the mapping below it is always "Email",
        ' "Message" or "Both".
        Dim pMessageType As String = String.Empty
        'To get how user would like to receive notification of submit time and approve/reject time. Email,Message or Both
        mstrEmailFrom = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "SMTP_EMAIL_FROM")
        ' The key is the upper-cased sender id plus a suffix, e.g. user "abc" reads
        ' "ABC_SEND_BQMESSAGES_FOR_NOTIFICATIONS". 1 means e-mail, 2 means message, and 3, the
        ' default "0" or any other value mean both.
        pMessageType = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), (mstrFromID & "").ToUpper & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "0")

        If pMessageType = "1" Then
            pMessageType = "Email"
        ElseIf pMessageType = "2" Then
            pMessageType = "Message"
        ElseIf pMessageType = "3" Then
            pMessageType = "Both"
        Else
            pMessageType = "Both"
        End If

        ' With e-mail as the only channel nothing could be sent without an outgoing address, so
        ' the page shows a modal alert and the function stops before any recipient is touched.
        ' With Message or Both a blank address does not stop the run: messages still go out, and
        ' e-mail is still attempted with the sender's own address when one was found.
        If pMessageType.ToUpper = "EMAIL" Then
            If mstrEmailFrom.Trim = "" Then
                ' Client script blocks are keyed by type and key, so repeated calls on the same
                ' page register this alert only once.
                pPage.ClientScript.RegisterClientScriptBlock(GetType(SubmitForm), "Warning!", "<script language=Javascript> BRINOMEXShowModalAlert('Email','Please specify an Outgoing Email Address in Mail Settings.'); </script>")
                Return False
            End If
        Else
            If mstrEmailFrom.Trim = "" Then
                blnCheckSendMailCapability = True
            End If
        End If

        ' Upper-casing pType makes matching case-insensitive, so "Approve Time" and "APPROVE TIME"
        ' take the same case. A type that matches no case leaves subject and body empty, and the
        ' recipient loop below still runs for it. Most bodies end with " - ", the session product
        ' name and " Notification".
        Select Case pType.ToUpper
            Case "SUBMIT TIME"
                mstrEmailSubject = mstrFromID & " has submitted time."
                mstrEmailBody = mstrFromID & " has submitted time for your approval" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "SUBMIT EXPENSE"
                mstrEmailSubject = mstrFromID & " has submitted expense."
                mstrEmailBody = mstrFromID & " has submitted expense for your approval" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "REJECT TIME"
                mstrEmailSubject = mstrFromID & " has rejected your time."
                mstrEmailBody = mstrFromID & " has rejected your time" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "APPROVE TIME"
                mstrEmailSubject = mstrFromID & " has approved your time."
                mstrEmailBody = mstrFromID & " has approved your time" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "REJECT EXPENSE"
                mstrEmailSubject = mstrFromID & " has rejected your expense."
                mstrEmailBody = mstrFromID & " has rejected your expense" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "APPROVE EXPENSE"
                mstrEmailSubject = mstrFromID & " has approved your expense."
                mstrEmailBody = mstrFromID & " has approved your expense" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "SUBMIT INVOICE"
                mstrEmailSubject = mstrFromID & " has submitted invoice(s)"
                mstrEmailBody = mstrFromID & " has submitted invoice(s) for your approval" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "APPROVE INVOICE"
                mstrEmailSubject = mstrFromID & " has approved your invoice(s)."
                mstrEmailBody = mstrFromID & " has approved your invoice(s)" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "REJECT INVOICE"
                mstrEmailSubject = mstrFromID & " has rejected your invoice(s)."
                mstrEmailBody = mstrFromID & " has rejected your invoice(s)" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "SUBMIT VB"
                mstrEmailSubject = mstrFromID & " has submitted vendor bill(s)"
                mstrEmailBody = mstrFromID & " has submitted vendor bill(s) for your approval - Web Suite Notification"

            Case "REJECT VB"
                mstrEmailSubject = mstrFromID & " has rejected your vendor bill(s)."
                mstrEmailBody = mstrFromID & " has rejected your vendor bill(s)" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "SUBMIT PO"
                mstrEmailSubject = mstrFromID & " has submitted purchase order(s)"
                mstrEmailBody = mstrFromID & " has submitted purchase order(s) for your approval" & " -" & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "SUBMIT PTO"
                mstrEmailSubject = mstrFromID & " has requested Personal Time Off"
                mstrEmailBody = mstrFromID & " has requested Personal Time Off for your approval" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "APPROVE PTO"
                mstrEmailSubject = mstrFromID & " has approved your Personal Time Off request"
                mstrEmailBody = mstrFromID & " has approved your Personal Time Off request" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "REJECT PTO"
                mstrEmailSubject = mstrFromID & " has rejected your Personal Time Off request"
                mstrEmailBody = mstrFromID & " has rejected your Personal Time Off request" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            ' pPurpose is placed in the body, so with the default "Submit" a user "abc" produces
            ' "abc has assigned Submit task to you - ...".
            Case "TODO ASSIGNED"
                mstrEmailSubject = mstrFromID & " has assigned a new task to you"
                mstrEmailBody = mstrFromID & " has assigned " & pPurpose & " task to you" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            ' The subject uses the session's project label rather than the sender id, and the body
            ' stays empty here because it is built inside the recipient loop from a project query.
            Case "PROJECT DUE DATE"
                mstrEmailSubject = HttpContext.Current.Session("gs_Project_CusLabels_0") & " Due Date" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"
                mstrEmailBody = ""

            Case "SUBMIT BUDGET"
                mstrEmailSubject = mstrFromID & " has submitted budget."
                mstrEmailBody = mstrFromID & " has submitted budget for your approval" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "REJECT BUDGET"
                mstrEmailSubject = mstrFromID & " has rejected your budget."
                mstrEmailBody = mstrFromID & " has rejected your budget" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "APPROVE BUDGET"
                mstrEmailSubject = mstrFromID & " has approved your budget."
                mstrEmailBody = mstrFromID & " has approved your budget" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "SUBMIT ESTIMATE"
                mstrEmailSubject = mstrFromID & " has submitted estimate."
                mstrEmailBody = mstrFromID & " has submitted estimate for your approval" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "REJECT ESTIMATE"
                mstrEmailSubject = mstrFromID & " has rejected your estimate."
                mstrEmailBody = mstrFromID & " has rejected your estimate" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"

            Case "APPROVE ESTIMATE"
                mstrEmailSubject = mstrFromID & " has approved your estimate."
                mstrEmailBody = mstrFromID & " has approved your estimate" & " - " & HttpContext.Current.Session("gs_MyProductName") & " Notification"


        End Select

        mstrEmailTo = ""
        mstrTo = ""

        ' pSubmitToList must be an array, because reading Length on Nothing throws; an empty array
        ' sends nothing and the function still returns True.
        If pSubmitToList.Length > 0 Then
            For mintCount = 0 To pSubmitToList.Length - 1
                ' Blank entries are passed over without any setting or address lookup.
                If pSubmitToList(mintCount) <> "" Then
                    ' Each case reads the recipient's opt-in setting, mostly keyed as the
                    ' recipient id followed by a suffix; for example, recipient "abc" with SUBMIT
                    ' PO reads "abc_NOTIFY_PO_VIA_EMAIL". An empty or "0" value jumps to CheckNext
                    ' and skips both e-mail and message for that recipient. REJECT VB and
                    ' unrecognised types have no case here, so they reach every non-empty
                    ' recipient without a check.
                    Select Case pType.ToUpper
                        Case "APPROVE TIME", "APPROVE EXPENSE"
                            mstrLocation = gf_GetSettings(conn, pSubmitToList(mintCount) & "_NOTIFY_TNEAPPREJ_VIA_EMAIL")
                            If mstrLocation = "" Or mstrLocation = "0" Then
                                GoTo CheckNext
                            End If
                        Case "REJECT TIME", "REJECT EXPENSE"
                            mstrLocation = gf_GetSettings(conn, pSubmitToList(mintCount) & "_NOTIFY_TNEREJ_VIA_EMAIL")
                            If mstrLocation = "" Or mstrLocation = "0" Then
                                GoTo CheckNext
                            End If
                        Case "SUBMIT TIME", "SUBMIT EXPENSE"
                            mstrLocation = gf_GetSettings(conn, pSubmitToList(mintCount) & "_NOTIFY_VIA_EMAIL")
                            If mstrLocation = "" Or mstrLocation = "0" Then
                                GoTo CheckNext
                            End If
                        Case "SUBMIT INVOICE"
                            ' The "-1" default lets a recipient with no stored setting pass the
                            ' check, so invoice submissions reach recipients unless they have
                            ' explicitly stored "0" or an empty value.
                            mstrLocation = gf_GetSettings(conn, pSubmitToList(mintCount) & "_NOTIFY_INV_VIA_EMAIL", "-1")
                            If mstrLocation = "" Or mstrLocation = "0" Then
                                GoTo CheckNext
                            End If
                        Case "APPROVE INVOICE", "REJECT INVOICE"
                            ' Here the key is fixed and the recipient id is passed as a separate
                            ' argument with a "0" default, so a recipient without the setting is
                            ' skipped.
                            mstrLocation = gf_GetSettings(conn, "NOTIFY_INVOICE_APPROVED_REJECTED", "0", True, pSubmitToList(mintCount))
                            If mstrLocation = "" Or mstrLocation = "0" Then
                                GoTo CheckNext
                            End If
                        Case "SUBMIT PO"
                            mstrLocation = gf_GetSettings(conn, pSubmitToList(mintCount) & "_NOTIFY_PO_VIA_EMAIL")
                            If mstrLocation = "" Or mstrLocation = "0" Then
                                GoTo CheckNext
                            End If
                        Case "SUBMIT VB"
                            mstrLocation = gf_GetSettings(conn, pSubmitToList(mintCount) & "_NOTIFY_VB_VIA_EMAIL")
                            If mstrLocation = "" Or mstrLocation = "0" Then
                                GoTo CheckNext
                            End If
                        Case "SUBMIT PTO"
                            mstrLocation = gf_GetSettings(conn, pSubmitToList(mintCount) & "_NOTIFY_PTO_VIA_EMAIL")
                            If mstrLocation = "" Or mstrLocation = "0" Then
                                GoTo CheckNext
                            End If
                        Case "APPROVE PTO", "REJECT PTO"
                            mstrLocation = gf_GetSettings(conn, pSubmitToList(mintCount) & "_NOTIFY_PTOAPPREJ_VIA_EMAIL")
                            If mstrLocation = "" Or mstrLocation = "0" Then
                                GoTo CheckNext
                            End If
                        Case "TODO ASSIGNED"
                            mstrLocation = gf_GetSettings(conn, pSubmitToList(mintCount) & "_NOTIFY_TODO_VIA_EMAIL", , True)
                            If mstrLocation = "" Or mstrLocation = "0" Then
                                GoTo CheckNext
                            End If
                        Case "REJECT BUDGET", "APPROVE BUDGET"
                            mstrLocation = gf_GetSettings(conn, pSubmitToList(mintCount) & "_NOTIFY_BUDGET_APPREJ")
                            If mstrLocation = "" Or mstrLocation = "0" Then
                                GoTo CheckNext
                            End If
                        Case "REJECT ESTIMATE", "APPROVE ESTIMATE"
                            mstrLocation = gf_GetSettings(conn, pSubmitToList(mintCount) & "_NOTIFY_ESTIMATE_APPREJ")
                            If mstrLocation = "" Or mstrLocation = "0" Then
                                GoTo CheckNext
                            End If
                        Case "SUBMIT BUDGET"
                            mstrLocation = gf_GetSettings(conn, pSubmitToList(mintCount) & "_NOTIFY_BUDGET_VIA_EMAIL")
                            If mstrLocation = "" Or mstrLocation = "0" Then
                                GoTo CheckNext
                            End If
                        Case "SUBMIT ESTIMATE"
                            mstrLocation = gf_GetSettings(conn, pSubmitToList(mintCount) & "_NOTIFY_ESTIMATE_VIA_EMAIL")
                            If mstrLocation = "" Or mstrLocation = "0" Then
                                GoTo CheckNext
                            End If
                        Case "PROJECT DUE DATE"
                            ' The due-date setting and the day count are read for the session
                            ' user, not the recipient, so every recipient faces the same check and
                            ' receives the same project list.
                            mstrLocation = gf_GetSettings(conn, "NOTIFY_PROJECT_DUE_DATE", "0", True, HttpContext.Current.Session("gs_UserID") & "".ToUpper())
                            If mstrLocation = "" Or mstrLocation = "0" Then
                                GoTo CheckNext
                            End If

                            ' The day count defaults to "7" and is converted implicitly to a
                            ' number by AddDays. With "7" the cutoff is seven days from now,
                            ' formatted as a short date for the query, and a non-numeric setting
                            ' makes that conversion throw.
                            Dim pDays As String = gf_GetSettings(conn, "NOTIFY_PROJECT_DUE_DATE_DAYS", "7", True, HttpContext.Current.Session("gs_UserID") & "".ToUpper())
                            Dim mDate As String = Format(Now.AddDays(pDays), "Short Date")
                            mstrSQLTimeSubmit = "SELECT ProjectID, DueDate "
                            mstrSQLTimeSubmit &= " FROM Project "

                            ' Except for the SUPERVISOR user, when security is on and security
                            ' setting 14 of the Project module is off, only projects linked to the
                            ' user in EmployeeControl with ControlType 1 are joined in.
                            If (HttpContext.Current.Session("gs_UserID") & "").ToUpper() <> "SUPERVISOR" AndAlso (HttpContext.Current.Session("gb_SecurityOn") = True And gf_GetSingleSecuritySetting(SecurityModuleID.Project, 14) = False) Then
                                mstrSQLTimeSubmit &= " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeID = '" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "') EC "
                                mstrSQLTimeSubmit &= " ON Project.ProjectID = EC.ControlID "
                            End If
                            ' Date literal syntax depends on the provider: SQL Server gets a
                            ' quoted ISO string, and any other provider gets an Access-style #...#
                            ' literal in US order. The filter has no lower bound, so overdue
                            ' projects are listed too, and canceled, inactive and completed
                            ' projects are left out.
                            Select Case HttpContext.Current.Session("gs_DataProvider").ToUpper()
                                Case "SQL"
                                    mstrSQLTimeSubmit &= " WHERE (DueDate<='" & gf_ConvertDateToISOFormat(mDate) & "' AND ProjectStatus <> 'Canceled' AND ProjectStatus <> 'Inactive' AND ProjectStatus <> 'Completed')"
                                Case Else
                                    mstrSQLTimeSubmit &= " WHERE (DueDate<=#" & MakeUSDATE(mDate, False) & "# AND ProjectStatus <> 'Canceled' AND ProjectStatus <> 'Inactive' AND ProjectStatus <> 'Completed')"
                            End Select

                            ' On top of any security join, only projects whose EmployeeID is the
                            ' session user are listed.
                            mstrSQLTimeSubmit &= " AND Project.EmployeeID = '" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "'"
                            mstrSQLTimeSubmit &= " ;"

                            Dim pData As DataTable = gf_GetDataTable2(conn, mstrSQLTimeSubmit, True)

                            mstrSQLTimeSubmit = ""
                            ' mstrSQLTimeSubmit is reused as a text buffer, and each row adds its
                            ' project id, " | ", the due date without its time part, and a
                            ' newline. With no rows the buffer stays empty, and the body still
                            ' goes out with just its introductory sentence.
                            If pData.Rows.Count > 0 Then
                                For i As Integer = 0 To pData.Rows.Count - 1
                                    mstrSQLTimeSubmit = mstrSQLTimeSubmit + pData.Rows(i).Item(0) + " | " + CDate(pData.Rows(i).Item(1)).Date + vbNewLine
                                Next
                            End If

                            ' The body is rebuilt for each recipient from the same query, so all
                            ' recipients get identical text; the day count is echoed, as in "due
                            ' date falls within 7 day(s).", and the label/Due Date header line is
                            ' appended after the listed rows.
                            mstrEmailBody = "For following " & HttpContext.Current.Session("gs_Project_CusLabels_0") & "(s) due date falls within " & pDays & " day(s)." & vbNewLine & vbNewLine & mstrSQLTimeSubmit
                            mstrEmailBody += HttpContext.Current.Session("gs_Project_CusLabels_0") & " | " & "Due Date" & vbNewLine
                    End Select

                    ' The recipient's address is read through conn rather than the session
                    ' connection used for the sender, with quotes doubled as above.
                    mstrSQLTimeSubmit = "SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & Replace(pSubmitToList(mintCount), "'", "''") & "';"
                    mstrToEmail = gf_ExecuteQueryScalar(mstrSQLTimeSubmit, conn)

                    Dim mstrResult As String = ""

                    ' E-mail needs both a found address and a channel of Both or Email, so a
                    ' recipient without an address can still receive the message below. The e-mail
                    ' variant separates the memo with <br/> tags as well as a newline.
                    If mstrToEmail <> "" AndAlso (pMessageType.ToUpper = "BOTH" Or pMessageType.ToUpper = "EMAIL") Then
                        mstrBody = mstrEmailBody
                        If ptxtMemo IsNot Nothing Then
                            mstrBody &= "<br/><br/>" & vbNewLine & "--------------------------------------<br/><br/>"
                            mstrBody &= ptxtMemo.Text.Trim
                        End If

                        ' The sender's own employee address is preferred, and the SMTP_EMAIL_FROM
                        ' setting is used only when the sender has none; with the Both channel
                        ' that setting may itself be blank.
                        If mstrFromEmail <> "" Then
                            mstrResult = gf_SendEmail(mstrToEmail, "", "", mstrFromEmail, mstrEmailSubject, mstrBody)
                        Else
                            mstrResult = gf_SendEmail(mstrToEmail, "", "", mstrEmailFrom, mstrEmailSubject, mstrBody)
                        End If
                    End If

                    ' Message delivery does not depend on an e-mail address. It is addressed by
                    ' recipient id, sent as the session user rather than the resolved mstrFromID,
                    ' and separates the memo with plain newlines.
                    If pMessageType.ToUpper = "BOTH" Or pMessageType.ToUpper = "MESSAGE" Then
                        mstrBody = mstrEmailBody
                        If ptxtMemo IsNot Nothing Then
                            mstrBody &= vbNewLine & vbNewLine & "--------------------------------------" & vbNewLine & vbNewLine
                            mstrBody &= ptxtMemo.Text.Trim
                        End If
                        gf_SendMessage(mstrBody, pSubmitToList(mintCount), HttpContext.Current.Session("gs_UserID"))
                    End If
                End If
' The label sits just before Next, so each GoTo CheckNext ends only the current recipient's
' iteration and the loop goes on with the next index.
CheckNext:
            Next
        End If

        ' True is returned even when recipients were skipped by their settings or had no address.
        Return True
    End Function

End Module
