' Stored passwords go through mdlEncryption (WebSuite): what DoEncrypt writes, DoDecrypt reads back.
Public Class EncryptionTests

    <Fact>
    Public Sub PasswordSurvivesEncryptAndDecrypt()
        Dim stored As String = WebSuite.DoEncrypt("Pa55 word")
        Assert.NotEqual("Pa55 word", stored)
        Assert.Equal("Pa55 word", WebSuite.DoDecrypt(stored))
    End Sub

End Class
