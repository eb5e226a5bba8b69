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

    ''' <summary>
    ''' Increments the trailing run of digits and keeps its width. "INV009" reverses to "900VNI";
    ''' the digits "900" are taken off the front and reversed back to "009"; 9+1 gives "10", which
    ''' is padded to "010", so the result is "INV010". "ABC" has no trailing digits and becomes
    ''' "ABC1". "99" becomes "100", because padding never shortens.
    ''' </summary>
    Public Function ff_AppendNextIncrementToString(ByVal pParamString As String) As Object
        Dim strNumber As String = ""
        Dim blnFound As Boolean = False
        Dim strReturnString As String
        Dim strReverseString() As Char
        strReverseString = StrReverse(pParamString).ToCharArray()
        strReturnString = StrReverse(pParamString)
        ' Both branches leave at the first non-digit, so only the final digits of the original
        ' string count. "A1B" keeps its "1" as text and becomes "A1B1".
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
        strNumber = StrReverse(strNumber)
        strNumber = (Decimal.Parse(strNumber, CultureInfo.InvariantCulture) + 1).ToString(CultureInfo.InvariantCulture).PadLeft(strNumber.Length, "0"c)
        Return StrReverse(strReturnString) & strNumber
    End Function

End Module
