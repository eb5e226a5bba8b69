' Shared helpers for a web application that read and write per-user state through
' HttpContext.Current.Session. The key session values are the connection under "cnGlobal", the
' provider name under "gs_DataProvider" and the user under "gs_UserID". The helpers cover the
' settings file path, company details, client host and IP detection and fiscal-year dates. They
' also build search filter strings, look up database flags and levels, and grant file and folder
' permissions. Most methods run their SQL through gf_ExecuteQueryScalar, gf_ExecuteQuery or
' gf_ExecuteReader on the session connection, and they handle failures by returning a neutral
' value or passing the exception to gp_ExceptionHandler.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.IO
Imports System.Text
Imports System.Net
Imports System.Net.Dns
Imports System.Net.Sockets
Imports System.Security.AccessControl
Imports System.Text.RegularExpressions
Imports System.Configuration
Imports System.Configuration.ConfigurationManager

Partial Public Module mdlGProc

  ''' <summary>
  ''' Builds the settings file path and stores it under session key gs_SettingPath, so it needs a
  ''' live request with session state enabled.
  ''' </summary>
  Public Sub gp_InitializeSettingsFilePath()
    'set the path to the settings file
    'set the path to the settings file
    Dim strSubfolderName As String = ""
    Dim strSettingPath As String = ""
    ' MapPath of the application path gives the physical root: an app at "/app" mapped to
    ' C:\sites\app yields C:\sites\app\Setting\BQWEBIS2015.ini.
    strSettingPath = HttpContext.Current.Server.MapPath(HttpContext.Current.Request.ApplicationPath) & "\Setting\BQWEBIS2015.ini"
    HttpContext.Current.Session("gs_SettingPath") = strSettingPath
  End Sub

  ''' <summary>
  ''' Returns the latest date on or before today that falls on the stored day and month. With empty
  ''' input it returns January 1 of the current year. On a parse error it returns strStartDate as it
  ''' stood when the error was raised, which can be the raw input.
  ''' </summary>
  Public Function gf_GetCurrentFiscalYearStartDate(pStoredStartDate As String) As String
    '----------------------------------------------------
    'PURPOSE: Returns the current fiscal year start date, given the stored start month
    'NOTES: '1,01,1997 is a dummy year
    '       if failure on error handling, return -1
    '----------------------------------------------------
    Dim strStartDate As String = gf_ConvertDateToString("01", "01", Today.Year.ToString)
    Try
      If Not pStoredStartDate = "" Then
        strStartDate = pStoredStartDate

        ' Keeps only the day and month of the stored date and sets the year to the current one;
        ' gf_ConvertDateToString takes day, month, year in that order.
        strStartDate = gf_ConvertDateToString(CDate(strStartDate).Day, CDate(strStartDate).Month, Today.Year.ToString) 'the year is just a dummy year
        ' If that date is still ahead of today, the period began last year. With a stored 7/1 and
        ' today March 15, July 1 this year is in the future, so the result is July 1 last year. On
        ' August 2 it stays July 1 this year.
        If CDate(strStartDate) > Today Then
          ' DateAdd returns a Date that is implicitly turned into a String here, so this branch
          ' uses the runtime's date format instead of gf_ConvertDateToString.
          strStartDate = DateAdd(DateInterval.Year, -1, CDate(strStartDate))
        End If
      End If
    Catch ex As Exception
      gp_ExceptionHandler(ex, False)
    End Try
    Return strStartDate
  End Function

  ''' <summary>
  ''' Returns True only when Employee.IsSub for the session user comes back as "-1". The SUPERVISOR
  ''' login skips the query and always gets False.
  ''' </summary>
  Public Function gf_IsLoggedInUserVendor() As Boolean
    Dim strSql As String
    ' Compares case-insensitively through ToUpper; there is no Try, so a missing gs_UserID session
    ' value raises to the caller.
    If HttpContext.Current.Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
      strSql = gf_ExecuteQueryScalar("SELECT IsSub FROM Employee WHERE EmployeeID = '" & Replace(HttpContext.Current.Session("gs_UserID").ToString, "'", "''") & "';", HttpContext.Current.Session("cnGlobal"))
      If strSql = "-1" Then
        Return True
      Else
        Return False
      End If
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Returns the client's upper-cased reverse-DNS host name when it resolves, otherwise the client
  ''' IP, and an empty string when neither is found or anything throws.
  ''' </summary>
  Public Function gf_GetClientComputerNameOnly() As String
    'The 2 prefered checks are REMOTE_HOST and REMOTE_ADDR, in that order
    Try
      Dim HostInfo As System.Net.IPHostEntry
      Dim ReverseDNS As String = ""

      Try
        ' Any lookup failure is swallowed and leaves ReverseDNS empty, which makes the IP the
        ' fallback below.
        HostInfo = System.Net.Dns.GetHostEntry(HttpContext.Current.Request.ServerVariables("REMOTE_HOST"))
        ReverseDNS = HostInfo.HostName.ToUpper
      Catch ex As Exception
      End Try

      Dim stripReverseProxy As String() 'This will strip out addresses ("X-Forwarded-For") set by reverse proxies
      Dim trueReverseProxyIP As String

      trueReverseProxyIP = ""
      trueReverseProxyIP = HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")

      If Not String.IsNullOrEmpty(trueReverseProxyIP) Then
        stripReverseProxy = trueReverseProxyIP.Split(",")
        Dim lastReverseProxyIP As String = stripReverseProxy(stripReverseProxy.Length - 1) 'The last element in the array should be the proxy issued IP... normally
        trueReverseProxyIP = lastReverseProxyIP
      Else
        ' Without the header, the direct peer address of the connection is used.
        trueReverseProxyIP = HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
      End If

      If String.IsNullOrEmpty(ReverseDNS) Then
        ReverseDNS = trueReverseProxyIP
      End If

      ' Even when a host name was resolved, an empty IP makes the result empty.
      If String.IsNullOrEmpty(ReverseDNS) OrElse String.IsNullOrEmpty(trueReverseProxyIP) Then
        Return String.Empty
      Else
        Return ReverseDNS
      End If

    Catch ex As Exception
      Return String.Empty
    End Try

  End Function

  ''' <summary>
  ''' Maps a project type to a settings key fragment, appends "ST" for statements or "INV"
  ''' otherwise, and returns the "REPORTS_" setting of that name through gf_GetSettings.
  ''' </summary>
  Public Function gf_GetDefaultInvoices(ProjectType As String, IsStatement As Boolean) As String
    Dim strInvoiceFolderSetting As String = ""
    Dim Listofopts() As String = {"FIXED", "HOURLY", "HOURLY NOT TO EXCEED", "MARKETING", "OVERHEAD", "PERCENTAGE", "RECURRING", "RECURRING WITH CAP", "RECURRING + EXPENSE", "COST + PERCENTAGE", "COST + FIXED FEE", "MANUAL", "JOINT"}
    ' The position in Listofopts picks the fragment, and only ProjectType is upper-cased. "Hourly
    ' Not To Exceed" gives index 2, so "HNTE", and the key is "REPORTS_HNTEINV".
    Select Case Array.IndexOf(Listofopts, ProjectType.ToUpper)

      Case 0
        strInvoiceFolderSetting = "FIXED"
      Case 1
        strInvoiceFolderSetting = "HOURLY"
      Case 2
        strInvoiceFolderSetting = "HNTE"
      Case 3
        strInvoiceFolderSetting = "MARKETING"
      Case 4
        strInvoiceFolderSetting = "OVERHEAD"
      Case 5
        strInvoiceFolderSetting = "PERCENTAGE"
      Case 6
        strInvoiceFolderSetting = "RECURRING"
      Case 7
        strInvoiceFolderSetting = "RNTE"
      ' Indexes 9 and 10 share "COSTPLUS". Index 8 and unlisted types (index -1) fall through with
      ' an empty fragment, so the key becomes "REPORTS_ST" or "REPORTS_INV".
      Case 9, 10
        strInvoiceFolderSetting = "COSTPLUS"
      Case 11
        strInvoiceFolderSetting = "MANUAL"
      Case 12
        strInvoiceFolderSetting = "JOINT"
      Case Else
    End Select

    If IsStatement Then
      strInvoiceFolderSetting += "ST"
    Else
      strInvoiceFolderSetting += "INV"
    End If

    'get the invoice folder name from the settings file
    Return gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "REPORTS_" & strInvoiceFolderSetting, "", False, "").ToString
  End Function

  ''' <summary>
  ''' Inserts one ChangeIDHistory row stamped with the current UTC time formatted by MakeUSDATE.
  ''' Errors go to gp_ExceptionHandler and are not rethrown to the caller.
  ''' </summary>
  Public Sub gp_ChangeIDHistoryAddRecord(pOperation As Integer, pTableName As String, pOriginalID As String, pNewID As String, pLastUpdatedBy As String)
    Try
      Dim strSQL As String

      strSQL = "INSERT INTO ChangeIDHistory (OperationID, BQTableName, OriginalID, NewID, LastUpdatedBy, LastUpdated) Values("
      strSQL &= "" & pOperation & ","
      strSQL &= "'" & pTableName & "',"
      strSQL &= "'" & gf_CleanString(pOriginalID) & "',"
      strSQL &= "'" & gf_CleanString(pNewID) & "',"
      strSQL &= "'" & gf_CleanString(pLastUpdatedBy) & "',"

      ' Only a provider value of "SQL" (any case) gets a quoted date string; every other value,
      ' empty included, gets the #...# date literal used by Jet.
      If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
        strSQL &= "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
      Else
        strSQL &= "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
      End If

      gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
    Catch ex As Exception
      gp_ExceptionHandler(ex, False)
    End Try
  End Sub

  ''' <summary>
  ''' Copies the first Company row into the gs_Co* session keys after gp_cnGlobal(True) has run,
  ''' reading through the session connection cnGlobal.
  ''' </summary>
  Public Sub gp_SetCompanyInfoSession()
    gp_cnGlobal(True)
    Dim drGlobal As IDataReader
    Dim strSql As String = "SELECT CoName, COAddress, COAddress2, COCity, COState, COZip,CoPhone,CoFax FROM Company;"

    ' This call sits outside the Try, so a failing query raises to the caller instead of reaching
    ' gp_ExceptionHandler.
    drGlobal = gf_ExecuteReader(strSql, HttpContext.Current.Session("cnGlobal"))
    Try
      ' Only the first row is read; with no rows the session values keep whatever they held
      ' before.
      If drGlobal.Read Then
        HttpContext.Current.Session("gs_CoName") = drGlobal("CoName").ToString.Trim
        HttpContext.Current.Session("gs_CoAddress") = drGlobal("CoAddress").ToString.Trim
        HttpContext.Current.Session("gs_CoAddress2") = drGlobal("CoAddress2").ToString.Trim
        HttpContext.Current.Session("gs_CoCity") = drGlobal("CoCity").ToString.Trim
        HttpContext.Current.Session("gs_CoState") = drGlobal("CoState").ToString.Trim
        HttpContext.Current.Session("gs_CoZip") = drGlobal("CoZip").ToString.Trim
        HttpContext.Current.Session("gs_CoPhone") = drGlobal("CoPhone").ToString.Trim
        HttpContext.Current.Session("gs_CoFax") = drGlobal("CoFax").ToString.Trim
      End If
    Catch ex As Exception
      gp_ExceptionHandler(ex, False)
    Finally
      ' The reader is closed in Finally, so it is released even when a field read throws.
      gp_CloseReader(drGlobal)
    End Try
  End Sub

  ''' <summary>
  ''' Keeps only digits and pDecimalChar. Regex.Split cuts the input at every other character, and
  ''' joining with no separator glues the pieces back together. With "." as the decimal character,
  ''' "$1,234.50" gives "1234.50", "-5" gives "5" and "1.2.3" stays "1.2.3". Empty input returns
  ''' "0", but input with no digits returns "".
  ''' </summary>
  Public Function gf_ExtractNumberFromString(ByVal pInputExpr As String, ByVal pDecimalChar As String) As String
    'extracts a number from the input string, returns formatted number as string

    'Regex:
    '   Pattern to match any characters that are not digits.
    '   RegEx.Replace searches InputExpr for anything not a number or a decimal point
    '       and replaces it with Replacement (nothing)

    If Not pInputExpr = "" Then
      ' pDecimalChar goes into the character class unescaped, so characters such as "]" or "^"
      ' change the pattern's meaning.
      Return String.Join(Nothing, Regex.Split(pInputExpr, "[^" & pDecimalChar & "\d]"))
    Else
      Return "0"
    End If
  End Function

  ''' <summary>
  ''' Grants FullControl Allow on one file to four accounts in turn. Each grant sits in its own Try,
  ''' so an account missing on this machine only skips that grant.
  ''' </summary>
  Public Sub gp_ApplyFolderFilePermission(pstrFilePathAndName As String)
    'grants all permission to all accounts in the network security list to pstrFilePathAndName
    Try
      Dim pAccessControl As System.Security.AccessControl.FileSecurity, pAccessRule As System.Security.AccessControl.FileSystemAccessRule

      ' Each block re-reads the file's ACL, so a rule from a failed earlier block is never carried
      ' into a later write.
      pAccessControl = System.IO.File.GetAccessControl(pstrFilePathAndName)
      'associate the NETWORK SERVICE account to the file with the specified file access
      'first, NETWORK SERVICE ACCOUNT
      pAccessRule = New System.Security.AccessControl.FileSystemAccessRule("NETWORK SERVICE", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
      pAccessControl.AddAccessRule(pAccessRule)
      System.IO.File.SetAccessControl(pstrFilePathAndName, pAccessControl)
    Catch ex As Exception
    End Try

    Try
      Dim pAccessControl As System.Security.AccessControl.FileSecurity, pAccessRule As System.Security.AccessControl.FileSystemAccessRule

      pAccessControl = System.IO.File.GetAccessControl(pstrFilePathAndName)
      'associate the ASPNET account to the file with the specified file access
      'second, ASPNET ACCOUNT
      Environment.MachineName.ToString()
      ' ASPNET, IUSR and IIS_IUSRS are qualified with the local machine name, while NETWORK
      ' SERVICE is passed unqualified.
      pAccessRule = New System.Security.AccessControl.FileSystemAccessRule(Environment.MachineName.ToString & "\ASPNET", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
      pAccessControl.AddAccessRule(pAccessRule)

      System.IO.File.SetAccessControl(pstrFilePathAndName, pAccessControl)
    Catch ex As Exception
    End Try

    Try
      Dim pAccessControl As System.Security.AccessControl.FileSecurity, pAccessRule As System.Security.AccessControl.FileSystemAccessRule

      pAccessControl = System.IO.File.GetAccessControl(pstrFilePathAndName)
      'associate the IUSR account to the file with the specified file access
      'third, IUSR ACCOUNT
      Environment.MachineName.ToString()
      pAccessRule = New System.Security.AccessControl.FileSystemAccessRule(Environment.MachineName.ToString & "\IUSR", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
      pAccessControl.AddAccessRule(pAccessRule)

      System.IO.File.SetAccessControl(pstrFilePathAndName, pAccessControl)
    Catch ex As Exception
    End Try

    Try
      Dim pAccessControl As System.Security.AccessControl.FileSecurity, pAccessRule As System.Security.AccessControl.FileSystemAccessRule

      pAccessControl = System.IO.File.GetAccessControl(pstrFilePathAndName)
      'associate the IIS_IUSRS group to the file with the specified file access
      'fourth, IIS_IUSRS GROUP
      Environment.MachineName.ToString()
      pAccessRule = New System.Security.AccessControl.FileSystemAccessRule(Environment.MachineName.ToString & "\IIS_IUSRS", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
      pAccessControl.AddAccessRule(pAccessRule)

      System.IO.File.SetAccessControl(pstrFilePathAndName, pAccessControl)
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Grants FullControl on a folder to four accounts, each with two rules: one for the folder
  ''' itself and one inherit-only rule for its children.
  ''' </summary>
  Public Sub gp_ApplyFolderPermission(pdInfo As DirectoryInfo)
    Dim acl As DirectorySecurity

    ' The ACL is read once, outside any Try. Rules added in an earlier block stay in acl and are
    ' submitted again with each later SetAccessControl.
    acl = pdInfo.GetAccessControl

    Try
      'to the inheriting files and subfolders
      'this allows the new files and subfolders to inherit the permission too

      acl.AddAccessRule(New FileSystemAccessRule(Environment.MachineName.ToString & "\ASPNET", FileSystemRights.FullControl, AccessControlType.Allow))
      ' ContainerInherit with ObjectInherit and InheritOnly applies this rule to new subfolders
      ' and files, not to the folder itself.
      acl.AddAccessRule(New FileSystemAccessRule(Environment.MachineName.ToString & "\ASPNET", FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow))

      pdInfo.SetAccessControl(acl)
    Catch ex As Exception
    End Try

    Try
      acl.AddAccessRule(New FileSystemAccessRule("NETWORK SERVICE", FileSystemRights.FullControl, AccessControlType.Allow))
      acl.AddAccessRule(New FileSystemAccessRule("NETWORK SERVICE", FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow))

      pdInfo.SetAccessControl(acl)
    Catch ex As Exception
    End Try
    Try
      ' Unlike the file version, IUSR and IIS_IUSRS here are not qualified with the machine name.
      acl.AddAccessRule(New FileSystemAccessRule("IUSR", FileSystemRights.FullControl, AccessControlType.Allow))
      acl.AddAccessRule(New FileSystemAccessRule("IUSR", FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow))

      pdInfo.SetAccessControl(acl)
    Catch ex As Exception
    End Try

    Try
      acl.AddAccessRule(New FileSystemAccessRule("IIS_IUSRS", FileSystemRights.FullControl, AccessControlType.Allow))
      acl.AddAccessRule(New FileSystemAccessRule("IIS_IUSRS", FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow))

      pdInfo.SetAccessControl(acl)
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Returns the client IP, taken from the last X-Forwarded-For entry or from REMOTE_ADDR, or an
  ''' empty string when none can be found. ReverseDNS is resolved only for the emptiness check
  ''' before the return.
  ''' </summary>
  Public Function gf_GetClientIPAddress() As String
    Try
      Dim HostInfo As System.Net.IPHostEntry
      Dim ReverseDNS As String = ""
      Dim trueReverseProxyIP As String = ""

      Try
        HostInfo = System.Net.Dns.GetHostEntry(HttpContext.Current.Request.ServerVariables("REMOTE_HOST"))
        ReverseDNS = HostInfo.HostName.ToUpper
      Catch ex As Exception
      End Try

      'Return the IP address of the computer
      trueReverseProxyIP = HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")

      If Not String.IsNullOrEmpty(trueReverseProxyIP) Then
        Dim stripReverseProxy As String() = trueReverseProxyIP.Split(",")
        Dim lastReverseProxyIP As String = stripReverseProxy(stripReverseProxy.Length - 1) 'The last element in the array should be the proxy issued IP... normally
        trueReverseProxyIP = lastReverseProxyIP
      Else
        trueReverseProxyIP = HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
      End If

      ' Loopback, empty and any address containing ":" are replaced with the server's own address.
      ' A browser running on the server itself usually reports "::1", which takes this path.
      If trueReverseProxyIP = "127.0.0.1" OrElse String.IsNullOrEmpty(trueReverseProxyIP) OrElse trueReverseProxyIP.Contains(":") Then
        Dim HostName As String, ClientIPv4 As String, HostEntry As System.Net.IPHostEntry

        Try
          HostName = System.Net.Dns.GetHostName()
          ' Takes the first address the server's host name resolves to, which may be IPv6.
          ClientIPv4 = System.Net.Dns.GetHostAddresses(HostName).GetValue(0).ToString
          trueReverseProxyIP = ClientIPv4

          ' If that first address is IPv6, the first entry of the Dns.Resolve list for the same
          ' host is used instead. Any exception keeps whatever value trueReverseProxyIP held at
          ' that moment.
          HostEntry = System.Net.Dns.Resolve(HostName)
          Dim RemoteEndPoint As System.Net.IPAddress = Net.IPAddress.Parse(ClientIPv4)

          If RemoteEndPoint.AddressFamily.ToString = ProtocolFamily.InterNetworkV6.ToString Then
            trueReverseProxyIP = HostEntry.AddressList(0).ToString
          End If
        Catch ex As Exception
        End Try
      End If

      If String.IsNullOrEmpty(ReverseDNS) Then
        ReverseDNS = trueReverseProxyIP
      End If

      ' ReverseDNS was filled from the IP when empty, so the result is empty only when no IP was
      ' found.
      If String.IsNullOrEmpty(ReverseDNS) OrElse String.IsNullOrEmpty(trueReverseProxyIP) Then
        Return String.Empty
      Else
        Return trueReverseProxyIP
      End If

    Catch ex As Exception
      Return String.Empty
    End Try
  End Function

  ''' <summary>
  ''' Builds a DataView RowFilter that ORs a "LIKE '%text%'" test over all columns or over a
  ''' comma-separated list of names. Columns and fields "Name" (String) and "Amount" (Decimal) with
  ''' search "O'Neil" give "Name LIKE '%O''Neil%' OR  CONVERT(Amount, System.String) LIKE
  ''' '%O''Neil%'".
  ''' </summary>
  Public Function gf_GetDataViewRowFilterString(ByVal pDT As DataTable, ByVal pSearchString As String, ByVal pSearchAllFields As Boolean, ByVal pSearchFieldString As String) As String
    Dim DTCol As DataColumn
    Dim sFields As Array
    Dim FieldName As String

    'check input
    If pDT Is Nothing OrElse pSearchString = "" Then
      Return ""
    End If

    'quotes in the search text are doubled so that it stays a single string literal
    pSearchString = Replace(pSearchString, "'", "''")

    Dim sbFilterString As New StringBuilder()

    Try
      If pSearchAllFields Then
        For Each DTCol In pDT.Columns
          If sbFilterString.Length > 0 Then
            sbFilterString.Append(" OR ")
          End If

          If pDT.Columns(DTCol.ColumnName).DataType IsNot GetType(String) Then 'the "like" keyword in the dataview filter only accepts string fieldname
            sbFilterString.Append(" CONVERT(" & DTCol.ColumnName & ", System.String)")
            sbFilterString.Append(" LIKE '%" & pSearchString & "%'")
          Else
            sbFilterString.Append(DTCol.ColumnName & " LIKE '%" & pSearchString & "%'")
          End If
        Next
      Else
        sFields = Nothing
        ' An unknown or empty field name makes Columns(...) return Nothing, so the DataType access
        ' throws and the method returns "". An empty pSearchFieldString therefore gives "".
        sFields = pSearchFieldString.Split(",")

        If sFields IsNot Nothing AndAlso sFields.Length > 0 Then
          For Each FieldName In sFields
            If sbFilterString.Length > 0 Then
              sbFilterString.Append(" OR ")
            End If

            If pDT.Columns(FieldName.Trim).DataType IsNot GetType(String) Then 'the "like" keyword in the dataview filter only accepts string fieldname
              sbFilterString.Append(" CONVERT(" & FieldName.Trim & ",System.String)")
              sbFilterString.Append(" LIKE '%" & pSearchString & "%'")
            Else
              sbFilterString.Append(FieldName.Trim & " LIKE '%" & pSearchString & "%'")
            End If
          Next
        End If
      End If

      Return sbFilterString.ToString
    Catch ex As Exception
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Builds the same OR chain as plain SQL LIKE text, without CONVERT. In list mode the names are
  ''' not checked against pDT, which only has to be non-null. "Name, City" with "ab" gives "Name
  ''' LIKE '%ab%' OR City LIKE '%ab%'".
  ''' </summary>
  Public Function gf_GetSqlLIKESearchString(ByVal pDT As DataTable, ByVal pSearchString As String, ByVal pSearchAllFields As Boolean, ByVal pSearchFieldString As String) As String
    Dim DTCol As DataColumn
    Dim sFields As Array
    Dim FieldName As String

    'check input
    If pDT Is Nothing OrElse pSearchString = "" Then
      Return ""
    End If

    'quotes in the search text are doubled so that it stays a single string literal
    pSearchString = Replace(pSearchString, "'", "''")

    Dim sbFilterString As New StringBuilder()

    Try
      If pSearchAllFields Then
        For Each DTCol In pDT.Columns
          If sbFilterString.Length > 0 Then
            sbFilterString.Append(" OR ")
          End If

          sbFilterString.Append(DTCol.ColumnName & " LIKE '%" & pSearchString & "%'")
        Next
      Else
        sFields = Nothing
        sFields = pSearchFieldString.Split(",")

        If sFields IsNot Nothing AndAlso sFields.Length > 0 Then
          For Each FieldName In sFields
            If sbFilterString.Length > 0 Then
              sbFilterString.Append(" OR ")
            End If

            sbFilterString.Append(FieldName.Trim & " LIKE '%" & pSearchString & "%'")
          Next
        End If
      End If

      Return sbFilterString.ToString
    Catch ex As Exception
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Adds pSubmittedBy_SubmittedTo to the caller's array when it is missing and returns True, or
  ''' False on an error. The array is sorted in place first because BinarySearch needs sorted input,
  ''' so the caller also sees the new order.
  ''' </summary>
  Public Function gf_BuildListOfUsersForEmailAndNotification(ByRef UserList() As String, pSubmittedBy_SubmittedTo As String) As Boolean
    Try
      If UserList IsNot Nothing Then
        'add current owners user id to list if the value is not already in the list
        Array.Sort(UserList)
        ' Matching is case-sensitive. {"b","a"} plus "c" becomes {"a","b","c"}. Once a value is
        ' appended at the end, the array may no longer be sorted, and the next call sorts it
        ' again.
        If Array.BinarySearch(UserList, pSubmittedBy_SubmittedTo) < 0 Then
          'not found
          ReDim Preserve UserList(UserList.Length) 'preserve will increase the size of the array by one without losing the data in the current array
          UserList(UserList.Length - 1) = pSubmittedBy_SubmittedTo
        End If
      Else
        ' A Nothing list becomes a one-element array holding the value.
        ReDim UserList(0)
        UserList(0) = pSubmittedBy_SubmittedTo
      End If
    Catch ex As Exception
      Return False
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Counts the ancestors of an account by recursing up ParentAccountID, with one query per level.
  ''' For A with parent B, B with parent C and C with no parent, the call (A,B,0) goes to (B,C,1)
  ''' and then (C,"",2), which returns 2.
  ''' </summary>
  Public Function gf_GetAccountLevel(pAccountID As String, pParentAccountID As String, Optional pCurrentLevel As Integer = 0) As Integer
    If pParentAccountID = "" Then
      Return pCurrentLevel
    End If

    pCurrentLevel += 1

    Dim AccountID As String = pParentAccountID
    ' The next parent is looked up by the current parent's ID. A cycle in ParentAccountID never
    ' reaches an empty parent, so the recursion does not end.
    Dim ParentAccountID As String = gf_ExecuteQueryScalar("SELECT ParentAccountID FROM AccountList WHERE AccountID = '" & Replace(pParentAccountID, "'", "''") & "';", HttpContext.Current.Session("cnGlobal"))

    pCurrentLevel = gf_GetAccountLevel(AccountID, ParentAccountID, pCurrentLevel)

    Return pCurrentLevel
  End Function

  ''' <summary>
  ''' Returns True when no TimeEntry or ExpenseLog row carries the session's BRID GUID, and False
  ''' when one does or any error occurs.
  ''' </summary>
  Public Function gf_IsBRIDSessionReset(Optional pBRIDSessionName As String = "BR_SessionGUID") As Boolean
    Try
      Dim strSql As String = "", strExpenseSql As String = ""

      strSql = "SELECT COUNT(*) FROM TimeEntry WHERE BRID IS NOT NULL"
      strExpenseSql = "SELECT COUNT(*) FROM ExpenseLog WHERE BRID IS NOT NULL"

      Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
        ' Jet needs the {guid {...}} literal, while other providers compare BRID with a quoted
        ' "{...}" string.
        Case "JET"
          strSql &= " AND BRID = {guid {" & HttpContext.Current.Session(pBRIDSessionName).ToString & "}};"
          strExpenseSql &= " AND BRID = {guid {" & HttpContext.Current.Session(pBRIDSessionName).ToString & "}};"
        Case Else
          strSql &= " AND BRID = '{" & HttpContext.Current.Session(pBRIDSessionName).ToString() & "}';"
          strExpenseSql &= " AND BRID = '{" & HttpContext.Current.Session(pBRIDSessionName).ToString & "}';"
      End Select

      ' OrElse skips the ExpenseLog count when TimeEntry rows already match; each scalar result is
      ' converted late-bound for the "> 0" test.
      If gf_ExecuteQueryScalar(strSql, HttpContext.Current.Session("cnGlobal"), "") > 0 OrElse gf_ExecuteQueryScalar(strExpenseSql, HttpContext.Current.Session("cnGlobal"), "") > 0 Then
        Return False
      Else
        Return True
      End If
    Catch ex As Exception
      Return False
    End Try
  End Function

End Module
