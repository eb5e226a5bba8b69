Imports System.Security.Cryptography
Imports System.Text

Public Module mdlEncryption

    ''' <summary>
    ''' A reversible character cipher driven by Action: "E" encrypts and any other value decrypts.
    ''' Encryption produces a two-hex-digit random seed followed by two hex digits per input
    ''' character. Each output byte depends on the key character at that position and on the
    ''' previous output byte, so identical inputs give different ciphertexts from call to call. The
    ''' doReverseCheck parameter is not read here.
    ''' </summary>
    Public Function gf_crypt(ByVal Action As String, ByVal Key As String, ByVal Src As String, Optional doReverseCheck As Boolean = True)
        Dim x As String = "", keyLen As Short, keyPos As Short = 0
        Dim dest As String = Src
        keyLen = Key.Length
        Dim factor2 As Short, z As Short, i As Short, decoded As Short

        If Action = "E" Then  'Encrypt the string

            Randomize()
            ' The random starting factor is saved as the first two hex characters, so decryption
            ' can recover it from the ciphertext itself.
            factor2 = (Rnd() * 10000) Mod 255 + 1
            x = Right("0" & Hex(factor2), 2)

            For i = 1 To Len(Src)
                ' Adds the running factor modulo 255, so a character whose sum reaches 255 wraps
                ' around. For example, code 65 plus factor 200 gives 265 Mod 255 = 10.
                z = (Asc(Mid(Src, i, 1)) + factor2) Mod 255

                ' The key position cycles from 1 to the key length and back. With a 3-character
                ' key, the positions run 1, 2, 3, 1, 2, and so on.
                If keyPos < keyLen Then
                    keyPos = keyPos + 1
                Else
                    keyPos = 1
                End If

                z = z Xor Asc(Mid(Key, keyPos, 1))

                x = x & Right("0" & Hex(z), 2)
                ' Chaining: the next character is offset by this output byte rather than by the
                ' original seed.
                factor2 = z
            Next i

        Else    '=============================================   'Decrypt the string

            ' Reads back the seed from the first hex pair. The loop then consumes the rest of the
            ' string two hex digits at a time, starting at position 3.
            factor2 = Val("&H" & Left(Src, 2))

            For i = 3 To Len(Src) Step 2
                z = Val("&H" & Trim(Mid(Src, i, 2)))

                If keyPos < keyLen Then
                    keyPos = keyPos + 1
                Else
                    keyPos = 1
                End If

                decoded = z Xor Asc(Mid(Key, keyPos, 1))

                ' This reverses the modulo-255 addition. For example, decoded 10 with factor 200
                ' gives 255 + 10 - 200 = 65, matching the encryption example.
                If (decoded <= factor2) Then
                    decoded = 255 + decoded - factor2
                Else
                    decoded = decoded - factor2
                End If

                x = x & Chr(decoded)
                ' Chaining uses the ciphertext byte z, not the decoded character, mirroring the
                ' encryption side.
                factor2 = z
            Next i

        End If

        gf_crypt = x
    End Function

    ''' <summary>
    ''' Decrypts with gf_crypt, then checks the result by encrypting it again with a fresh random
    ''' seed and decrypting that. A null input is treated as an empty string.
    ''' </summary>
    Public Function DoDecrypt(ByVal StringPassed As String) As String
        ' encrypted string has to be converted to a Binary array in pairs and stored, still pairwise Then
        ' converted to the original decrypted string
        ' calls function gf_crypt which is used for both encryption/decryption

        Dim workstr1 As String = ""
        Dim workstr As String = ""

        Dim counter As Integer = 0


        If StringPassed Is Nothing Then
            StringPassed = ""
        End If

        workstr = ""
        workstr1 = ""
        ' Decryption is deterministic, so workstr is the same on every pass; only the
        ' re-encryption changes. The loop makes up to 101 attempts.
        Do
            workstr = gf_crypt("D", "BRINOMEX", StringPassed)   'decrypt it
            workstr = workstr.Replace(ChrW(0), "")

            workstr1 = gf_crypt("E", "BRINOMEX", workstr)     'encrypt it again and check if it matches
            workstr1 = workstr1.Replace(ChrW(0), "")

            If workstr = gf_crypt("D", "BRINOMEX", workstr1) Then
                DoDecrypt = workstr
                Exit Do
            End If
            counter = counter + 1

        Loop While (counter <= 100)

        ' The decrypted text is returned whether or not any check passed.
        Return workstr


    End Function

    ''' <summary>
    ''' Encrypts with a random seed and keeps the first ciphertext that decrypts back to exactly the
    ''' input. NUL characters are removed from both strings before they are compared.
    ''' </summary>
    Public Function DoEncrypt(ByVal StringPassed As String) As String
        ' string to encrypt is passed in the argument, encrypted string is passed back
        ' calls function gf_crypt which is used for both encryption/decryption

        Dim workstr1 As String = ""
        Dim workstr As String = ""

        Dim counter As Integer = 0

        If StringPassed Is Nothing Then
            StringPassed = ""
        End If

        workstr = ""
        workstr1 = ""
        Do
            workstr1 = gf_crypt("E", "BRINOMEX", StringPassed)   'Encrypt it
            workstr1 = workstr1.Replace(ChrW(0), "")

            workstr = gf_crypt("D", "BRINOMEX", workstr1)      'decrypt it again and check if it matches
            workstr = workstr.Replace(ChrW(0), "")

            If workstr = StringPassed Then
                DoEncrypt = workstr1
                Exit Do
            End If

            ' The counter starts at 0 and the loop continues while it is at most 100, allowing 101
            ' attempts in all.
            counter = counter + 1

        Loop While (counter <= 100)

        ' If no attempt round-trips, the ciphertext from the last attempt is returned anyway.
        Return workstr1


    End Function


    ''' <summary>
    ''' Null or empty input returns "". Input longer than 92160 characters (90 × 1024) returns an
    ''' error message as an ordinary string instead of throwing, so callers must check for it.
    ''' </summary>
    Public Function DoEncryptSafeMode(strData As String) As String

        If Not String.IsNullOrEmpty(strData) Then
            If strData.Length > 92160 Then
                Return "Error. Data String too large. Keep within 90Kb."
            End If
        Else
            Return ""
        End If
        '' Add data length - this is neccessary as decrypt trims trailing non printable characters.
        Dim strDataLength As String
        ' Prefixes the data with its length as five zero-padded digits; for example, "abc" becomes
        ' "00003abc". The decrypt functions use this prefix to cut the result back to its original
        ' length.
        strDataLength = String.Format("{0,5:00000}", strData.Length)
        strData = strDataLength + Convert.ToString(strData)

        Return EncryptWithoutDataLength(strData)

    End Function
    ''' <summary>
    ''' Encodes the text as UTF-8, encrypts it with DES and returns Base64. Null, empty or
    ''' whitespace-only input returns an empty string. When called through DoEncryptSafeMode, the
    ''' 5-character prefix counts toward the 92160 limit.
    ''' </summary>
    Public Function EncryptWithoutDataLength(strData As String) As String
        Dim strEncryptedString As String
        strEncryptedString = String.Empty
        If Not String.IsNullOrWhiteSpace(strData) Then

            If strData.Length > 92160 Then
                Return "Error. Data String too large. Keep within 90Kb."
            End If

            Dim encoder As New UTF8Encoding()
            Dim byteSourceText As Byte() = New Byte(encoder.GetByteCount(strData) - 1) {}
            encoder.GetBytes(strData, 0, strData.Length, byteSourceText, 0)

            Dim des As New DESCryptoServiceProvider()

            Dim bytesReadBack As Byte() = System.Text.Encoding.ASCII.GetBytes("BQES2011")
            Dim byteKey As Byte() = System.Text.Encoding.ASCII.GetBytes("BQES2011")

            ' CreateEncryptor takes the key first and the IV second. DecryptWithoutDataLength must
            ' build its decryptor from the same two byte arrays, or stored values cannot be read
            ' back.
            Dim desEncrypt As ICryptoTransform = des.CreateEncryptor(bytesReadBack, byteKey)
            Dim csEncrypt As CryptoStream = Nothing

            Dim msTextInput As New System.IO.MemoryStream(byteSourceText)
            csEncrypt = New CryptoStream(msTextInput, desEncrypt, CryptoStreamMode.Read)
            Dim msEncrypt As New System.IO.MemoryStream()
            Dim iRead As Integer = 0
            Dim outBuffer As Byte() = New Byte(1023) {}
            ' The read-mode CryptoStream encrypts as it is read, and the final padded block comes
            ' out just before Read returns 0.
            Do
                iRead = csEncrypt.Read(outBuffer, 0, 1024)
                If iRead <> 0 Then msEncrypt.Write(outBuffer, 0, iRead)
            Loop While iRead > 0

            ' GetBuffer can be longer than the written data, so only Length bytes are encoded.
            If msEncrypt.Length <> 0 Then strEncryptedString = System.Convert.ToBase64String(msEncrypt.GetBuffer(), 0, System.Convert.ToInt32(msEncrypt.Length))

        End If
        Return strEncryptedString
    End Function

    ''' <summary>
    ''' Decrypts, then reads the first five characters as the original length and returns exactly
    ''' that many following characters. An empty decryption result returns "".
    ''' </summary>
    Public Function Decrypt(ByVal strData As String) As String

        Dim intLength As Integer
        Dim strDharma As String
        strDharma = DecryptWithoutDataLength(strData)
        If String.IsNullOrEmpty(strDharma) Then
            Return ""
        End If
        '' Get the length of the original string from the 1st 5 bytes and strip
        intLength = Convert.ToInt32(strDharma.Substring(0, 5))
        strDharma = strDharma.Substring(5, intLength)
        Return strDharma
    End Function

    ''' <summary>
    ''' Does the same as Decrypt but tests the input rather than the result for emptiness. A
    ''' whitespace-only input gives an empty decryption, so Substring(0, 5) throws.
    ''' </summary>
    Public Function DoDecryptSafeMode(ByVal strData As String) As String
        '' Get the length of the original string from the 1st 5 bytes and strip
        If Not String.IsNullOrEmpty(strData) Then
            Dim intLength As Integer
            Dim strDharma As String
            strDharma = DecryptWithoutDataLength(strData)

            intLength = Convert.ToInt32(strDharma.Substring(0, 5))
            strDharma = strDharma.Substring(5, intLength)
            Return strDharma
        Else
            Return ""
        End If
    End Function


    Public Function DecryptWithoutDataLength(strData As String) As String
        Dim strDecryptedString As String
        strDecryptedString = String.Empty

        If Not String.IsNullOrWhiteSpace(strData) Then
            Dim des As DESCryptoServiceProvider
            des = New DESCryptoServiceProvider()
            Dim desDecrypt As ICryptoTransform
            Dim bytesReadBack As Byte() = System.Text.Encoding.ASCII.GetBytes("BQES2011")
            Dim byteKey As Byte() = System.Text.Encoding.ASCII.GetBytes("BQES2011")
            desDecrypt = des.CreateDecryptor(bytesReadBack, byteKey)
            Dim csDecrypt As CryptoStream = Nothing

            Dim msTextInput As New System.IO.MemoryStream()
            csDecrypt = New CryptoStream(msTextInput, desDecrypt, CryptoStreamMode.Write)
            Dim byteiptArry As Byte() = New Byte(strData.Length - 1) {}
            ' Input that is not valid Base64 throws here. The array allocated on the line above is
            ' replaced by the decoded bytes.
            byteiptArry = Convert.FromBase64CharArray(strData.ToCharArray(), 0, strData.Length)

            Dim intReadPos As Long = 0
            Dim intWritePos As Long = strData.Length


            ' The whole decoded array is written in one pass, because the read position jumps to
            ' its length.
            While byteiptArry.Length > intReadPos
                csDecrypt.Write(byteiptArry, CInt(intReadPos), CInt(byteiptArry.Length - intReadPos))
                intReadPos = byteiptArry.Length
            End While
            ' FlushFinalBlock decrypts the last block and removes its padding. A wrong key or
            ' corrupted data usually throws here.
            csDecrypt.FlushFinalBlock()

            Dim encode As New System.Text.UTF8Encoding()

            strDecryptedString = encode.GetString(msTextInput.GetBuffer(), 0, CInt(msTextInput.Length))
        End If
        Return strDecryptedString
    End Function

    ''' <summary>
    ''' Round-trips a fixed text with quotes, punctuation and symbols through the safe-mode pair. It
    ''' returns True only on an exact match.
    ''' </summary>
    Public Function ValidateEncryptAlgo() As Boolean
        Dim cleartext As String = "THis IS Such A Funny Text With Lots of $'s and #'s INVOLVED. e ,.;'[]-0987654321`';'[]098765431qwereriorrororororod  jdsjdjdjd jdjdjdjdjdjdjjdjdjdjdddddd sjkfjs " & _
        "THis IS Such A Funny Text With Lots of $'s and #'s INVOLVED. e ,.;'[]-0987654321`';'[]098765431qwereriorrororororod  jdsjdjdjd jdjdjdjdjdjdjjdjdjdjdddddd sjkfjs %!@#$%^&*()<>?:'''\"""

        Dim encryptedTxt As String = DoEncryptSafeMode(cleartext)
        Dim decryptedTxt As String = DoDecryptSafeMode(encryptedTxt)

        If decryptedTxt.Equals(cleartext) Then
            Return True
        End If

        Return False

    End Function

End Module
