' Data access on a SQLite company file opened with a JET connection string (stubs/OleDb.vb): the
' project's own BQAccounting (MeldaZa) reads its settings and follows AP links with the Access SQL
' of its JET branch.
Public Class DataAccessTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own uniquely named company
    ''' file, made in the constructor and removed in Dispose.
    ''' </summary>
    Private ReadOnly _file As String = IO.Path.Combine(IO.Path.GetTempPath(), "da" & Guid.NewGuid().ToString("N") & ".mdb")
    Private ReadOnly _cn As OleDbConnection
    Private ReadOnly _acc As New MeldaZa.BQAccounting.BQAccounting

    Public Sub New()
        IO.File.WriteAllBytes(_file, New Byte() {})
        ' The temp path's forward slashes become backslashes before it goes into the JET Data
        ' Source; the file was created empty on the line above so that there is a file to open.
        _cn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & _file.Replace("/", "\") & ";Jet OLEDB:Database Password=")
        _cn.Open()
        _acc.Connection = _cn
        ' "JET" makes BQAccounting take its Access SQL branch, which is the branch these tests
        ' exercise.
        _acc.DataProvider = "JET"
        ' BQSTable holds one value padded with spaces and one empty value, which the settings test
        ' reads back; the other tables carry only the columns that the AP link lookup touches.
        For Each ls_SQL In {
            "CREATE TABLE BQSTable (ParamName TEXT, ParamValue TEXT)",
            "INSERT INTO BQSTable VALUES ('AP_SYSTEM_DEFAULT_ACC_ACCOUNTSPAYABLE', ' 21000 '), ('AP_EMPTY', '')",
            "CREATE TABLE VendorBill (VendorBillID GUID, BillNumber TEXT)",
            "CREATE TABLE TimeExpense (TEID GUID, VendorBillID GUID)",
            "CREATE TABLE APTransactionDetails (APTransactionID INTEGER, VendorBillID GUID, TransactionType INTEGER)",
            "CREATE TABLE APTransactionTable (APTransactionID INTEGER, Ref TEXT)",
            "CREATE TABLE TimeEntry (TEID GUID, APTransactionID INTEGER)",
            "CREATE TABLE ExpenseLog (ELID GUID, APTransactionID INTEGER)"}
            Call New OleDbCommand(ls_SQL, _cn).ExecuteNonQuery()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The connection is closed before the file is deleted.
        _cn.Close()
        IO.File.Delete(_file)
    End Sub

    <Fact>
    Public Sub SettingsComeFromBQSTableTrimmedWithDefaultWhenEmpty()
        ' The section and the name join with an underscore to give the stored ParamName, and '
        ' 21000 ' comes back trimmed; an empty value and a missing row both fall back to the
        ' default "20000".
        Assert.Equal("21000", _acc.gf_GetSettings("AP", "SYSTEM_DEFAULT_ACC_ACCOUNTSPAYABLE", "String", "20000"))
        Assert.Equal("20000", _acc.gf_GetSettings("AP", "EMPTY", "String", "20000"))
        Assert.Equal("20000", _acc.gf_GetSettings("AP", "MISSING", "String", "20000"))
    End Sub

    <Fact>
    Public Sub ScalarOfNoRowsIsEmptyOrZeroForNumbers()
        Dim ls_SQL As String = "SELECT ParamValue FROM BQSTable WHERE ParamName = 'MISSING'"
        ' With no rows the result is "", and with the third argument True it is "0".
        Assert.Equal("", _acc.gf_ExecuteQueryScalar(ls_SQL))
        Assert.Equal("0", _acc.gf_ExecuteQueryScalar(ls_SQL, Nothing, True))
    End Sub

    <Fact>
    Public Sub EntryOnAPaidBillIsLinkedWithItsBillNumber()
        Dim billID = Guid.NewGuid(), paidTEID = Guid.NewGuid()
        Dim cmd As New OleDbCommand("INSERT INTO VendorBill VALUES (?, 'B-7')", _cn)
        cmd.Parameters.Add("@ID", OleDbType.Guid).Value = billID
        cmd.ExecuteNonQuery()
        ' The entry's TEID goes in as a {guid {...}} literal, and the bill's ID goes in as a
        ' parameter; the APTransactionDetails row of type 1 then ties transaction 1 to that bill.
        cmd = New OleDbCommand("INSERT INTO TimeExpense VALUES ({guid {" & paidTEID.ToString() & "}}, ?)", _cn)
        cmd.Parameters.AddWithValue("@Bill", billID)
        cmd.ExecuteNonQuery()
        cmd = New OleDbCommand("INSERT INTO APTransactionDetails VALUES (1, '" & billID.ToString() & "', 1)", _cn)
        cmd.ExecuteNonQuery()

        Dim ls_Bill As String = "", ls_Check As String = ""
        ' The bill number comes back through the second argument.
        Assert.True(_acc.IsLinkedToPaidAP(paidTEID.ToString(), ls_Bill, ls_Check))
        Assert.Equal("B-7", ls_Bill)
        ' This is cleared so the next assertion shows that an unlinked entry writes nothing into
        ' it.
        ls_Bill = ""
        Assert.False(_acc.IsLinkedToPaidAP(Guid.NewGuid().ToString(), ls_Bill, ls_Check))
        Assert.Equal("", ls_Bill)
    End Sub

End Class
