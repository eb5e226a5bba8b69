Imports Xunit

' The same shared modules called as the pages call them: an invoice's RF creditor reference
' (mdlGProc, stored with the invoice), and the text that WebSuite hands to the Report Center
' encrypted (mdlEncryption: selection formulas, formula values, invoice numbers).
Public Class CreditorReferenceAndEncryptionTests

    ''' <summary>An invoice number with letters gives the reference's true check digits, and a check
    ''' value below 10 keeps its two digits.</summary>
    <Fact>
    Public Sub AnInvoiceGetsAValidRFReference()
        Assert.Equal("RF16INV20260001", WebSuite.gf_GetRFNumber("INV20260001"))
        Assert.Equal("RF097", WebSuite.gf_GetRFNumber("7"))
    End Sub

    ''' <summary>A report selection with accented names reaches the Report Center as it was
    ''' written.</summary>
    <Fact>
    Public Sub AccentedTextReachesTheReportCenterWhole()
        Const lsFormula As String = "{Client.ClientCompany} = 'Café Müller'"
        Assert.Equal(lsFormula, WebSuite.DoDecryptSafeMode(WebSuite.DoEncryptSafeMode(lsFormula)))
    End Sub

End Class
