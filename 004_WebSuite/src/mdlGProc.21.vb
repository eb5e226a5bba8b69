Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Security
Imports System.Data
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports System.Globalization
Imports System.Threading
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports Jayrock.Json.Conversion
Imports System.ComponentModel
Imports System.Text
Imports System.Reflection
Imports System.Security.Cryptography

Partial Public Module mdlGProc

#Region " GLOBAL CONSTANTS "


    



#End Region

#Region "Attachment Types"

    'Changes here should be applied to properties too

#End Region

#Region "Workflow Constants"


#End Region










    Public Function DoEncryptSafeMode(ByVal strData As String) As String
        'Calculate the length of the data being encrypted
        If strData.Length > 92160 Then
            Return "Error. Data String too large. Keep within 90Kb."
        End If

        Dim strDataLength As String
        strDataLength = String.Format("{0,5:00000}", strData.Length)
        strData = strDataLength & Convert.ToString(strData)

        Return EncryptWithoutDataLength(strData)
    End Function

    Public Function EncryptWithoutDataLength(ByVal strData As String) As String
        Dim strReturnValue As String = String.Empty
        If String.IsNullOrWhiteSpace(strData) = False Then
            If strData.Length > 92160 Then
                Return "Error. Data String too large. Keep within 90Kb."
            End If


            Dim InputData(strData.Length - 1) As Byte
            Dim aEncoding As New ASCIIEncoding
            aEncoding.GetBytes(strData, 0, strData.Length, InputData, 0)
            Dim desEncrypt As New System.Security.Cryptography.DESCryptoServiceProvider
            Dim encryptKey() As Byte
            encryptKey = System.Text.Encoding.ASCII.GetBytes("CHANGEME")

            Dim encryptInitializationVector() As Byte
            encryptInitializationVector = System.Text.Encoding.ASCII.GetBytes("CHANGEME")
            Dim encryptor As System.Security.Cryptography.ICryptoTransform
            encryptor = desEncrypt.CreateEncryptor(encryptKey, encryptInitializationVector)
            Dim encryptMemoryStream As New MemoryStream(InputData)
            Dim encryptCryptoStream As New System.Security.Cryptography.CryptoStream(encryptMemoryStream, encryptor, System.Security.Cryptography.CryptoStreamMode.Read)
            Dim outputMemoryStream As New System.IO.MemoryStream

            Dim iBytesRead As Integer = 0
            Dim byteData(1023) As Byte
            Do
                iBytesRead = encryptCryptoStream.Read(byteData, 0, 1024)
                If iBytesRead = 0 Then
                    Exit Do
                End If
                outputMemoryStream.Write(byteData, 0, iBytesRead)
            Loop While iBytesRead > 0
            If outputMemoryStream.Length = 0 Then
                Return strReturnValue
            End If
            strReturnValue = Convert.ToBase64String(outputMemoryStream.GetBuffer(), 0, Convert.ToInt32(outputMemoryStream.Length))
        End If
        Return strReturnValue
    End Function

    Public Function Decrypt(ByVal strData As String) As String

        Dim strDataLength As String
        Dim DataLength As Integer
        Dim decryptedmsg As String


        decryptedmsg = DecryptWithoutDataLength(strData)    'Decrypt the encrypted message
        strDataLength = decryptedmsg.Substring(0, 5)
        DataLength = Convert.ToInt32(strDataLength)
        strData = decryptedmsg.Substring(5, DataLength)    'Obtain the original message from the string
        Return strData
    End Function

    Public Function DoDecryptSafeMode(ByVal strData As String) As String
        Dim strReturnValue As String = ""
        Dim strDataLength As String
        Dim DataLength As Integer
        Dim decryptedmsg As String
        If String.IsNullOrWhiteSpace(strData) = False Then


            decryptedmsg = DecryptWithoutDataLength(strData)    'Decrypt the encrypted message
            If decryptedmsg.Length > 4 Then
                strDataLength = decryptedmsg.Substring(0, 5)

                DataLength = Convert.ToInt32(strDataLength)
                strReturnValue = decryptedmsg.Substring(5, DataLength)    'Obtain the original message from the string
            Else
                strReturnValue = ""
            End If
        End If
        Return strReturnValue
    End Function

    Public Function DecryptWithoutDataLength(ByVal strData As String) As String
        Dim strReturnValue As String = ""
        If String.IsNullOrWhiteSpace(strData) Then
            Return strReturnValue
        End If

        Dim desDecrypt As New System.Security.Cryptography.DESCryptoServiceProvider
        Dim decryptKey() As Byte
        Dim decryptInitializationVector() As Byte
        Dim atransform As System.Security.Cryptography.ICryptoTransform
        decryptKey = System.Text.Encoding.ASCII.GetBytes("CHANGEME")
        decryptInitializationVector = System.Text.Encoding.ASCII.GetBytes("CHANGEME")
        atransform = desDecrypt.CreateDecryptor(decryptKey, decryptInitializationVector)
        Dim decryptMemorystream As New MemoryStream()
        Dim decryptCryptoStream As New System.Security.Cryptography.CryptoStream(decryptMemorystream, atransform, System.Security.Cryptography.CryptoStreamMode.Write)
        Dim decryptedbytes(strData.Length - 1) As Byte
        decryptedbytes = Convert.FromBase64CharArray(strData.ToCharArray(), 0, strData.Length)
        Dim index As Long = 0
        Dim len As Long = strData.Length
        While decryptedbytes.Length > index

            decryptCryptoStream.Write(decryptedbytes, CInt(index), CInt(decryptedbytes.Length - index))
            index = decryptMemorystream.Length
        End While
        strReturnValue = New ASCIIEncoding().GetString(decryptMemorystream.GetBuffer(), 0, CInt(decryptMemorystream.Length))
        Return strReturnValue
    End Function

    Public Function ValidateEncryptAlgo() As Boolean
        Dim str1, str2, str3 As String
        str1 = "THis IS Such A Funny Text With Lots of $'s and #'s INVOLVED. e ,.;'[]-0987654321`';'[]098765431qwereriorrororororod  jdsjdjdjd jdjdjdjdjdjdjjdjdjdjdddddd sjkfjs THis IS Such A Funny Text With Lots of $'s and #'s INVOLVED. e ,.;'[]-0987654321`';'[]098765431qwereriorrororororod  jdsjdjdjd jdjdjdjdjdjdjjdjdjdjdddddd sjkfjs %!@#$%^&*()<>?:'''\"""
        str2 = DoEncryptSafeMode(str1)
        str3 = DoDecryptSafeMode(str2)
        If str3.Equals(str1) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function gf_CurrentAppURL() As String
        Dim strReturnValue As String = ""
        Dim pRequest As HttpRequest = HttpContext.Current.Request
        Dim appvirtualPath As String
        appvirtualPath = HttpRuntime.AppDomainAppVirtualPath
        If String.IsNullOrWhiteSpace(appvirtualPath) Then
            appvirtualPath = appvirtualPath & "/"
        End If
        strReturnValue = String.Format("{0}://{1}{2}", pRequest.Url.Scheme, pRequest.Url.Authority, appvirtualPath)

        Return strReturnValue
    End Function

    Public Function ff_AppendNextIncrementToString(ByVal pParamString As String) As Object
        Dim strNumber As String = ""
        Dim blnFound As Boolean = False
        Dim strReturnString As String
        Dim strReverseString() As Char
        strReverseString = StrReverse(pParamString).ToCharArray()
        strReturnString = StrReverse(pParamString)
        For Each strChar As Char In strReverseString
            If IsNumeric(strChar) Then
                strNumber = strNumber & strChar
                blnFound = True
                strReturnString = strReturnString.Remove(0, 1)
            Else
                If blnFound Then
                    Exit For
                Else
                    Exit For
                End If
            End If
        Next
        If strNumber = "" Then
            strNumber = "0"
        End If
        strNumber = CStr(Short.Parse(StrReverse(strNumber)) + 1)
        Return StrReverse(strReturnString) & strNumber
    End Function

End Module
