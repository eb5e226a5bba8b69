' The company database schema that WebSuite ships (004_WebSuite/site/App_Data/schema.sql): a database
' made from it opens a company and answers the code's own SELECTs. mdlGDataAccess and the OleDb
' stand-in are not in the build yet, so the statements (the JET forms, copied from the files) run
' through Mono.Data.Sqlite here.
Public Class SchemaTests

    Private Shared Function NewCompany() As Mono.Data.Sqlite.SqliteConnection
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.File.Exists(IO.Path.Combine(dir, "004_WebSuite", "site", "App_Data", "schema.sql"))
            dir = IO.Path.GetDirectoryName(dir.TrimEnd(IO.Path.DirectorySeparatorChar))
        Loop
        Dim cn As New Mono.Data.Sqlite.SqliteConnection("Data Source=:memory:")
        cn.Open()
        Using cmd As Mono.Data.Sqlite.SqliteCommand = cn.CreateCommand()
            cmd.CommandText = IO.File.ReadAllText(IO.Path.Combine(dir, "004_WebSuite", "site", "App_Data", "schema.sql"))
            cmd.ExecuteNonQuery()
        End Using
        Return cn
    End Function

    Private Shared Function Scalar(cn As Mono.Data.Sqlite.SqliteConnection, sql As String) As Object
        Using cmd As Mono.Data.Sqlite.SqliteCommand = cn.CreateCommand()
            cmd.CommandText = sql
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ' What gf_LoginValidateCode reads for the administrator: the version, the web user count for the
    ' product code that the settings file carries, and the password kept in module 0 of SecurityTable.
    <Fact>
    Public Sub AdministratorOpensTheCompany()
        Using cn As Mono.Data.Sqlite.SqliteConnection = NewCompany()
            Assert.Equal("16.00", Scalar(cn, "SELECT Miscellaneous.VersionNum FROM Miscellaneous;"))
            Assert.Equal(1L, Scalar(cn, "SELECT COUNT(*) FROM WebUsers WHERE  WebUsers.ProductID = 'WS2015E';"))
            Dim settings As String = Scalar(cn, "SELECT Settings FROM SecurityTable WHERE ModuleID=0 AND EmployeeID='SUPERVISOR';")
            Assert.Equal("supervisor", WebSuite.DoDecrypt(settings.Substring(0, settings.IndexOf("|"))))
        End Using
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
        Using cn As Mono.Data.Sqlite.SqliteConnection = NewCompany()
            For Each sql As String In selects
                Using cmd As Mono.Data.Sqlite.SqliteCommand = cn.CreateCommand()
                    cmd.CommandText = sql
                    Using rd As Mono.Data.Sqlite.SqliteDataReader = cmd.ExecuteReader()
                        Do While rd.Read()
                        Loop
                    End Using
                End Using
            Next
        End Using
    End Sub

End Class
