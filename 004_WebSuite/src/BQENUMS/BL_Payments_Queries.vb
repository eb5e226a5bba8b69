Imports System.Data.OleDb
Imports System.Web


Namespace BQENUMS
    ''' <summary>
    ''' Base for the payment screens' query builders. Callers set the filter properties first, then
    ''' call one GenerateQuery_ method. That method reads the protected fields, rebuilds the shared
    ''' m_Query builder and returns finished SQL text. Because the builders and m_filter are
    ''' overwritten on every call, each returned string must be used before the next generator runs
    ''' on the same instance.
    ''' </summary>
    Public MustInherit Class BL_Payments_Queries

#Region " Declarations "


        ''' <summary>
        ''' Scratch builder shared by all generators. Each one replaces it with a new StringBuilder,
        ''' so its contents only reflect the most recent call; the returned string is the value to
        ''' keep.
        ''' </summary>
        Protected m_Query As System.Text.StringBuilder

        ''' <summary>
        ''' String filters start as String.Empty so the "&lt;&gt; """ tests in the generators treat
        ''' an unset value as "no filter" and leave the WHERE clause out.
        ''' </summary>
        Protected m_ClientID As String = String.Empty
        Protected m_EmployeeID As String = String.Empty
        Protected m_ProjectID As String = String.Empty
        Protected m_InvoiceNo As String = String.Empty
        Protected m_ReferenceNum As String = String.Empty
        Protected m_ReferenceField As String = String.Empty
        ''' <summary>
        ''' Working WHERE fragment written by the invoice generators before they splice it into
        ''' m_Query. It is rebuilt from scratch at the start of each of those methods, so no earlier
        ''' value leaks into the next query.
        ''' </summary>
        Protected m_filter As String = String.Empty
        Protected m_DataProvider As BQWS_DataBaseType
        Protected m_RetrieveClientProjects As Boolean = False
        ''' <summary>
        ''' True by default, so client and project lists are limited to rows whose status is
        ''' 'Active' or NULL unless a caller turns it off.
        ''' </summary>
        Protected m_ShowActiveOnly As Boolean = True
        ''' <summary>
        ''' False by default, so the previous-payment queries leave out the
        ''' PaymentArchive/TransactionArchive half of the UNION.
        ''' </summary>
        Protected m_ShowVoidPayments As Boolean = False
        Protected m_ViewBy As BQWS_ViewBY
        Protected m_ProjectClientID As String = String.Empty
        Protected m_RetrieveEmployeeProjectsOnly As Boolean = False
        ''' <summary>
        ''' Defaults to True, which leaves out every EmployeeControl restriction. No property
        ''' exposes this field, so only code in a derived class can switch the restriction on by
        ''' setting it to False.
        ''' </summary>
        Protected m_SkipEmployeeControl As Boolean = True

#End Region

#Region " Properties "


        ''' <summary>
        ''' Client Id
        ''' </summary>
        Public Property ClientID() As String
            Set(ByVal Value As String)
                m_ClientID = Value
            End Set
            Get
                Return m_ClientID
            End Get
        End Property

        ''' <summary>
        ''' Project Id
        ''' </summary>
        Public Property ProjectID() As String
            Set(ByVal Value As String)
                m_ProjectID = Value
            End Set
            Get
                Return m_ProjectID
            End Get
        End Property


        ''' <summary>
        ''' Employee Id
        ''' </summary>
        Public Property EmployeeID() As String
            Set(ByVal Value As String)
                m_EmployeeID = Value
            End Set
            Get
                Return m_EmployeeID
            End Get
        End Property

        ''' <summary>
        ''' Invoice Number
        ''' </summary>
        Public Property InvoiceNo() As String
            Set(ByVal Value As String)
                m_InvoiceNo = Value
            End Set
            Get
                Return m_InvoiceNo
            End Get
        End Property


        ''' <summary>
        ''' Reference Number
        ''' </summary>
        Public Property ReferenceNum() As String
            Set(ByVal Value As String)
                m_ReferenceNum = Value
            End Set
            Get
                Return m_ReferenceNum
            End Get
        End Property
        ''' <summary>
        ''' Reference Field
        ''' </summary>
        Public Property ReferenceMethod() As String
            Set(ByVal Value As String)
                ' Stored in m_ReferenceField. Generators splice it unquoted after
                ' "TransactionTable." or "TransactionArchive.", so it must hold a bare column name
                ' present in those tables; an empty value makes them fall back to the ReferenceNum
                ' column.
                m_ReferenceField = Value
            End Set
            Get
                Return m_ReferenceField
            End Get
        End Property

        ''' <summary>
        ''' Database provider type
        ''' </summary>
        Public Property DatabaseType() As BQWS_DataBaseType
            Set(ByVal value As BQWS_DataBaseType)
                m_DataProvider = value
            End Set
            Get
                Return m_DataProvider
            End Get
        End Property

        ''' <summary>
        ''' 30-MAR-17:: TkT #1585: Payment location is listing Projects even though Controls is turned ON: Set flag if Projects have to be client specifc
        ''' </summary>
        Public Property RetrieveClientProjects() As Boolean
            Set(ByVal value As Boolean)
                ' In GenerateQuery_ProjectIds this flag is checked before
                ' RetrieveEmployeeProjectsOnly, so when both are True only the client filter is
                ' applied.
                m_RetrieveClientProjects = value
            End Set
            Get
                Return m_RetrieveClientProjects
            End Get
        End Property

        ''' <summary>
        ''' TkT #1586: Payment location is listing every Project just because the WELLEZA assistant is assigned to AP role: Flag to tell if all projects or just employee projects have to be listed.
        ''' </summary>
        Public Property RetrieveEmployeeProjectsOnly() As Boolean
            Set(ByVal value As Boolean)
                ' Only has an effect in GenerateQuery_ProjectIds when RetrieveClientProjects is
                ' False; it filters on the Project.EmployeeID column rather than on
                ' EmployeeControl.
                m_RetrieveEmployeeProjectsOnly = value
            End Set
            Get
                Return m_RetrieveEmployeeProjectsOnly
            End Get
        End Property

        ''' <summary>
        ''' UNIT TKT-4250: To show both active and inactive Projects
        ''' </summary>
        Public Property ShowActiveOnly() As Boolean
            Set(ByVal value As Boolean)
                ' When False, the status conditions are left out of both the client and the
                ' project ID lists.
                m_ShowActiveOnly = value
            End Set
            Get
                Return m_ShowActiveOnly
            End Get
        End Property

        ''' <summary>
        ''' Ticket #3931 - show voided payments
        ''' </summary>
        Public Property ShowVoidPayments() As Boolean
            Set(ByVal value As Boolean)
                ' When True, the previous-payment generators UNION in archived payments, tagging
                ' them with IsVoid '1' versus '0' for live payments.
                m_ShowVoidPayments = value
            End Set
            Get
                Return m_ShowVoidPayments
            End Get
        End Property

#End Region

#Region " Functions "

#Region " SELECT Queries "

        ''' <summary>
        ''' 20-MAR-17:: TkT #1557 - AP protection when adding payments: Get project client in case project is assigned to another client - ProjectId
        ''' </summary>
        Protected Function GenerateQuery_GetProjectClient() As String

            m_Query = New System.Text.StringBuilder()
            ' The project ID is quoted as a literal through SqlText, so a value such as O'Brien is
            ' sent as 'O''Brien'.
            m_Query.Append("SELECT Project.ClientId FROM Project WHERE Project.ProjectID='")
            m_Query.Append(SqlText(m_ProjectID))
            m_Query.Append("'")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' 18-AUG-11:: get invoices which are not drafts
        ''' </summary>
        Protected Function GenerateQuery_InvoicesByClient() As String

            ' Project takes precedence over client: when both are set, only the project filter is
            ' used. With neither set, "1=2" is always false, so the query returns no rows instead
            ' of every invoice.
            If m_ProjectID.Trim <> "" Then
                'Project
                m_filter = " (Project.ProjectID = '" & SqlText(m_ProjectID.Trim) & "')"
            ElseIf String.Concat(m_ClientID.Trim, "") <> "" Then
                'Client
                m_filter = " (Project.ClientID = '" & SqlText(m_ClientID.Trim) & "')"
            Else
                m_filter = "1=2"
            End If

            ' Every branch above leaves m_filter non-empty, so here the draft condition is
            ' appended with And. A draft flag of NULL counts as not a draft.
            If m_filter <> "" Then
                m_filter += " And (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0)"
            Else
                m_filter = " (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0)"
            End If

            m_Query = New System.Text.StringBuilder

            ' One row per (invoice number, project) pair. Amounts are summed across the
            ' transaction rows of that invoice, InvoiceDate takes the earliest value, and MAX is
            ' only used to pull columns that are constant within the group. Example: two rows for
            ' invoice 1001 with bill amounts 500 and 300, and payments applied of 200 and 0, give
            ' NetBill 800 and Paid 200.
            m_Query.Append("SELECT MAX(TransactionTable.ProjectID) AS ProjectID ,MAX(Project.ProjectName) AS ProjectName, TransactionTable.TransactionInvNum AS ")
            m_Query.Append("InvNum, MAX(TransactionTable.CurrentMultiplier) AS Multiplier,  MIN(TransactionTable.InvoiceDate) AS InvDate, ")
            m_Query.Append("SUM(TransactionTable.TransactionInvBillAmt) AS NetBill, ")
            m_Query.Append("SUM(TransactionTable.TransactionPayAmtApplied) AS Paid, ")
            m_Query.Append("SUM(TransactionTable.RetainageAmount) AS RetainageAmount, ")
            m_Query.Append("MIN(TransactionTable.IsLateFeeInvoice) AS IsLateFeeInvoice, ")
            m_Query.Append("SUM(TransactionTable.InvRetainerAmtApplied) AS cInvRetainerAmtApplied,")
            m_Query.Append("SUM(TransactionTable.TransactionInvDiscount) AS cTransactionInvDiscount ")
            ' The LEFT JOIN keeps invoice rows that have no matching Payment.PayID. The
            ' parenthesised FROM wraps the first join before the second is added.
            m_Query.Append("FROM (TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID) ")
            m_Query.Append("INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID ")
            ' TransactionInvNum '0' marks retainer rows (the retainer-paid queries select exactly
            ' those), so they are excluded from the invoice list here.
            m_Query.Append("WHERE ((TransactionTable.TransactionInvNum<>'0' AND " & m_filter & ")) ")

            ' The subquery clause follows the closed WHERE group, so it is ANDed with it. It keeps
            ' only projects listed as ControlType 1 entries for this employee in EmployeeControl.
            If Not m_SkipEmployeeControl Then
                m_Query.Append("AND Project.ProjectID IN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 and EmployeeID = '" & SqlText(m_EmployeeID) & "') ")
            End If

            ' Grouping also by ProjectID means the same invoice number used on two projects shows
            ' up as two rows.
            m_Query.Append("GROUP BY TransactionTable.TransactionInvNum,TransactionTable.ProjectID ")
            m_Query.Append("ORDER BY TransactionTable.TransactionInvNum")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' 23-Jan-2014::Get Invoices by Reference Number
        ''' </summary>
        Protected Function GenerateQuery_InvoicesByRefereneceNum() As String

            ' Two steps: first find the invoice that carries the reference value, then reuse the
            ' same aggregate invoice query filtered on that invoice number. MAX picks a single
            ' invoice when several rows share the reference.
            Dim sQuery As String

            ' A blank or Nothing reference field falls back to the ReferenceNum column.
            If Not IsNothing(m_ReferenceField) AndAlso m_ReferenceField <> "" Then
                sQuery = "SELECT  MAX(TransactionTable.TransactionInvNum) FROM TransactionTable WHERE (TransactionTable." & m_ReferenceField & " = '" & SqlText(m_ReferenceNum) & "')"
            Else
                sQuery = "SELECT  MAX(TransactionTable.TransactionInvNum) FROM TransactionTable WHERE (TransactionTable.ReferenceNum = '" & SqlText(m_ReferenceNum) & "')"
            End If

            ' The lookup runs immediately on the OleDbConnection kept in session under "cnGlobal",
            ' so this method needs a live HttpContext with that session entry. Convert.ToString
            ' turns Nothing or DBNull into "". When no invoice matches, the filter therefore
            ' becomes TransactionInvNum = '' and normally finds no rows.
            m_filter = " (TransactionTable.TransactionInvNum = '" & SqlText(Convert.ToString(gf_ExecuteQueryScalar(sQuery, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection)))) & "')"


            If m_filter <> "" Then
                m_filter += " And (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0)"
            Else
                m_filter = " (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0)"
            End If


            m_Query = New System.Text.StringBuilder

            m_Query.Append("SELECT MAX(TransactionTable.ProjectID) AS ProjectID,MAX(Project.ProjectName) AS ProjectName, TransactionTable.TransactionInvNum AS ")
            m_Query.Append("InvNum, MAX(TransactionTable.CurrentMultiplier) AS Multiplier,  MIN(TransactionTable.InvoiceDate) AS InvDate, ")
            m_Query.Append("SUM(TransactionTable.TransactionInvBillAmt) AS NetBill, ")
            m_Query.Append("SUM(TransactionTable.TransactionPayAmtApplied) AS Paid, ")
            m_Query.Append("SUM(TransactionTable.RetainageAmount) AS RetainageAmount, ")
            m_Query.Append("MIN(TransactionTable.IsLateFeeInvoice) AS IsLateFeeInvoice, ")
            m_Query.Append("SUM(TransactionTable.InvRetainerAmtApplied) AS cInvRetainerAmtApplied,")
            m_Query.Append("SUM(TransactionTable.TransactionInvDiscount) AS cTransactionInvDiscount ")
            m_Query.Append("FROM (TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID) ")
            m_Query.Append("INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID ")
            ' Unlike the client/project versions, there is no TransactionInvNum<>'0' condition;
            ' the equality filter alone picks the invoice.
            m_Query.Append("WHERE ((" & m_filter & ")) ")

            If Not m_SkipEmployeeControl Then
                m_Query.Append("AND Project.ProjectID IN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 and EmployeeID = '" & SqlText(m_EmployeeID) & "') ")
            End If

            m_Query.Append("GROUP BY TransactionTable.TransactionInvNum,TransactionTable.ProjectID ")
            m_Query.Append("ORDER BY TransactionTable.TransactionInvNum")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' Get Invoices by Project
        ''' </summary>
        Protected Function GenerateQuery_InvoicesByProject() As String

            ' ProjectID is not checked for empty here. A blank value becomes ProjectID = '' and
            ' only matches projects stored with an empty ID, rather than widening to all projects.
            m_filter = " (Project.ProjectID = '" & SqlText(m_ProjectID.Trim) & "')"


            If m_filter <> "" Then
                m_filter += " And (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0)"
            Else
                m_filter = " (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0)"
            End If


            m_Query = New System.Text.StringBuilder

            m_Query.Append("SELECT MAX(TransactionTable.ProjectID) AS ProjectID,MAX(Project.ProjectName) AS ProjectName,TransactionTable.TransactionInvNum AS ")
            m_Query.Append("InvNum, MAX(TransactionTable.CurrentMultiplier) AS Multiplier,  MIN(TransactionTable.InvoiceDate) AS InvDate, ")
            m_Query.Append("SUM(TransactionTable.TransactionInvBillAmt) AS NetBill, ")
            m_Query.Append("SUM(TransactionTable.TransactionPayAmtApplied) AS Paid, ")
            m_Query.Append("SUM(TransactionTable.RetainageAmount) AS RetainageAmount, ")
            m_Query.Append("MIN(TransactionTable.IsLateFeeInvoice) AS IsLateFeeInvoice, ")
            m_Query.Append("SUM(TransactionTable.InvRetainerAmtApplied) AS cInvRetainerAmtApplied,")
            m_Query.Append("SUM(TransactionTable.TransactionInvDiscount) AS cTransactionInvDiscount ")
            m_Query.Append("FROM (TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID) ")
            m_Query.Append("INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID ")
            m_Query.Append("WHERE ((TransactionTable.TransactionInvNum<>'0' AND " & m_filter & ")) ")

            If Not m_SkipEmployeeControl Then
                m_Query.Append("AND Project.ProjectID IN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 and EmployeeID = '" & SqlText(m_EmployeeID) & "') ")
            End If

            m_Query.Append("GROUP BY TransactionTable.TransactionInvNum,TransactionTable.ProjectID ")
            m_Query.Append("ORDER BY TransactionTable.TransactionInvNum")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' Get Invoices by Invoice No
        ''' </summary>
        Protected Function GenerateQuery_InvoicesByInvoiceNo() As String

            ' The invoice number is matched as given (not trimmed). As with the reference version,
            ' the '0' retainer exclusion is not added, so passing "0" would aggregate the retainer
            ' rows.
            m_filter = " (TransactionTable.TransactionInvNum = '" & SqlText(m_InvoiceNo) & "')"


            If m_filter <> "" Then
                m_filter += " And (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0)"
            Else
                m_filter = " (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0)"
            End If


            m_Query = New System.Text.StringBuilder

            m_Query.Append("SELECT MAX(TransactionTable.ProjectID) AS ProjectID,MAX(Project.ProjectName) AS ProjectName, TransactionTable.TransactionInvNum AS ")
            m_Query.Append("InvNum, MAX(TransactionTable.CurrentMultiplier) AS Multiplier,  MIN(TransactionTable.InvoiceDate) AS InvDate, ")
            m_Query.Append("SUM(TransactionTable.TransactionInvBillAmt) AS NetBill, ")
            m_Query.Append("SUM(TransactionTable.TransactionPayAmtApplied) AS Paid, ")
            m_Query.Append("SUM(TransactionTable.RetainageAmount) AS RetainageAmount, ")
            m_Query.Append("MIN(TransactionTable.IsLateFeeInvoice) AS IsLateFeeInvoice, ")
            m_Query.Append("SUM(TransactionTable.InvRetainerAmtApplied) AS cInvRetainerAmtApplied,")
            m_Query.Append("SUM(TransactionTable.TransactionInvDiscount) AS cTransactionInvDiscount ")
            m_Query.Append("FROM (TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID) ")
            m_Query.Append("INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID ")
            m_Query.Append("WHERE ((" & m_filter & ")) ")

            If Not m_SkipEmployeeControl Then
                m_Query.Append("AND Project.ProjectID IN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 and EmployeeID = '" & SqlText(m_EmployeeID) & "') ")
            End If

            m_Query.Append("GROUP BY TransactionTable.TransactionInvNum,TransactionTable.ProjectID ")
            m_Query.Append("ORDER BY TransactionTable.TransactionInvNum")


            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' Previous payments by client and project
        ''' </summary>
        Protected Function GenerateQuery_PreviousPaymentByClientID() As String

            ' Each row is one application of a payment to a transaction, so a payment spread over
            ' several invoices appears once per invoice. The literal IsVoid column lets the grid
            ' tell live rows ('0') from archived ones ('1') after the UNION.
            m_Query = New System.Text.StringBuilder()
            m_Query.Append("SELECT TransactionTable.TransactionInvNum, Payment.ClientID, Payment.PayDate,")
            m_Query.Append(" Payment.PayAmt, Payment.PayMethod, Payment.PayRef, Payment.PayMemo, Payment.PayRetainer,")
            m_Query.Append(" TransactionTable.ProjectID, Payment.PayID, TransactionTable.TransactionPayAmtApplied,'0' AS IsVoid")
            m_Query.Append(" FROM Payment INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID")

            ' With neither client nor project set, no WHERE is added and every payment is listed.
            If m_ClientID <> "" Then
                m_Query.Append(" WHERE Payment.ClientID = '" & SqlText(m_ClientID) & "'")
            End If

            If m_ProjectID <> "" Then

                ' The text check tells whether a WHERE was already written, so the project
                ' condition is joined with AND instead of opening a second WHERE. At this point
                ' the builder only holds the live-payment half.
                Dim sCheckQuery As String = m_Query.ToString
                If sCheckQuery.Contains("WHERE Payment.ClientID") Then
                    m_Query.Append(" AND TransactionTable.ProjectID = '" & SqlText(m_ProjectID) & "'")
                Else
                    m_Query.Append(" WHERE TransactionTable.ProjectID = '" & SqlText(m_ProjectID) & "'")
                End If


            End If

            ' The archive SELECT repeats the column list in the same order and count, which UNION
            ' requires. UNION, rather than UNION ALL, also drops identical rows across the two
            ' halves.
            If m_ShowVoidPayments Then

                m_Query.Append(" UNION SELECT TransactionArchive.TransactionInvNum, PaymentArchive.ClientID, PaymentArchive.PayDate,")
                m_Query.Append(" PaymentArchive.PayAmt, PaymentArchive.PayMethod, PaymentArchive.PayRef, PaymentArchive.PayMemo, PaymentArchive.PayRetainer,")
                m_Query.Append(" TransactionArchive.ProjectID, PaymentArchive.PayID, TransactionArchive.TransactionPayAmtApplied,'1' AS IsVoid")
                m_Query.Append(" FROM PaymentArchive INNER JOIN TransactionArchive ON PaymentArchive.PayID = TransactionArchive.PayID")

                If m_ClientID <> "" Then
                    m_Query.Append(" WHERE PaymentArchive.ClientID = '" & SqlText(m_ClientID) & "'")
                End If

                If m_ProjectID <> "" Then

                    ' By now the builder contains the first half's WHERE as well, so the check
                    ' looks for the archive-specific text "WHERE PaymentArchive.ClientID" to
                    ' decide AND versus WHERE for the second half.
                    Dim sCheckQuery As String = m_Query.ToString
                    If sCheckQuery.Contains("WHERE PaymentArchive.ClientID") Then
                        m_Query.Append(" AND TransactionArchive.ProjectID = '" & SqlText(m_ProjectID) & "'")
                    Else
                        m_Query.Append(" WHERE TransactionArchive.ProjectID = '" & SqlText(m_ProjectID) & "'")
                    End If
                End If


            End If

            ' The ORDER BY applies to the whole UNION result. The unqualified PayDate resolves to
            ' the column name taken from the first SELECT, giving newest payments first.
            m_Query.Append(" ORDER BY PayDate DESC")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' invoice number previous payments
        ''' </summary>
        Protected Function GenerateQuery_PreviousPaymentByInvoiceNo() As String

            m_Query = New System.Text.StringBuilder()
            m_Query.Append("SELECT TransactionTable.TransactionInvNum, Payment.ClientID, Payment.PayDate,")
            m_Query.Append(" Payment.PayAmt, Payment.PayMethod, Payment.PayRef, Payment.PayMemo,")
            m_Query.Append(" Payment.PayRetainer, TransactionTable.ProjectID, Payment.PayID,")
            m_Query.Append(" TransactionTable.TransactionPayAmtApplied,'0' AS IsVoid FROM Payment ")
            m_Query.Append(" INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID")

            ' An empty invoice number adds no WHERE, so all payments are returned; the archive
            ' half behaves the same way.
            If m_InvoiceNo <> "" Then
                m_Query.Append(" WHERE (((TransactionTable.TransactionInvNum)='" & SqlText(m_InvoiceNo) & "'))")
            End If

            If m_ShowVoidPayments Then

                m_Query.Append(" UNION SELECT TransactionArchive.TransactionInvNum, PaymentArchive.ClientID, PaymentArchive.PayDate,")
                m_Query.Append(" PaymentArchive.PayAmt, PaymentArchive.PayMethod, PaymentArchive.PayRef, PaymentArchive.PayMemo, PaymentArchive.PayRetainer,")
                m_Query.Append(" TransactionArchive.ProjectID, PaymentArchive.PayID, TransactionArchive.TransactionPayAmtApplied,'1' AS IsVoid")
                m_Query.Append(" FROM PaymentArchive INNER JOIN TransactionArchive ON PaymentArchive.PayID = TransactionArchive.PayID")

                If m_InvoiceNo <> "" Then
                    m_Query.Append(" WHERE TransactionArchive.TransactionInvNum = '" & SqlText(m_InvoiceNo) & "'")
                End If

            End If

            m_Query.Append(" ORDER BY PayDate DESC")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' reference number previous payments
        ''' </summary>
        Protected Function GenerateQuery_PreviousPaymentByReferenceNum() As String

            m_Query = New System.Text.StringBuilder()
            m_Query.Append("SELECT TransactionTable.TransactionInvNum, Payment.ClientID, Payment.PayDate,")
            m_Query.Append(" Payment.PayAmt, Payment.PayMethod, Payment.PayRef, Payment.PayMemo,")
            m_Query.Append(" Payment.PayRetainer, TransactionTable.ProjectID, Payment.PayID,")
            m_Query.Append(" TransactionTable.TransactionPayAmtApplied,'0' AS IsVoid FROM Payment ")
            m_Query.Append(" INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID")

            ' The reference filter is only added when a reference value is given. The column
            ' follows the ReferenceMethod setting in both halves so live and archived rows are
            ' matched on the same field.
            If m_ReferenceNum <> "" Then

                If m_ReferenceField <> "" Then
                    m_Query.Append(" WHERE (((TransactionTable." & m_ReferenceField & ")='" & SqlText(m_ReferenceNum) & "'))")
                Else
                    m_Query.Append(" WHERE (((TransactionTable.ReferenceNum)='" & SqlText(m_ReferenceNum) & "'))")
                End If

            End If

            If m_ShowVoidPayments Then

                m_Query.Append(" UNION SELECT TransactionArchive.TransactionInvNum, PaymentArchive.ClientID, PaymentArchive.PayDate,")
                m_Query.Append(" PaymentArchive.PayAmt, PaymentArchive.PayMethod, PaymentArchive.PayRef, PaymentArchive.PayMemo, PaymentArchive.PayRetainer,")
                m_Query.Append(" TransactionArchive.ProjectID, PaymentArchive.PayID, TransactionArchive.TransactionPayAmtApplied,'1' AS IsVoid")
                m_Query.Append(" FROM PaymentArchive INNER JOIN TransactionArchive ON PaymentArchive.PayID = TransactionArchive.PayID")

                If m_ReferenceNum <> "" Then
                    If m_ReferenceField <> "" Then
                        m_Query.Append(" WHERE TransactionArchive." & m_ReferenceField & " = '" & SqlText(m_ReferenceNum) & "'")
                    Else
                        m_Query.Append(" WHERE TransactionArchive.ReferenceNum = '" & SqlText(m_ReferenceNum) & "'")
                    End If
                End If

            End If

            m_Query.Append(" ORDER BY PayDate DESC")


            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' Previous payments by ProjectID
        ''' </summary>
        Protected Function GenerateQuery_PreviousPaymentByProjectID() As String

            m_Query = New System.Text.StringBuilder()
            m_Query.Append("SELECT TransactionTable.TransactionInvNum, Payment.ClientID, Payment.PayDate,")
            m_Query.Append(" Payment.PayAmt, Payment.PayMethod, Payment.PayRef, Payment.PayMemo,")
            m_Query.Append(" Payment.PayRetainer, TransactionTable.ProjectID, Payment.PayID,")
            m_Query.Append(" TransactionTable.TransactionPayAmtApplied,'0' AS IsVoid FROM Payment ")
            m_Query.Append(" INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID")

            ' An empty project ID leaves both halves unfiltered, returning every payment.
            If m_ProjectID <> "" Then
                m_Query.Append(" WHERE (((TransactionTable.ProjectID)='" & SqlText(m_ProjectID) & "'))")

            End If

            If m_ShowVoidPayments Then

                m_Query.Append(" UNION SELECT TransactionArchive.TransactionInvNum, PaymentArchive.ClientID, PaymentArchive.PayDate,")
                m_Query.Append(" PaymentArchive.PayAmt, PaymentArchive.PayMethod, PaymentArchive.PayRef, PaymentArchive.PayMemo, PaymentArchive.PayRetainer,")
                m_Query.Append(" TransactionArchive.ProjectID, PaymentArchive.PayID, TransactionArchive.TransactionPayAmtApplied,'1' AS IsVoid")
                m_Query.Append(" FROM PaymentArchive INNER JOIN TransactionArchive ON PaymentArchive.PayID = TransactionArchive.PayID")

                If m_ProjectID <> "" Then
                    m_Query.Append(" WHERE TransactionArchive.ProjectID = '" & SqlText(m_ProjectID) & "'")
                End If

            End If

            m_Query.Append(" ORDER BY PayDate DESC")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' 29-Apr-2013::Get Client ID lIST
        ''' </summary>
        Protected Function GenerateQuery_ClientIDs() As String

            m_Query = New System.Text.StringBuilder()
            ' The column is aliased ID, the same alias the other list generators use for their
            ' display column.
            m_Query.Append("SELECT Client.ClientID  as ID FROM Client ")

            If Not m_SkipEmployeeControl Then

                ' The derived table EC lists each client owning at least one project the employee
                ' controls (ControlType 1). The inner join then drops every other client; DISTINCT
                ' stops a client with several such projects from appearing more than once.
                m_Query.Append(" INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN ")
                m_Query.Append("(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND ")
                m_Query.Append("EmployeeControl.EmployeeID = '" & SqlText(m_EmployeeID) & "') EC2 ")
                m_Query.Append("ON Project.ProjectID = EC2.ControlID) EC ")
                m_Query.Append("ON Client.ClientID = EC.ClientID ")

            End If

            ' The WHERE is written after any join. A NULL Status counts as active, so clients with
            ' no status set still appear.
            If Not m_ShowActiveOnly Then
                m_Query.Append(" ORDER BY Client.ClientID")
            Else
                m_Query.Append(" WHERE Status='Active' or Status IS NULL ORDER BY Client.ClientID ")
            End If


            Return m_Query.ToString

        End Function

        ''' <summary>
        ''' 29-Apr-2013::Get list of project ids
        ''' </summary>
        Protected Function GenerateQuery_ProjectIds() As String

            m_Query = New System.Text.StringBuilder()

            ' ProjectID is returned raw for use as a key, alongside an ID column that joins ID and
            ' name with " |. ", e.g. "P100 |. Main Street".
            m_Query.Append("SELECT ProjectID, ProjectID + ' |. '+ ProjectName as ID FROM PROJECT ")
            ' Same EmployeeControl restriction as the client list, joined directly on ProjectID
            ' since no client step is needed.
            If Not Me.m_SkipEmployeeControl Then
                m_Query.Append(" INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & SqlText(m_EmployeeID) & "') EC ")
                m_Query.Append(" ON Project.ProjectID = EC.ControlID ")
            End If

            ' Only one branch applies, in this order: client's projects, then projects whose own
            ' EmployeeID matches, then all projects. The status test is parenthesised in the AND
            ' branches because it contains an OR.
            If m_RetrieveClientProjects Then
                m_Query.Append(" WHERE ClientID = '" & SqlText(m_ClientID) & "'")
                If m_ShowActiveOnly Then
                    m_Query.Append(" AND (ProjectStatus='Active' or ProjectStatus IS NULL) ")
                End If
            ElseIf m_RetrieveEmployeeProjectsOnly Then
                m_Query.Append(" WHERE EmployeeID = '" & SqlText(m_EmployeeID) & "'")
                If m_ShowActiveOnly Then
                    m_Query.Append(" AND (ProjectStatus='Active' or ProjectStatus IS NULL) ")
                End If
            Else
                If m_ShowActiveOnly Then
                    ' With no other condition the OR needs no parentheses; when ShowActiveOnly is
                    ' False, this branch adds no WHERE at all.
                    m_Query.Append(" WHERE ProjectStatus='Active' or ProjectStatus IS NULL ")
                End If
            End If

            m_Query.Append(" ORDER BY ProjectID ")

            Return m_Query.ToString

        End Function

        ''' <summary>
        ''' Generate query for reference
        ''' </summary>
        Protected Function GenerateQuery_References() As String

            ' Lists each distinct non-blank PayRef once; both NULL and empty strings are excluded.
            Return "SELECT DISTINCT PayRef FROM Payment WHERE (PayRef Is Not Null And  PayRef <> '')"

        End Function

        ''' <summary>
        ''' Generate query for memos
        ''' </summary>
        Protected Function GenerateQuery_Memos() As String

            ' Same pattern as the reference list, applied to PayMemo.
            Return "SELECT DISTINCT PayMemo FROM Payment WHERE (PayMemo Is Not Null And  PayMemo <> '')"

        End Function

        ''' <summary>
        ''' Retainer Paid
        ''' </summary>
        Protected Function GenerateQuery_GetClientRetainerPaid() As String

            m_Query = New System.Text.StringBuilder()

            ' Client retainer deposits are the rows with invoice number '0' and the literal
            ' ProjectID '{CLIENT RETAINER}'. Having no GROUP BY, this always returns one row;
            ' RetPaid is NULL when nothing matches.
            m_Query.Append("SELECT  Sum(TransactionPayAmtApplied) AS RetPaid ")
            m_Query.Append("FROM TransactionTable ")
            m_Query.Append("WHERE (TransactionTable.TransactionInvNum = '0') ")
            m_Query.Append("AND (TransactionTable.ClientID = '" & SqlText(m_ClientID) & "') ")
            m_Query.Append("AND (ProjectID = '{CLIENT RETAINER}')")


            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' Retainer Applied
        ''' </summary>
        Protected Function GenerateQuery_GetClientRetainerApplied() As String

            '*** Ticket #3903 - make sure reports can be run using client retainer applied
            m_Query = New System.Text.StringBuilder()

            ' Sums the CRA column over every transaction row of the client, with no invoice-number
            ' or draft filter. Like the paid query, it yields a single row that holds NULL when
            ' the client has no rows.
            m_Query.Append("SELECT Sum(TransactionTable.CRA) ")
            m_Query.Append("AS RetAmtApplied From TransactionTable ")
            m_Query.Append("WHERE ")
            m_Query.Append("(((TransactionTable.ClientID)= '" & SqlText(m_ClientID) & "'))")

            Return m_Query.ToString()
            '*** End Ticket #3903

        End Function

        ''' <summary>
        ''' Retainer Paid
        ''' </summary>
        Protected Function GenerateQuery_GetProjectRetainerPaid() As String

            m_Query = New System.Text.StringBuilder()

            'Application List
            m_Query.Append("SELECT  Sum(TransactionPayAmtApplied) AS RetPaid ")
            m_Query.Append(" From TransactionTable ")
            m_Query.Append(" WHERE TransactionTable.TransactionInvNum = '0' GROUP BY TransactionTable.ProjectID")
            m_Query.Append(" HAVING (((TransactionTable.ProjectID)= '" & SqlText(m_ProjectID) & "'))")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' Retainer Applied
        ''' </summary>
        Protected Function GenerateQuery_GetProjectRetainerApplied() As String

            m_Query = New System.Text.StringBuilder()

            ' Project counterpart of the client retainer-applied query, summing PRA over all of
            ' the project's transaction rows.
            m_Query.Append("SELECT Sum(TransactionTable.PRA) ")
            m_Query.Append("AS RetAmtApplied From TransactionTable ")
            m_Query.Append("WHERE ")
            m_Query.Append(" (((TransactionTable.ProjectID)= '" & SqlText(m_ProjectID) & "'))")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' Generating Query to get invoice numbers that are not drafts
        ''' </summary>
        ''' <remarks>Ticket #2374 Include WHERE For TransactionTable.isDraft</remarks>
        Protected Function GenerateQuery_GetInvoiceNumbers() As String

            m_Query = New System.Text.StringBuilder()

            ' Each non-draft invoice number appears once. Retainer rows with number '0' are not
            ' excluded, so '0' can appear in the list.
            m_Query.Append("SELECT Distinct TransactionInvNum as ID FROM TransactionTable ")


            If Not Me.m_SkipEmployeeControl Then
                ' The inner join keeps only transactions on projects the employee controls through
                ' EmployeeControl entries of ControlType 1.
                m_Query.Append(" INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & SqlText(m_EmployeeID) & "') EC ")
                m_Query.Append(" ON TransactionTable.ProjectID = EC.ControlID ")
            End If

            m_Query.Append(" WHERE (isDraft IS NULL OR isDraft = 0) GROUP BY TransactionInvNum")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' Ticket #3501 - return the list of invoices in transaction table that may not have an invOut flag set (open invoices)
        ''' </summary>
        Protected Function GenerateQuery_GetReferenceNumbers() As String

            m_Query = New System.Text.StringBuilder()

            'Get the Reference Number of each Invoice
            If m_ReferenceField <> "" Then
                ' One value per invoice: MAX picks a single reference when an invoice's rows carry
                ' different ones. The chosen column comes from ReferenceMethod and is spliced in
                ' as a bare name.
                m_Query.Append("SELECT MAX(" & m_ReferenceField & ") as ID FROM TransactionTable")
            Else
                m_Query.Append("SELECT MAX(ReferenceNum) as ID FROM TransactionTable")
            End If


            If Not Me.m_SkipEmployeeControl Then
                m_Query.Append(" INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & SqlText(m_EmployeeID) & "') EC ")
                m_Query.Append(" ON TransactionTable.ProjectID = EC.ControlID ")
            End If

            ' The NOT NULL test is on ReferenceNum even when another reference column was chosen
            ' above.
            m_Query.Append(" WHERE (isDraft IS NULL OR isDraft = 0) and (ReferenceNum IS NOT NULL)")
            ' Keeps invoices with no payment applied (the sum is NULL) or with a remaining
            ' balance. Example: billed 1000 and paid 400 leaves 600 > 0, so it is kept; billed
            ' 1000 and paid 1000 leaves 0, so it is dropped.
            m_Query.Append(" GROUP BY TransactionInvNum HAVING (SUM(TransactionPayAmtApplied) IS NULL")
            m_Query.Append(" OR (SUM(TransactionInvBillAmt) - SUM(TransactionPayAmtApplied)) > 0)")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' Text for use inside a single-quoted SQL literal
        ''' </summary>
        Private Shared Function SqlText(ByVal value As String) As String
            ' Every literal value above goes through this helper. Nothing becomes an empty
            ' literal, and each single quote is doubled so the value stays inside its quotes.
            ' Column names spliced into the SQL are not passed through it.
            If value Is Nothing Then Return String.Empty
            Return value.Replace("'", "''")
        End Function

#End Region

#End Region

    End Class

End Namespace
