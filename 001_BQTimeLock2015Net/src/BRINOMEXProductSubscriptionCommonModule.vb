Imports System.IO
Imports System.Net
Imports System.Data.OleDb

'Common routines of the product subscription check: URL encoding, the web request to the
'subscription server, date text, and the check's own settings in BQSTable.
Public Module BRINOMEXProductSubscriptionCommonModule

    Public Function gf_EncodeURL(ByVal pValue As String) As String
        Return Uri.EscapeDataString(pValue & "")
    End Function

    ''' <summary>
    ''' Sends the request and returns the body of the answer. Any failure (no name resolution,
    ''' no connection, timeout, an HTTP error) returns "Error : " and the reason.
    ''' </summary>
    Public Function gf_GenerateWebRequest(ByVal pURL As String, ByVal pPostData As String, ByVal pContentType As String, ByVal pMethod As String, _
                                          ByVal pUseProxy As Boolean, ByVal pProxyAddress As String, ByVal pProxyPort As Integer, _
                                          ByVal pProxyUserName As String, ByVal pProxyPassword As String, ByVal pProxyDomain As String, _
                                          ByVal pTimeout As Integer) As String
        Try
            Dim lRequest As HttpWebRequest = CType(WebRequest.Create(pURL), HttpWebRequest)
            lRequest.Method = pMethod
            lRequest.ContentType = pContentType
            lRequest.Timeout = pTimeout
            If pUseProxy Then
                lRequest.Proxy = New WebProxy(pProxyAddress, pProxyPort)
                If pProxyUserName <> "" Then lRequest.Proxy.Credentials = New NetworkCredential(pProxyUserName, pProxyPassword, pProxyDomain)
            End If

            If pPostData <> "" Then
                Dim lBytes As Byte() = Text.Encoding.UTF8.GetBytes(pPostData)
                lRequest.ContentLength = lBytes.Length
                Using lStream As Stream = lRequest.GetRequestStream()
                    lStream.Write(lBytes, 0, lBytes.Length)
                End Using
            End If

            Using lResponse As WebResponse = lRequest.GetResponse()
                Using lReader As New StreamReader(lResponse.GetResponseStream())
                    Return lReader.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception
            Return "Error : " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Turns a month/day/year date text into the short date text of the current culture.
    ''' </summary>
    Public Function gf_USDateStringToLocalDateString(ByVal pUSDateString As String) As String
        Return Date.Parse(pUSDateString, New Globalization.CultureInfo("en-US")).ToShortDateString()
    End Function

    ''' <summary>
    ''' Reads the setting AppName_KeyName from BQSTable; an empty value gives pDefault.
    ''' Every product keeps these settings in BQSTable. Errors are raised to the caller.
    ''' </summary>
    Public Function gf_GetBQSTableSetting(ByVal AppName As String, ByVal KeyName As String, ByVal pType As String, ByVal pDefault As String, ByVal pProductCode As String) As String
        Dim ls_Value As String

        BRINOMEXProductSubscriptionDataAccessModule.gp_cnGlobal(True)
        Using lcCmd As New OleDbCommand("SELECT ParamValue FROM BQSTable WHERE ParamName = ?;", BRINOMEXProductSubscriptionDataAccessModule.cnGlobal)
            lcCmd.Parameters.AddWithValue("ParamName", AppName & "_" & KeyName)
            ls_Value = lcCmd.ExecuteScalar() & ""
        End Using

        If ls_Value = "" Then ls_Value = pDefault
        Return ls_Value.Trim
    End Function

    ''' <summary>
    ''' Saves the setting AppName_KeyName in BQSTable: updates the row, or adds it when missing.
    ''' </summary>
    Public Sub gp_SaveBQSTableSetting(ByVal AppName As String, ByVal KeyName As String, ByVal pValue As String, ByVal pProductCode As String)
        Dim li_Rows As Integer

        BRINOMEXProductSubscriptionDataAccessModule.gp_cnGlobal(True)
        Using lcCmd As New OleDbCommand("UPDATE BQSTable SET ParamValue = ? WHERE ParamName = ?;", BRINOMEXProductSubscriptionDataAccessModule.cnGlobal)
            lcCmd.Parameters.AddWithValue("ParamValue", pValue)
            lcCmd.Parameters.AddWithValue("ParamName", AppName & "_" & KeyName)
            li_Rows = lcCmd.ExecuteNonQuery()
        End Using

        If li_Rows = 0 Then
            Using lcCmd As New OleDbCommand("INSERT INTO BQSTable (ParamName, ParamValue) VALUES (?, ?);", BRINOMEXProductSubscriptionDataAccessModule.cnGlobal)
                lcCmd.Parameters.AddWithValue("ParamName", AppName & "_" & KeyName)
                lcCmd.Parameters.AddWithValue("ParamValue", pValue)
                lcCmd.ExecuteNonQuery()
            End Using
        End If
    End Sub
End Module
