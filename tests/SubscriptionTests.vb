' The product subscription check (BQTimeLock2015Net): BRINOMEXProductSubscription.ValidateProductSubscription.
' The subscription server named in the code can't be reached from here, so the check takes its refusal path.
Public Class SubscriptionTests

    <Fact>
    Public Sub RefusesWithoutValidationInputs()
        Dim check As New BQTimeLock2015Net.BRINOMEXProductSubscription()
        check.SetCompanyName = "Test Company"
        check.SetProductCode = "BQWS2015E"

        Assert.False(check.ValidateProductSubscription())
        Assert.Equal("FAILED:VALIDATION INPUTS", check.GetSubscriptionValidationStatus)
        Assert.Contains("requires Company Name, Product Code and Connection String", check.GetSubscriptionValidationMessage)
    End Sub

    <Fact>
    Public Sub RefusesWhenServerCannotBeReachedTenDaysAfterLastValidation()
        Dim connect As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IO.Path.GetTempFileName()
        Using cn As New OleDbConnection(connect)
            cn.Open()
            For Each sql As String In {"CREATE TABLE Company (CoName TEXT, CoAddress TEXT, CoCity TEXT, CoState TEXT, CoPhone TEXT)",
                                       "INSERT INTO Company VALUES ('Test Company', '1 Main St', 'Town', 'ST', '555')",
                                       "CREATE TABLE BQLicense (ProductCode TEXT, LicKey TEXT, NumofUsers TEXT)",
                                       "CREATE TABLE BQSTable (ParamName TEXT, ParamValue TEXT)",
                                       "INSERT INTO BQSTable VALUES ('BQWS2015E_SVD-1', '" & Now.Date.AddDays(-11).Ticks & "')"}
                Using cmd As New OleDbCommand(sql, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using

        Dim check As New BQTimeLock2015Net.BRINOMEXProductSubscription("Test Company", "BQWS2015E", connect)
        Assert.False(check.ValidateProductSubscription())
        Assert.Equal("FAILED:EXCEEDED 10 DAYS", check.GetSubscriptionValidationStatus)
    End Sub

End Class
