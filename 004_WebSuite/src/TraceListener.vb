Imports Microsoft.Exchange.WebServices.Data
Imports System.IO
Imports System.Xml

Friend Class TraceListener
    Implements ITraceListener

    Public Sub Trace(ByVal traceType As String, ByVal traceMessage As String) Implements ITraceListener.Trace
    End Sub

    ''' <summary>
    ''' fileName is a base name that gets an extension, e.g. "run1" becomes "run1.xml" or
    ''' "run1.txt".
    ''' </summary>
    Private Sub CreateXMLTextFile(ByVal fileName As String, ByVal traceContent As String)
        'If traceContent is valid XML, save the file as XML. Otherwise, save it as plain text.
        Try
            Dim xmlDoc As New XmlDocument()
            ' Stops external DTDs or entities being fetched during parsing.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(traceContent)
            ' A failed save also reaches the catch, which writes the .txt file.
            xmlDoc.Save(fileName & Convert.ToString(".xml"))
        Catch ex As Exception
            ' Something is wrong with the content, and it can't be saved as XML
            File.WriteAllText(fileName & Convert.ToString(".txt"), traceContent)
        End Try
    End Sub
End Class
