' Shared helpers for the web pages: finding the client's IP address, building LIKE search filters
' for a DataView or a SQL WHERE clause, normalising GUID text into provider-specific literals,
' walking account and project hierarchies one scalar query at a time, and copying linked files
' onto invoices. Most methods depend on a live HttpContext and read shared Session state. That
' state includes "cnGlobal" for the connection, "gs_DataProvider" to choose the SQL dialect and
' "gs_UserID" for audit values. When the provider is "JET", GUIDs are written as {guid {...}} and
' dates as #...#; other providers get quoted '{...}' and quoted dates. GUID text goes through
' gf_IsGuidMalformed before it is placed into SQL.
Imports System.Security.Cryptography
Imports System.Text

Imports System.Web.HttpContext
Imports System.IO

Imports System.Net.Mail

Imports System.Web.UI
Imports System.Math
Imports System.DBNull
Imports System.Reflection
Imports System.Drawing
Imports Microsoft.VisualBasic
Imports system.Text.RegularExpressions
Imports System.Web
Imports System.Net
Imports System.Net.Sockets

Imports System.Web.UI.WebControls
Imports System.Web.UI.DataVisualization.Charting
Imports Microsoft.Exchange.WebServices
Imports ExchangeService = Microsoft.Exchange.WebServices.Data.ExchangeService

Partial Public Module mdlGProc
#Region "ComputerSystem"
    ''' <summary>
    ''' Gets the IP address of the client computer.
    ''' If the client is using a proxy server, the last address of HTTP_X_FORWARDED_FOR is returned, if not the REMOTE_ADDR of the request is returned.
    ''' For loopback, empty or IPv6 addresses the address of the host computer is returned instead.
    ''' </summary>
    ''' <returns>String (returns empty string if error occurred or no address is available.)</returns>
    Public Function gf_GetClientIPAddress() As String
        Dim vHostEntry As System.Net.IPHostEntry
        Dim vMachineName As String = ""
        Dim exp As Exception
        Dim ipAddress As String = ""
        Dim host_name As String = ""
        Dim IPv4Adress As String = ""
        Dim arsplit As String()
        Dim s As String
        Dim hostAddresses As IPAddress()
        Dim hostIPAddress As IPAddress
        Dim hostEntry As IPHostEntry
        Try
            vMachineName = ""
            ipAddress = ""

            ' Retrieve the client machine name.
            Try
                ' The reverse lookup often fails and is ignored. vMachineName is only checked for
                ' emptiness at the end, so a failed lookup doesn't change the result.
                vHostEntry = System.Net.Dns.GetHostEntry(HttpContext.Current.Request.ServerVariables("REMOTE_HOST"))
                vMachineName = vHostEntry.HostName.ToUpper()
            Catch exp
            End Try

            ' If HTTP_X_FORWARDED_FOR variable exists then we are running the web site via a proxy server, 
            ' Send this IP address.
            ' Otherwise send REMOTE_ADDR sent by the web server.
            ipAddress = HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")

            ' With a proxy chain the header holds a comma-separated list, and only the last entry
            ' is used: a header of "A, B" gives "B".
            If Not [String].IsNullOrEmpty(ipAddress) Then
                arSplit = ipAddress.Split(",")
                s = arSplit(arSplit.Length - 1).Trim()
                ipAddress = s
            Else
                ipAddress = HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
            End If
            ' Loopback and empty addresses go to the server's own address. An IPv4 value jumps
            ' straight to the return. Any value containing ":" (IPv6, including "::1") falls
            ' through to the host lookup as well.
            If ipAddress = "127.0.0.1" Then GoTo Get_host_address

            If String.IsNullOrEmpty(ipAddress) Then GoTo Get_host_address
            If Not ipAddress.Contains(":") Then GoTo LoopBackIp
Get_host_address:

            'Get the host name
            Try
                host_name = Dns.GetHostName()

                hostAddresses = Dns.GetHostAddresses(host_name)
                'get the ip address
                IPv4Adress = hostAddresses.GetValue(0).ToString
                ipAddress = IPv4Adress
                hostEntry = Dns.GetHostEntry(host_name)
                hostIPAddress = System.Net.IPAddress.Parse(IPv4Adress)
                'if the address is an IPv6 address then 
                'take the first address of the host entry
                If hostIPAddress.AddressFamily.ToString() = ProtocolFamily.InterNetworkV6.ToString() Then
                    ipAddress = hostEntry.AddressList(0).ToString()

                End If
            Catch exp
            End Try

LoopBackIp:
            ' Because vMachineName falls back to ipAddress, the test below returns an empty string
            ' only when ipAddress itself is empty.
            If String.IsNullOrEmpty(vMachineName) Then vMachineName = ipAddress
            If String.IsNullOrEmpty(vMachineName) OrElse String.IsNullOrEmpty(ipAddress) Then
                Return String.Empty

            End If
            Return ipAddress
        Catch exp

            Return String.Empty
        End Try
    End Function
#End Region
#Region "Search Suite"
    ''' <summary>
    ''' This function will take to data table and String values to search for a text to genetae the SQL where clause 
    ''' </summary>
    ''' <param name="pDT">Datatable that needs to be search (REQUIRD)</param>
    ''' <param name="pSearchString">Search string (Reuired)</param>
    ''' <param name="pSearchAllFields">Flag whether to search all fields or not (Required)</param>
    ''' <param name="pSearchFieldString">Column names are passed with comman (Required only if pSearchAllFields is true</param>
    ''' <returns>Return Individual DataRow's ROWFilter String</returns>
    Public Function gf_GetDataViewRowFilterString(pDT As DataTable, pSearchString As String, pSearchAllFields As Boolean, pSearchFieldString As String) As String
        ' A Nothing search string also compares equal to "" in VB, so it returns "" here as well.
        If pDT Is Nothing Then Return ""
        If pSearchString = "" Then Return ""
        Dim vDC As DataColumn
        Dim vSB As New System.Text.StringBuilder
        Dim vFields As Array
        Dim vField As String
        Try
            ' For columns Name (String) and Amount (Decimal) and search "O'Neil", this gives "Name
            ' LIKE '%O''Neil%' OR  CONVERT(Amount, System.String) LIKE '%O''Neil%'". The quote is
            ' doubled so it stays inside the DataView literal.
            If pSearchAllFields Then
                For Each vDC In pDT.Columns
                    If vSB.Length > 0 Then vSB.Append(" OR ")
                    ' DataView LIKE works only on strings, so every other column type is converted
                    ' to System.String before matching.
                    If pDT.Columns(vDC.ColumnName).DataType <> GetType(String) Then
                        vSB.Append(" CONVERT(" & vDC.ColumnName & ", System.String)")
                        vSB.Append(" LIKE '%" & pSearchString.Replace("'", "''") & "%'")
                    Else
                        vSB.Append(vDC.ColumnName & " LIKE '%" & pSearchString.Replace("'", "''") & "%'")
                    End If
                Next
            Else
                vFields = Nothing
                ' A Nothing pSearchFieldString makes Split throw, and the catch returns "".
                vFields = pSearchFieldString.Split(",")

                If Not vFields Is Nothing AndAlso vFields.Length > 0 Then
                    For Each vField In vFields
                        If vSB.Length > 0 Then vSB.Append(" OR ")
                        ' The Columns indexer gives Nothing for an unknown name, so .DataType
                        ' throws. One misspelled field therefore makes the whole result "", not
                        ' just that term.
                        If pDT.Columns(vField.Trim).DataType <> GetType(String) Then
                            vSB.Append(" CONVERT(" & vField.Trim & ",System.String)")
                            vSB.Append(" LIKE '%" & pSearchString.Replace("'", "''") & "%'")
                        Else
                            vSB.Append(vField.Trim & " LIKE '%" & pSearchString.Replace("'", "''") & "%'")
                        End If
                    Next
                End If
            End If
            Return vSB.ToString
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Builds a SQL WHERE fragment that ORs a "field LIKE '%text%'" term per column. Unlike
    ''' gf_GetDataViewRowFilterString it applies no CONVERT and leaves type handling to the
    ''' database. An empty table reference or search text gives "".
    ''' </summary>
    Public Function gf_GetSqlLIKESearchString(pDT As DataTable, pSearchString As String, pSearchAllFields As Boolean, pSearchFieldString As String) As String
        If pDT Is Nothing Then Return ""
        If pSearchString = "" Then Return ""
        Dim vDC As DataColumn
        Dim vSB As New System.Text.StringBuilder
        Dim vFields As Array
        Dim vField As String
        Try
            If pSearchAllFields Then
                For Each vDC In pDT.Columns
                    If vSB.Length > 0 Then vSB.Append(" OR ")
                    ' With pSearchAllFields set, bare column names from pDT are written, so they
                    ' must match the queried table's column names.
                    vSB.Append(vDC.ColumnName & " LIKE '%" & pSearchString.Replace("'", "''") & "%'")
                Next
            Else
                vFields = Nothing
                vFields = pSearchFieldString.Split(",")

                If Not vFields Is Nothing AndAlso vFields.Length > 0 Then
                    For Each vField In vFields
                        ' Names are trimmed and must exist in pDT (a "Table." prefix aside), and if
                        ' none do the result is "". The caller's spelling is written.
                        If Not pDT.Columns.Contains(vField.Trim.Substring(vField.Trim.LastIndexOf(".") + 1)) Then Continue For
                        If vSB.Length > 0 Then vSB.Append(" OR ")
                        ' For fields "LF.Description, Missing" on a table with a Description
                        ' column, the output is "LF.Description LIKE '%abc%'" when searching
                        ' "abc".
                        vSB.Append(vField.Trim & " LIKE '%" & pSearchString.Replace("'", "''") & "%'")
                    Next
                End If
            End If
            Return vSB.ToString
        Catch ex As Exception
            Return ""
        End Try
    End Function

#End Region
#Region "General"
    'DevTask 10395
    ''' <summary>
    ''' This function will take user lists and new user for which list is created
    ''' </summary>
    ''' <param name="UserList">String Array</param>
    ''' <remarks>User myst be sucessfully added or not function return true or false </remarks>
    Public Function gf_BuildListOfUsersForEmailAndNotification(ByRef UserList As String(), pSubmittedBy_SubmittedTo As String) As Boolean
        ' UserList is ByRef, so the caller's array is sorted in place and may be replaced by a
        ' longer one. The function returns False only if an exception occurs.
        Try
            If Not UserList Is Nothing Then
                ' BinarySearch is valid only on a sorted array. Sorting on every call also takes
                ' care of the unsorted tail left by the previous append.
                Array.Sort(UserList)
                If (Array.BinarySearch(UserList, pSubmittedBy_SubmittedTo)) >= 0 Then
                Else
                    ' A missing name is appended at the end: {"B","A"} plus "C" becomes
                    ' {"A","B","C"}. Adding "A" instead leaves {"A","B"} unchanged, so there are
                    ' no duplicates.
                    ReDim Preserve UserList(UserList.Length)

                    UserList(UserList.Length - 1) = pSubmittedBy_SubmittedTo
                End If
            Else
                ' A Nothing list becomes a one-element array holding the new user.
                ReDim UserList(0)
                UserList(0) = pSubmittedBy_SubmittedTo
            End If
        Catch ex As Exception
            Return (False)
        End Try
        Return (True)
    End Function
#End Region
#Region "Account"
    ''' <summary>
    ''' Counts ancestors recursively: each call adds one and looks up the parent of
    ''' pParentAccountID. Example: for C under B under A (A has no parent), the call (C,B,0) becomes
    ''' (B,A,1), then (A,"",2), which returns 2. A top-level account returns 0.
    ''' </summary>
    Public Function gf_GetAccountLevel(pAccountID As String, pParentAccountID As String, Optional pCurrentLevel As Integer = 0) As Integer
        If pParentAccountID = "" Then Return pCurrentLevel
        pCurrentLevel += 1

        Dim vStrAcc As String = pParentAccountID
        Dim vStrParentAcc As String

        Dim vQuery As String
        ' Recursion stops only when the looked-up parent compares equal to "". pAccountID itself
        ' is never queried.
        vQuery = "SELECT ParentAccountID FROM AccountList WHERE AccountID = '" & Replace(pParentAccountID, "'", "''") & "';"
        vStrParentAcc = gf_ExecuteQueryScalar(vQuery, HttpContext.Current.Session("cnGlobal"))

        pCurrentLevel = gf_GetAccountLevel(vStrAcc, vStrParentAcc, pCurrentLevel)
        Return pCurrentLevel
    End Function

    ''' <summary>
    ''' Checks whether bridsession is null or not. This is used to implement back button prevention for navigating back from review, accept, approve etc to entry page.
    ''' </summary>
    ''' <param name="pBRIDSessionName">up to 30chars. session key provided by Bill Runner process as queryString</param>
    ''' <returns>true if the BR_Session is set to null(previously). false if date has been entered against the BR_Session.</returns>
    Public Function gf_IsBRIDSessionReset(Optional pBRIDSessionName As String = "BR_SessionGUID") As Boolean
        Dim strSQL, strXpnlogSQL As String
        Try
            strSQL = "" : strXpnlogSQL = ""
            strSQL = "SELECT COUNT(*) FROM TimeEntry WHERE BRID IS NOT NULL"
            strXpnlogSQL = "SELECT COUNT(*) FROM ExpenseLog WHERE BRID IS NOT NULL"
            ' JET receives a {guid {...}} literal and every other provider a quoted '{...}'
            ' string. Only a parsed GUID or "" from gf_IsGuidMalformed is placed inside either
            ' form.
            Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
                Case "JET"
                    strSQL &= " AND BRID = {guid {" & gf_IsGuidMalformed(HttpContext.Current.Session(pBRIDSessionName).ToString) & "}};"
                    strXpnlogSQL &= " AND BRID = {guid {" & gf_IsGuidMalformed(HttpContext.Current.Session(pBRIDSessionName).ToString) & "}};"
                Case Else
                    strSQL &= " AND BRID = '{" & gf_IsGuidMalformed(HttpContext.Current.Session(pBRIDSessionName).ToString) & "}';"
                    strXpnlogSQL &= " AND BRID = '{" & gf_IsGuidMalformed(HttpContext.Current.Session(pBRIDSessionName).ToString) & "}';"
            End Select
            ' True only when neither TimeEntry nor ExpenseLog has a row carrying this BRID. Any
            ' matching row, or any exception such as a missing session key, gives False.
            If gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"), "") > 0 _
                OrElse gf_ExecuteQueryScalar(strXpnlogSQL, HttpContext.Current.Session("cnGlobal"), "") > 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens the PDF report viewer page in a new browser window when a report file has been created.
    ''' </summary>
    Public Sub gf_OpenReportInvoiceAsPDF(pRptWinName As String, pPage As Page, Optional pPageName As String = "", Optional ByVal pExportType As String = "PDF")
        Dim vExitFile As String = ""
        Dim vScript As String = ""
        Dim queryFilePath As String = ""
        ' Non-PDF exports go to fp_DownloadReportExport, and no window script is written for them.
        If pExportType <> "PDF" Then
            fp_DownloadReportExport(pExportType)
            Exit Sub
        End If
        queryFilePath = "Report_ViewPDF.aspx"
        ' InvoiceReview pages sit outside ReportCenter, so they need the relative path up to the
        ' viewer page.
        If pPageName = "InvoiceReview" Then
            queryFilePath = "../ReportCenter/Report_ViewPDF.aspx"
        End If
        ' Appending "" turns a missing session value into "", so no window opens until a report
        ' file name has been stored in the session.
        If HttpContext.Current.Session("FilenameWithoutExtension") & "" <> "" Then
            vScript = "var Nwnd= window.open('" & queryFilePath & "',"
            vScript &= "'_blank',"
            vScript &= "'status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=1024');if(Nwnd!=null){Nwnd.focus()}"
            ' RegisterClientScriptBlock keeps one block per type and key, so repeated calls in one
            ' request emit the "PDFWindow" script once.
            pPage.ClientScript.RegisterClientScriptBlock(GetType(Page), "PDFWindow", "<script language=Javascript> " & vScript & "</script>")
        End If
    End Sub

    Public Sub gp_CloseReader(ByRef objDataReader As System.Data.IDataReader)
        If Not objDataReader Is Nothing Then
            ' Close and Dispose run only for an open reader. Because the parameter is ByRef, the
            ' caller's variable is set to Nothing in every case.
            If Not objDataReader.IsClosed Then
                objDataReader.Close()
                objDataReader.Dispose()
            End If
        End If
        objDataReader = Nothing
    End Sub

    ''' <summary>
    ''' Checks whether the GUIDString is malformed. the GUIDString must be of the following characters- decimals, lowercase and uppercase alphabets, hyphen, curly braces.
    ''' </summary>
    ''' <param name="pGuidString">accepts only String. </param>
    ''' <returns>if the GUIDString contains symbols outside, returns empty string, else returns guid in the format without enclosing curly braces</returns>
    Public Function gf_IsGuidMalformed(pGuidString As Object) As String
        Dim vGuid As System.Guid
        Dim vStr As String = ""

        ' A Guid value is turned into its text form so it follows the same string path below.
        If TypeOf pGuidString Is Guid Then
            pGuidString = pGuidString.ToString
        End If

        ' DBNull, Nothing and whitespace-only input all return "".
        If pGuidString IsNot DBNull.Value AndAlso Not String.IsNullOrWhiteSpace(pGuidString) Then
            vStr = pGuidString.Trim()
            ' Braces, parentheses and single quotes are stripped, so "{...}", "(...)" and
            ' "'{...}'" forms all reach the "D" parse as bare hyphenated text.
            vStr = vStr.Replace("{", "").Replace("}", "")
            vStr = vStr.Replace("(", "").Replace(")", "")
            vStr = vStr.Replace("'", "")
            'DevTask 8857 : BUGFIX
            ' REASON: to fix time entry edit screen bug(GUID Format)
            ' RULES: Only accept GUIDs without curly braces and differentiate at backend level
            'Purpose: Fix DevTask# 9475
            Dim vIsParsed As Boolean = System.Guid.TryParseExact(vStr, "D", vGuid)
            ' "D" requires 32 hex digits with hyphens in 8-4-4-4-12 groups, so a digit string with
            ' no hyphens is rejected. On success Guid.ToString gives the lowercase hyphenated
            ' form, so "'{0A1B2C3D-0000-0000-0000-00000000000F}'" comes back as
            ' "0a1b2c3d-0000-0000-0000-00000000000f".
            If vIsParsed = False Then
                Return ""
            Else
                Return vGuid.ToString
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns a ready-to-embed GUID literal for the session's provider, or "" for blank or
    ''' unparsable input, so callers must check for "" before building SQL with it.
    ''' </summary>
    Public Function gf_GetBackendCompatibleGuidString(pGuidString As String) As String
        If String.IsNullOrWhiteSpace(pGuidString) Then Return ""
        Dim vStr As String

        vStr = gf_IsGuidMalformed(pGuidString)
        If vStr = "" Then Return vStr


        vStr = vStr.Replace("{", "").Replace("}", "")
        vStr = vStr.Replace("(", "").Replace(")", "")
        vStr = vStr.Replace("'", "")

        ' For the GUID above, JET gets {guid {0a1b2c3d-...}} and other providers get
        ' '{0a1b2c3d-...}', the same forms gf_IsBRIDSessionReset builds inline.
        Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
            Case "JET"
                vStr = "{guid {" & vStr & "}}"
            Case Else
                vStr = "'{" & vStr & "}'"
        End Select

        Return vStr
    End Function


    Public Function gf_ReplaceMultipleSpacesWithSingleSpace(pInputString As String) As String
        ' Purpose: Fix DevTask# 9613
        ' This function is specially made for a project description comparision for merging
        ' if the pInputString contains two or more continuous spaces, only one space is retained
        Dim vStr As String
        vStr = pInputString
        ' Nothing compares equal to "" here, so Nothing is returned unchanged.
        If vStr <> "" Then
            ' Only the space character is matched; tabs and other whitespace stay. "a   b" becomes
            ' "a b", while a single space is left as it is.
            Dim vPattern As String = "[ ]{2,}"
            Dim vOptions As RegexOptions = RegexOptions.None
            Dim vRegex As Regex = New Regex(vPattern, vOptions)
            vStr = vRegex.Replace(vStr, " ")
        End If
        Return vStr
    End Function

#End Region
#Region "User"
#End Region
#Region "Invoice"
    ''' <summary>
    ''' Copies the linked-file records of a transaction's expense entries and time entries into new
    ''' LinkedFiles rows that point at the invoice number with type 9. Each of pAttachEL and
    ''' pAttachTE enables its own half unless it is "0".
    ''' </summary>
    Public Sub gp_AttachTEELToInvoices(pTransactionID As String, pInvoiceNum As String, pAttachEL As String, pAttachTE As String)
        Dim vSQL As String, vDT As DataTable, vRow As Integer
        Dim vExpSQL As String
        Dim vTimeSQL As String, vDS_TimeEntry As DataTable, vTimeRow As Integer


        If pAttachEL <> "0" Then
            If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
                ' The SQL provider copies in one INSERT ... SELECT with NewID() for each key. The
                ' seven values are new id, invoice number, 9, FileUrl, Description, user id and
                ' UTC time, matched to LinkedFiles by position.
                vExpSQL = "INSERT INTO LinkedFiles SELECT NewID(),'" & Replace(pInvoiceNum, "'", "''") & "'," & 9 & " ,FileUrl,Description,'" & HttpContext.Current.Session("gs_UserID") & "','" & MakeUSDATE(System.DateTime.UtcNow, False) & "'"
                vExpSQL &= " FROM LinkedFiles LF INNER JOIN ExpenseLog EL ON EL.ELID= LF.LinkedRecordID WHERE EL.TransactionID='{" & gf_IsGuidMalformed(pTransactionID) & "}' AND ( EntryType=1);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), vExpSQL)
            Else

                ' Other providers read the matching rows first and insert them one at a time,
                ' generating each key with Guid.NewGuid and writing the time in #...# date
                ' delimiters.
                vSQL = "SELECT LF.* FROM "
                vSQL &= " LinkedFiles LF INNER JOIN ExpenseLog EL ON EL.ELID= LF.LinkedRecordID WHERE EL.TransactionID={guid {" & gf_IsGuidMalformed(pTransactionID) & "}};"
                vDT = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), vSQL, True)
                For vRow = 0 To vDT.Rows.Count - 1
                    ' FileURL and Description get "" appended so DBNull becomes empty text, and
                    ' their quotes are doubled before being written into the literal.
                    vSQL = "INSERT INTO LinkedFiles Values('" & Guid.NewGuid.ToString & "','" & Replace(pInvoiceNum, "'", "''") & "'," & 9 & ",'" & Replace(vDT.Rows(vRow)("FileURL") & "", "'", "''") & "','" & Replace(vDT.Rows(vRow)("Description") & "", "'", "''") & "'," _
                        & "'" & HttpContext.Current.Session("gs_UserID") & "',#" & MakeUSDATE(System.DateTime.UtcNow, False) & "# );"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), vSQL)
                Next
            End If

        End If

        If pAttachTE <> "0" Then
            If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
                ' Same copy for time entries, matched on TEID with EntryType 2 where expense links
                ' use ELID with EntryType 1.
                vTimeSQL = "INSERT INTO LinkedFiles SELECT NewID(),'" & Replace(pInvoiceNum, "'", "''") & "'," & 9 & " ,FileUrl,Description,'" & HttpContext.Current.Session("gs_UserID") & "','" & MakeUSDATE(System.DateTime.UtcNow, False) & "'"
                vTimeSQL &= " FROM LinkedFiles LF INNER JOIN TimeEntry TE ON TE.TEID= LF.LinkedRecordID WHERE TE.TransactionID='{" & gf_IsGuidMalformed(pTransactionID) & "}' AND ( EntryType=2);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), vTimeSQL)

            Else
                vTimeSQL = "SELECT LF.* FROM "
                vTimeSQL &= " LinkedFiles LF INNER JOIN TimeEntry TE ON TE.TEID= LF.LinkedRecordID WHERE TE.TransactionID={guid {" & gf_IsGuidMalformed(pTransactionID) & "}};"
                ' The row-by-row path repeats the expense logic for time entries, again with no
                ' column list, so LinkedFiles column order matters.
                vDS_TimeEntry = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), vTimeSQL, True)
                For vTimeRow = 0 To vDS_TimeEntry.Rows.Count - 1
                    vTimeSQL = "INSERT INTO LinkedFiles Values('" & Guid.NewGuid.ToString & "','" & Replace(pInvoiceNum, "'", "''") & "'," & 9 & ",'" & Replace(vDS_TimeEntry.Rows(vTimeRow)("FileURL") & "", "'", "''") & "','" & Replace(vDS_TimeEntry.Rows(vTimeRow)("Description") & "", "'", "''") & "'," _
                        & "'" & HttpContext.Current.Session("gs_UserID") & "',#" & MakeUSDATE(System.DateTime.UtcNow, False) & "# );"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), vTimeSQL)
                Next
            End If

        End If
    End Sub
#End Region
#Region "Project"
    ''' <summary>
    ''' Returns a parenthesised OR list of ProjectID comparisons covering the project and every
    ''' descendant down to node level 3, or "" when nothing is found or any step throws.
    ''' </summary>
    Public Function gf_GetSubLevelsOfProject(ByVal pProjectID As Object) As String
        Try
            ' The quote-doubled ID is reused in both the NodeLevel lookup and every branch of the
            ' union query.
            pProjectID = Replace(pProjectID & "", "'", "''")
            Dim vStrQuery As String
            Dim vStrOutput As String
            Dim vNodeLevel As Integer = gf_ExecuteQueryScalar("SELECT NodeLevel FROM ProjectNodelevel WHERE ProjectID='" & pProjectID & "';", HttpContext.Current.Session("cnGlobal"))
            Dim vDs As DataTable
            vStrQuery = ""
            ' One SELECT is built per level from the project's own level to 3 and joined with
            ' UNION, which also drops duplicate IDs. For a level-1 project the query covers levels
            ' 1, 2 and 3.
            For i As Integer = vNodeLevel To 3 Step 1
                vStrQuery &= "SELECT N" & i & ".ProjectID "
                ' Each branch rebuilds the four-level tree by left-joining level-n rows to their
                ' level n-1 parent, starting from the level-0 roots. It keeps chains that contain
                ' the project at any level.
                vStrQuery &= "FROM ((((SELECT * from ProjectNodelevel WHERE NodeLevel=0) N0 LEFT JOIN "
                vStrQuery &= "(SELECT * FROM ProjectNodelevel WHERE NodeLevel=1) N1 ON N0.ProjectID=N1.ParentProjectID) LEFT JOIN "
                vStrQuery &= "(SELECT * FROM ProjectNodelevel WHERE NodeLevel=2) N2 ON N1.ProjectID=N2.ParentProjectID) LEFT JOIN "
                vStrQuery &= "(SELECT * FROM ProjectNodelevel WHERE NodeLevel=3) N3 ON N2.ProjectID=N3.ParentProjectID) "
                vStrQuery += " WHERE (N0.ProjectID='" & pProjectID & "' OR N1.ProjectID='" & pProjectID & "' OR N2.ProjectID='" & pProjectID & "'" _
                    & " OR N3.ProjectID='" & pProjectID & "') "
                ' Selecting Ni.ProjectID from chains that pass through the project yields the
                ' project itself at its own level and its descendants at deeper levels.
                vStrQuery &= "AND (N" & i & ".ProjectID IS NOT NULL) "
                If i < 3 Then
                    vStrQuery &= " UNION "
                End If
            Next
            vDs = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), vStrQuery, True)

            vStrOutput = " ("
            For i As Integer = 0 To vDs.Rows.Count - 1 Step 1
                vStrOutput += " OR ProjectID='" & vDs.Rows(i)(0) & "'"
            Next
            If vStrOutput <> " (" Then
                vStrOutput += ") "
                ' Every ID is added with a leading " OR", so the first is stripped by this
                ' replace. P with children C1 and C2 gives " ( ProjectID='P' OR ProjectID='C1' OR
                ' ProjectID='C2') ", in the order the rows come back.
                vStrOutput = vStrOutput.Replace(" ( OR"," (")
            Else
                vStrOutput = ""
            End If
            

            Return vStrOutput
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Walks up at most three parents: a project with no parent is 1, its child 2, a grandchild 3,
    ''' and anything deeper is capped at 4. Roots start at 1 here, while gf_GetAccountLevel counts
    ''' roots as 0.
    ''' </summary>
    Public Function gf_GetLevelOfProject(strProjectID As String) As Integer
        Dim vStrQuery As String
        Dim vResult As String

        vStrQuery = ""
        vResult = ""

        vStrQuery = "SELECT ParentProjectID FROM Project WHERE ProjectID = '" & Replace(strProjectID, "'", "''") & "';"
        vResult = gf_ExecuteQueryScalar(vStrQuery, HttpContext.Current.Session("cnGlobal"))

        ' The walk stops as soon as a looked-up parent compares equal to "", so a missing project
        ' also returns 1.
        If vResult = "" Then Return 1
        strProjectID = vResult

        vStrQuery = "SELECT ParentProjectID FROM Project WHERE ProjectID = '" & Replace(strProjectID, "'", "''") & "';"
        vResult = gf_ExecuteQueryScalar(vStrQuery, HttpContext.Current.Session("cnGlobal"))
        If vResult = "" Then Return 2
        strProjectID = vResult

        vStrQuery = "SELECT ParentProjectID FROM Project WHERE ProjectID = '" & Replace(strProjectID, "'", "''") & "';"
        vResult = gf_ExecuteQueryScalar(vStrQuery, HttpContext.Current.Session("cnGlobal"))
        If vResult = "" Then Return 3

        Return 4
    End Function

    ''' <summary>
    ''' True when at least one project names strProjectID as its parent. Only the first ProjectID
    ''' returned by the scalar lookup is tested for emptiness.
    ''' </summary>
    Public Function gf_IsParentProject(strProjectID As String) As Boolean
        Dim vStrQuery As String
        Dim vResult As String

        vStrQuery = ""
        vResult = ""

        vStrQuery = "SELECT ProjectID FROM Project WHERE ParentProjectID = '" & Replace(strProjectID, "'", "''") & "';"
        vResult = gf_ExecuteQueryScalar(vStrQuery, HttpContext.Current.Session("cnGlobal"))

        If vResult = "" Then Return False

        Return True
    End Function

    Public Function gf_IsProjectOfMainStatus(strProjectID As String) As Boolean
        Dim vStrQuery As String
        Dim vResult As String

        vResult = ""
        vStrQuery = "SELECT ProjectStatus FROM PROJECT WHERE ProjectID='" & Replace(strProjectID, "'", "''") & "';"
        vResult = gf_ExecuteQueryScalar(vStrQuery, HttpContext.Current.Session("cnGlobal"))
        ' Only an exact match with "Main" counts; any other status or an empty lookup result gives
        ' False.
        If vResult = "Main" Then Return True
        Return False
    End Function
#End Region

End Module
