' Stand-in for Jayrock.Json (a JSON library): the writer and reader types that the program calls,
' handing on to Newtonsoft.Json.
Imports System.IO

Namespace Jayrock.Json

    ''' <summary>Writes JSON to a text writer (a page's Response.Output); WriteMember names the next value.</summary>
    Public Class JsonTextWriter
        Inherits Newtonsoft.Json.JsonTextWriter

        Public Sub New(ByVal writer As TextWriter)
            MyBase.New(writer)
            CloseOutput = False
        End Sub

        Public Sub WriteMember(ByVal name As String)
            WritePropertyName(name)
        End Sub
    End Class

    Public Enum JsonToken
        BOF
        EOF
        Null
        [Boolean]
        Number
        [String]
        Array
        [Object]
        EndArray
        EndObject
        Member
    End Enum

    ''' <summary>Reads JSON token by token: Token is the kind, Text the member name or the value.</summary>
    Public Class JsonTextReader
        Private ReadOnly mReader As Newtonsoft.Json.JsonTextReader

        Public Sub New(ByVal reader As TextReader)
            mReader = New Newtonsoft.Json.JsonTextReader(reader)
            mReader.DateParseHandling = Newtonsoft.Json.DateParseHandling.None
            mReader.FloatParseHandling = Newtonsoft.Json.FloatParseHandling.Decimal
        End Sub

        Public Property Token As JsonToken = JsonToken.BOF
        Public Property Text As String = ""

        ''' <summary>Moves to the next token; False at the end of the text.</summary>
        Public Function Read() As Boolean
            If Not mReader.Read() Then
                Token = JsonToken.EOF
                Text = ""
                Return False
            End If
            Select Case mReader.TokenType
                Case Newtonsoft.Json.JsonToken.StartObject : Token = JsonToken.Object
                Case Newtonsoft.Json.JsonToken.EndObject : Token = JsonToken.EndObject
                Case Newtonsoft.Json.JsonToken.StartArray : Token = JsonToken.Array
                Case Newtonsoft.Json.JsonToken.EndArray : Token = JsonToken.EndArray
                Case Newtonsoft.Json.JsonToken.PropertyName : Token = JsonToken.Member
                Case Newtonsoft.Json.JsonToken.String : Token = JsonToken.String
                Case Newtonsoft.Json.JsonToken.Integer, Newtonsoft.Json.JsonToken.Float : Token = JsonToken.Number
                Case Newtonsoft.Json.JsonToken.Boolean : Token = JsonToken.Boolean
                Case Newtonsoft.Json.JsonToken.Null, Newtonsoft.Json.JsonToken.Undefined : Token = JsonToken.Null
                Case Else : Return Read()
            End Select
            If Token = JsonToken.Null Then
                Text = "null"
            ElseIf Token = JsonToken.Boolean Then
                Text = If(CBool(mReader.Value), "true", "false")
            ElseIf mReader.Value Is Nothing Then
                Text = ""
            Else
                Text = Convert.ToString(mReader.Value, Globalization.CultureInfo.InvariantCulture)
            End If
            Return True
        End Function
    End Class

End Namespace
