Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Web.HttpServerUtility
Imports Microsoft.VisualBasic

Public Module mdlGEncryption
    ''' <summary>
    ''' Key for the character-chaining cipher that DoEncrypt and DoDecrypt pass to gf_crypt; its
    ''' characters are XORed in turn, wrapping back to the first after the last.
    ''' </summary>
    Private Const EncKey3 As String = "CHANGEKEY"
    ''' <summary>
    ''' Its ASCII bytes serve as both the DES key and the IV in EncryptWithoutDataLength and
    ''' DecryptWithoutDataLength, so any change makes earlier ciphertext unreadable.
    ''' </summary>
    Private Const EncKey As String = "CHANGEME" 'must be 8 ASCII characters
#Region "Encryption"

    ''' <summary>
    ''' Action "E" encrypts and any other value decrypts; the output is a hex string whose first two
    ''' digits hold a random seed, then two hex digits per source character, each chained to the
    ''' previous cipher byte.
    ''' </summary>
    Public Function gf_crypt(ByVal Action As String, ByVal Key As String, ByVal Src As String, Optional ByVal doReverseCheck As Boolean = True) As Object
        Dim Dest As String, r As Int16
        Dim c As Int16, C1 As Int16, n As Int16, i As Int16, l As Int16
        Dest$ = ""
        C1 = Key.Length
        If Action$ = "E" Then
            Dim Str1 = Src$
            Randomize()
            ' The seed changes on every call, so encrypting the same text twice gives different
            ' output.
            r = Rnd() * 10000 Mod 255 + 1
            Dest$ = Hex$(r).PadLeft(2, "0"c)
            For n = 1 To Len(Src$)
                ' Example: code 65 with r = 200 gives (65 + 200) Mod 255 = 10, and that 10 is then
                ' XORed with the key character.
                c = (Asc(Mid$(Src$, n, 1)) + r) Mod 255
                ' i starts at 0, so the first character uses key position 1, and the position
                ' wraps to 1 after reaching the key length.
                If i < C1 Then i += 1 Else i = 1
                c = c Xor Asc(Mid$(Key, i, 1))
                Dest$ = Dest$ & Hex$(c).PadLeft(2, "0"c)
                ' The cipher byte becomes the offset for the next character, which is what chains
                ' each character to its predecessor.
                r = c
            Next
        Else
            Dim Str1 = Src$
            ' Reads the two-digit seed written during encryption; the loop then steps over pairs
            ' from position 3.
            r = Val("&H" & Left$(Src$, 2))
            For n = 3 To Len(Src$) Step 2
                c = Val("&H" & Trim(Mid$(Src$, n, 2)))
                If i < C1 Then i = i + 1 Else i = 1
                l = c Xor Asc(Mid$(Key, i, 1))
                ' Undoes the Mod 255 addition: for l = 10 and r = 200 it gives 255 + 10 - 200 =
                ' 65, the original code.
                If l <= r Then
                    l = 255 + l - r
                Else
                    l = l - r
                End If
                Dest$ = Dest$ & Chr(l)
                r = c
            Next
        End If
        gf_crypt = Dest$
    End Function
    ''' <summary>
    ''' Decrypts, then re-encrypts with a fresh seed and decrypts again, accepting the text once
    ''' both decryptions agree; after 101 failed rounds it returns the last decryption anyway.
    ''' </summary>
    Public Function DoDecrypt(ByVal StringPassed As String) As String
        If StringPassed Is Nothing Then StringPassed = ""
        Dim strText As String = ""
        Dim strReversedCheck As String = ""
        Dim intCount As Int32 = 0

        Do
            strText = gf_crypt("D", EncKey3, StringPassed, True)
            ' NUL characters are removed before the round-trip comparison.
            strText = strText.Replace(Chr(0), "")
            strReversedCheck = gf_crypt("E", EncKey3, strText, True)
            strReversedCheck = strReversedCheck.Replace(Chr(0), "")
            If strText = gf_crypt("D", EncKey3, strReversedCheck, True) Then
                DoDecrypt = strText
                Exit Function
            End If
            intCount += 1
        Loop While (intCount <= 100)
        DoDecrypt = strText
    End Function
    ''' <summary>
    ''' Encrypts and decrypts the result, retrying with a new random seed until the round trip gives
    ''' back the input, for up to 101 attempts; the last ciphertext is returned even if none
    ''' matched.
    ''' </summary>
    Public Function DoEncrypt(ByVal StringPassed As String) As String
        If StringPassed Is Nothing Then StringPassed = ""

        Dim strText As String = ""
        Dim strReversedCheck As String = ""
        Dim intCount As Int32 = 0

        Do
            strReversedCheck = gf_crypt("E", EncKey3, StringPassed, True)
            strReversedCheck = strReversedCheck.Replace(Chr(0), "")
            strText = gf_crypt("D", EncKey3, strReversedCheck, True)
            strText = strText.Replace(Chr(0), "")

            If strText = StringPassed Then
                DoEncrypt = strReversedCheck
                Exit Function
            End If
            intCount += 1
        Loop While (intCount <= 100)
        DoEncrypt = strReversedCheck
    End Function


#End Region
#Region "Encryption Decryption"

    ''' <summary>
    ''' Null or empty input gives an empty string rather than ciphertext.
    ''' </summary>
    Public Function DoEncryptSafeMode(ByVal strData As String) As String
        If Not String.IsNullOrEmpty(strData) Then
            ' 92160 characters is 90 × 1024, which keeps the length within the five-digit prefix.
            If strData.Length > 92160 Then
                Throw New ArgumentException("Data String too large. Keep within 90Kb.")
            End If
            ' Zero-pads the length to five digits, so "abc" becomes "00003abc" before encryption.
            Dim dataLength = String.Format("{0,5:00000}", strData.Length)
            strData = dataLength & Convert.ToString(strData)
            Return EncryptWithoutDataLength(strData)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Encrypts the UTF-8 bytes of the string with DES and returns Base64; no length prefix is
    ''' added here.
    ''' </summary>
    Public Function EncryptWithoutDataLength(ByVal strData As String) As String 'no length

        If strData.Length > 92160 Then
            Throw New ArgumentException("Data String too large. Keep within 90Kb.")
        End If

        Dim encoder As New UTF8Encoding()
        Dim byteArray(encoder.GetByteCount(strData) - 1) As Byte
        encoder.GetBytes((strData), 0, strData.Length, byteArray, 0)

        Dim objDESProvider As New DESCryptoServiceProvider()
        Dim bytKey() As Byte
        Dim bytIV() As Byte
        bytKey = System.Text.Encoding.ASCII.GetBytes(EncKey)
        bytIV = System.Text.Encoding.ASCII.GetBytes(EncKey)
        Dim objCryptoTransform As ICryptoTransform = objDESProvider.CreateEncryptor(bytKey, bytIV)

        Dim objCipherStream As New System.IO.MemoryStream(byteArray)
        ' In Read mode the CryptoStream pulls plaintext from the memory stream and returns
        ' ciphertext, including the final padded block once the source is exhausted.
        Dim objCryptoStream As New CryptoStream(objCipherStream, objCryptoTransform, CryptoStreamMode.Read)

        Dim objOutputStream As New System.IO.MemoryStream()
        Dim intReadCount As Integer = 0
        Dim intReadBytes(1023) As Byte
        Do
            intReadCount = objCryptoStream.Read(intReadBytes, 0, 1024)
            If intReadCount <> 0 Then
                objOutputStream.Write(intReadBytes, 0, intReadCount)
            End If
        Loop While intReadCount > 0
        Dim strEncryptedData As String = String.Empty
        If objOutputStream.Length <> 0 Then
            ' GetBuffer can be larger than the data written, so only the first Length bytes are
            ' encoded.
            strEncryptedData = System.Convert.ToBase64String(objOutputStream.GetBuffer, 0, Convert.ToInt32(objOutputStream.Length))
        End If
        Return strEncryptedData

    End Function
    ''' <summary>
    ''' Same as DoDecryptSafeMode but without the empty-input check.
    ''' </summary>
    Public Function Decrypt(ByVal strData As String) As String
        Dim origDataLen As Integer
        Dim strOrigData As String = DecryptWithoutDataLength(strData)
        origDataLen = Convert.ToInt32(strOrigData.Substring(0, 5))
        ' Takes exactly the stated number of characters after the prefix: "00003abc" yields "abc".
        strOrigData = strOrigData.Substring(5, origDataLen)
        Return strOrigData
    End Function
    Public Function DoDecryptSafeMode(ByVal strData As String) As String
        If Not String.IsNullOrEmpty(strData) Then
            Dim origDataLen As Int32
            Dim strOrigData As String = DecryptWithoutDataLength(strData)
            origDataLen = Convert.ToInt32(strOrigData.Substring(0, 5))
            strOrigData = strOrigData.Substring(5, origDataLen)
            Return strOrigData
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Reverses EncryptWithoutDataLength: Base64-decodes, DES-decrypts with the same key and IV,
    ''' and reads the result as UTF-8.
    ''' </summary>
    Public Function DecryptWithoutDataLength(ByVal strData As String) As String 'no length
        Dim objDESProvider As New DESCryptoServiceProvider()
        Dim bytKey() As Byte
        Dim bytIV() As Byte
        bytKey = System.Text.Encoding.ASCII.GetBytes(EncKey)
        bytIV = System.Text.Encoding.ASCII.GetBytes(EncKey)
        Dim objCryptoTransform As ICryptoTransform = objDESProvider.CreateDecryptor(bytKey, bytIV)

        Dim objOutputStream As New System.IO.MemoryStream()

        Dim objCryptoStream As New CryptoStream(objOutputStream, objCryptoTransform, CryptoStreamMode.Write)

        Dim byteArray(strData.Length - 1) As Byte

        byteArray = System.Convert.FromBase64CharArray(strData.ToCharArray, 0, strData.Length)

        Dim intOffset As Int64
        Dim intByteLength As Int64
        intOffset = 0
        intByteLength = strData.Length
        ' The whole buffer is written in one pass; FlushFinalBlock strips the padding, and setting
        ' the offset to the full length ends the loop. Empty input skips the loop and returns an
        ' empty string.
        Do While byteArray.Length > intOffset
            objCryptoStream.Write(byteArray, intOffset, byteArray.Length - intOffset)
            objCryptoStream.FlushFinalBlock()
            intOffset = byteArray.Length

        Loop

        ' As with encryption, only the first Length bytes of the stream's buffer are decoded.
        Dim strDecryptedData As String = New UTF8Encoding().GetString(objOutputStream.GetBuffer, 0, objOutputStream.Length)
        Return strDecryptedData


    End Function
    ''' <summary>
    ''' Round-trips a fixed text with mixed letters, digits, punctuation and quotes through the
    ''' safe-mode pair and returns True only if it comes back unchanged.
    ''' </summary>
    Public Function ValidateEncryptAlgo() As Boolean
        Dim strData As String = "THis IS Such A Funny Text With Lots of $'s and #'s INVOLVED. e ,.;'[]-0987654321`';'[]098765431qwereriorrororororod  jdsjdjdjd jdjdjdjdjdjdjjdjdjdjdddddd sjkfjs THis IS Such A Funny Text With Lots of $'s and #'s INVOLVED. e ,.;'[]-0987654321`';'[]098765431qwereriorrororororod  jdsjdjdjd jdjdjdjdjdjdjjdjdjdjdddddd sjkfjs %!@#$%^&*()<>?:'''\"""

        Dim encrytptedString As String = DoEncryptSafeMode(strData)
        Dim decryptedString As String = DoDecryptSafeMode(encrytptedString)
        If decryptedString.Equals(strData) Then
            ValidateEncryptAlgo = True
        Else
            ValidateEncryptAlgo = False
        End If
    End Function
#End Region

End Module
