' The product subscription check (BQTimeLock2015Net): BRINOMEXProductSubscription.ValidateProductSubscription.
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

End Class
