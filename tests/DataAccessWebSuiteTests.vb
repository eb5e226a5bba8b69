' Data jobs of WebSuite's own modules on Mono: the settings file through kernel32's INI calls
' (stubs/native), the company database made from the schema file and opened by gp_cnGlobal from
' those settings, and mdlGDataAccess's paging, scalar and keyed delete on it; the shipped schema
' opens a company and answers the code's own SELECTs from every area.
Public Class DataAccessWebSuiteTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder, which holds the settings file, the schema and the
    ''' company database.
    ''' </summary>
    Private ReadOnly _dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "ws" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _ini As String

    Public Sub New()
        IO.Directory.CreateDirectory(_dir)
        ' The settings file path, written with a backslash, is put in the session as
        ' gs_SettingPath; the modules find the settings file through that session value.
        _ini = _dir & "\Setting\BQWEBIS2015.ini"
        IO.Directory.CreateDirectory(IO.Path.Combine(_dir, "Setting"))
        ' The request, the response and an in-process session are built by hand, so code that
        ' reads HttpContext.Current.Session runs outside a web server.
        Dim ctx As New Web.HttpContext(New Web.HttpRequest("", "http://localhost/", ""), New Web.HttpResponse(New IO.StringWriter))
        Web.SessionState.SessionStateUtility.AddHttpSessionStateToContext(ctx, New Web.SessionState.HttpSessionStateContainer("t",
            New Web.SessionState.SessionStateItemCollection, New Web.HttpStaticObjectsCollection, 20, True,
            Web.HttpCookieMode.UseCookies, Web.SessionState.SessionStateMode.InProc, False))
        Web.HttpContext.Current = ctx
        ctx.Session("gs_SettingPath") = _ini
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Current is cleared before the folder is deleted, so no later test sees this test's
        ' session.
        Web.HttpContext.Current = Nothing
        IO.Directory.Delete(_dir, True)
    End Sub

    ''' <summary>A company file from a small schema, opened through the settings file.</summary>
    Private Function OpenCompany(ByVal schema As String) As OleDbConnection
        ' The schema is written into _dir, the folder passed as the last argument of
        ' gf_CreateAccessDatabase; a return of 0 means the database was made.
        IO.File.WriteAllText(IO.Path.Combine(_dir, "schema.sql"), schema)
        Dim ls_DBName As String = _dir & "\Data\Company.mdb"
        IO.Directory.CreateDirectory(IO.Path.Combine(_dir, "Data"))
        Assert.Equal(0, WebSuite.TimeLockRegLic.gf_CreateAccessDatabase("BQ2015", ls_DBName, Space(100), _dir))
        ' The provider, the database path and the encrypted product code must be in the settings
        ' file before gp_cnGlobal reads them.
        WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DataProvider", "JET", _ini)
        WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DBName", ls_DBName, _ini)
        WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "ProdCode", WebSuite.DoEncrypt("WS2015E"), _ini)
        WebSuite.mdlGDataAccess.gp_cnGlobal()
        ' gp_cnGlobal leaves its open connection in the session under "cnGlobal", and the tests
        ' take it from there.
        Return Web.HttpContext.Current.Session("cnGlobal")
    End Function

    <Fact>
    Public Sub SettingsAreWrittenAndReadBackThroughTheIniFile()
        ' A successful write returns nonzero.
        Assert.NotEqual(0, WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DBName", "C:\Data\Co.mdb", _ini))
        WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DataProvider", "JET", _ini)
        ' A second write to the same key replaces the first, so "SQL" is read back.
        WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DataProvider", "SQL", _ini)
        ' The section is found even when its name is given in lower case.
        Assert.Equal("SQL", WebSuite.TimeLockRegLic.ff_GetSettings("appsettings", "DataProvider", _ini))
        Assert.Equal("C:\Data\Co.mdb", WebSuite.TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DBName", _ini))
        ' A key that was never written reads as "", and so does any key of a file that doesn't
        ' exist.
        Assert.Equal("", WebSuite.TimeLockRegLic.ff_GetSettings("APPSETTINGS", "UID", _ini))
        Assert.Equal("", WebSuite.TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DBName", _dir & "\none.ini"))
    End Sub

    <Fact>
    Public Sub GetDataTableReturnsTheRequestedPage()
        Dim cn = OpenCompany("CREATE TABLE Client (ClientID TEXT); INSERT INTO Client VALUES ('A'),('B'),('C'),('D'),('E');")
        ' Pages count from 0: page 1 of size 2 starts at row 1 × 2 = 2, which gives C and D.
        Dim dt = WebSuite.mdlGDataAccess.gf_GetDataTable(cn, "SELECT ClientID FROM Client ORDER BY ClientID", 1, 2, 0)
        Assert.Equal({"C", "D"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ClientID"))))
        ' With the final True, the call with page size 1 and a third number of 3 returns three
        ' rows (E, D and C) from the TOP 4 query.
        dt = WebSuite.mdlGDataAccess.gf_GetDataTable(cn, "SELECT TOP 4 ClientID FROM Client ORDER BY ClientID DESC", 0, 1, 3, True)
        Assert.Equal({"E", "D", "C"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ClientID"))))
    End Sub

    ''' <summary>Page 400 of 100 rows (a start row above 32767) is read, not lost.</summary>
    <Fact>
    Public Sub APageStartingAboveRow32767IsRead()
        ' The recursive query fills Client with the numbers 1 to 40005.
        Dim cn = OpenCompany("CREATE TABLE Client (ClientID INTEGER); " &
            "WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 40005) INSERT INTO Client SELECT i FROM n;")
        ' Page 400 of size 100 starts at row 400 × 100 = 40000, which is past 32767; only the rows
        ' 40001 to 40005 remain there, so five rows come back.
        Dim dt = WebSuite.mdlGDataAccess.gf_GetDataTable(cn, "SELECT ClientID FROM Client ORDER BY ClientID", 400, 100, 0)
        Assert.Equal({40001, 40002, 40003, 40004, 40005}, dt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ClientID"))))
    End Sub

    <Fact>
    Public Sub ScalarOfNoRowsIsEmptyOrZero()
        Dim cn = OpenCompany("CREATE TABLE Client (ClientID TEXT, Rate DOUBLE);")
        ' With no rows, the result is String.Empty by default; with the type "Double", Max over no
        ' rows gives 0.0.
        Assert.Equal(String.Empty, WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ClientID FROM Client", cn))
        Assert.Equal(0.0, WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Max(Rate) FROM Client", cn, "Double"))
    End Sub

    <Fact>
    Public Sub DeleteRecordByGuidRemovesOnlyThatRow()
        Dim keep = Guid.NewGuid(), gone = Guid.NewGuid()
        Dim cn = OpenCompany("CREATE TABLE TimeEntry (TEID GUID, TEMemo TEXT);")
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(cn, "INSERT INTO TimeEntry VALUES ({guid {" & keep.ToString() & "}}, 'k')")
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(cn, "INSERT INTO TimeEntry VALUES ({guid {" & gone.ToString() & "}}, 'g')")
        ' A GUID key passed as text with the field type "GUID" deletes its row and returns 0 as a
        ' Short.
        Assert.Equal(0S, WebSuite.mdlGDataAccess.gf_DeleteRecord(gone.ToString(), "GUID", "TEID", "TimeEntry", "JET", cn))
        Assert.Equal("k", WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar("SELECT TEMemo FROM TimeEntry", cn))
        ' With the type "Int", the count of the one kept row compares equal to 1.0.
        Assert.Equal(1.0, WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Count(*) FROM TimeEntry", cn, "Int"))
    End Sub

    ' A field type other than "GUID" or "Integer" deletes nothing: no DELETE without a WHERE.
    <Fact>
    Public Sub DeleteRecordOfAnotherFieldTypeKeepsEveryRow()
        Dim cn = OpenCompany("CREATE TABLE Client (ClientID TEXT); INSERT INTO Client VALUES ('A'),('B');")
        ' The return is 1, and the count stays 2.
        Assert.Equal(1S, WebSuite.mdlGDataAccess.gf_DeleteRecord("A", "Text", "ClientID", "Client", "JET", cn))
        Assert.Equal(2.0, WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Count(*) FROM Client", cn, "Int"))
    End Sub

    ' An employee with no stored rights for a module (not 0) gets that module's default flags whole.
    <Fact>
    Public Sub DefaultRightsOfAModuleKeepTheirFirstFlag()
        Dim cn = OpenCompany("CREATE TABLE SecurityTable (ModuleID INTEGER, EmployeeID TEXT, Settings TEXT);")
        ' SecurityTable is empty, so all 22 flags of module 8 come from its defaults, the first
        ' flag included.
        Assert.Equal("1|1|1|1|1|1|1|1|1|1|1|1|1|0|1|1|1|1|1|1|1|0|", WebSuite.mdlGProc.gf_GetSecuritySettings(8, "E1", cn))
    End Sub

    ''' <summary>The schema that WebSuite ships (004_WebSuite/site/App_Data/schema.sql).</summary>
    Private Shared Function ShippedSchema() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        ' Each pass drops the last folder from the path, so the search climbs from the test's base
        ' directory until it finds the shipped schema.
        Do Until IO.File.Exists(IO.Path.Combine(dir, "004_WebSuite", "site", "App_Data", "schema.sql"))
            dir = IO.Path.GetDirectoryName(dir.TrimEnd(IO.Path.DirectorySeparatorChar))
        Loop
        Return IO.File.ReadAllText(IO.Path.Combine(dir, "004_WebSuite", "site", "App_Data", "schema.sql"))
    End Function

    ' What gf_LoginValidateCode reads for the administrator: the version, the web user count for the
    ' product code that the settings file carries, and the password kept in module 0 of SecurityTable.
    <Fact>
    Public Sub AdministratorOpensTheCompany()
        Dim cn = OpenCompany(ShippedSchema())
        ' The shipped schema carries version "16.00" in Miscellaneous.
        Assert.Equal("16.00", WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Miscellaneous.VersionNum FROM Miscellaneous;", cn))
        ' The product code here is the plain value whose encrypted form OpenCompany wrote to
        ' ProdCode; the shipped data has one web user for it.
        Assert.Equal("1", WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar("SELECT COUNT(*) FROM WebUsers WHERE  WebUsers.ProductID = 'WS2015E';", cn))
        Dim settings As String = WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Settings FROM SecurityTable WHERE ModuleID=0 AND EmployeeID='SUPERVISOR';", cn)
        ' In module 0 the text before the first "|" is the encrypted password, and it decrypts to
        ' "supervisor".
        Assert.Equal("supervisor", WebSuite.DoDecrypt(settings.Substring(0, settings.IndexOf("|"))))
    End Sub

    ' SELECTs of the time entry, expense, invoice, payment, client, employee and account screens.
    <Fact>
    Public Sub CodeSelectsFromEveryAreaRun()
        Dim selects() As String = {
            "SELECT TEID, TEDate, TimeEntry.ProjectID, TimeEntry.EmployeeID, ActivityID, aHours, TEHours, TEDescription, TimeEntry.ProjectName, TEBill, TEPosted, TEBillStatus, TEMemoExists,CreatedOn,TransactionID,ApprovalStatus FROM TimeEntry INNER JOIN Project ON TimeEntry.ProjectID=Project.ProjectID",
            "SELECT ELID, ELDate, ProjectID, EmployeeID, ExpID, ELUnits, ELCost, ELDescription, ELChgAmt, ELBillable, ELPosted, ELBilled, ELMemoFlag, ExpenseLog.VendorBillID, ExpenseLog.CreatedOn,ExpenseLog.ApprovalStatus,VendorBill.IsSystem FROM ExpenseLog LEFT JOIN VendorBill ON VendorBill.VendorBillID = ExpenseLog.VendorBillID ;",
            "SELECT COUNT(ExpenseLog.ExpID) FROM (ExpenseLog INNER JOIN Project ON  ExpenseLog.ProjectID = Project.ProjectID) INNER JOIN TransactionTable ON ExpenseLog.TransactionID=TransactionTable.TransactionID ",
            "SELECT DISTINCT TransactionTable.ClientID FROM (TransactionTable INNER JOIN Project ON TransactionTable.ProjectID=Project.ProjectID) INNER JOIN Client ON Client.ClientID=TransactionTable.ClientID  ",
            "SELECT TransactionID, PayId, TransactionInvBillAmt, TransactionPayAmtApplied, TransactionInvNum FROM TransactionTable WHERE (IsDraft=0 OR IsDraft IS NULL)",
            "SELECT  TransactionID,PayID  FROM TransactionTable TT LEFT JOIN ARTransactionDetails AR ON TT.TransactionID=AR.LinkedRecordID WHERE AR.TransactionDetailID IS NULL;",
            "SELECT PayID, PayMethod, PayDate FROM Payment;",
            "SELECT Client.ClientID,Client.ClientCompany,Client.ClientFName,Client.ClientLName, Client.Status,Client.EmployeeID FROM Client ",
            "SELECT Client.EmployeeID FROM Client LEFT JOIN ClientContact ON Client.ClientID=ClientContact.ClientID where ClientContact.CliConID='x'",
            "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,0 AS SEL FROM Employee WHERE (IsSub = -1  or IsSub Is NULL) ",
            "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmployeeID='SUPERVISOR'",
            "SELECT AccountTypeName FROM AccountList INNER JOIN AccountTypeList ON AccountTypeList.AccountTypeID=AccountList.AccountTypeID WHERE AccountID='x'",
            "SELECT CurrencyMultiplier.CurrencySymbol FROM Company INNER JOIN CurrencyMultiplier ON Company.CurrencyID = CurrencyMultiplier.CurrencyID;"}
        Dim cn = OpenCompany(ShippedSchema())
        ' Each SELECT is run with zero page arguments and True; the test passes when a DataTable
        ' comes back, whatever its rows.
        For Each sql As String In selects
            Assert.NotNull(WebSuite.mdlGDataAccess.gf_GetDataTable(cn, sql, 0, 0, 0, True))
        Next
    End Sub

End Class
