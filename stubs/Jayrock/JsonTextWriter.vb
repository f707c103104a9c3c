' Stand-in for Jayrock.Json's JsonTextWriter (Jayrock is not served): the calls the web code makes,
' handed on to Newtonsoft.Json's JsonTextWriter, which writes straight into the given TextWriter.
Namespace Jayrock.Json

    Public Class JsonTextWriter

        Private ReadOnly fo_Writer As Newtonsoft.Json.JsonTextWriter

        Public Sub New(ByVal writer As System.IO.TextWriter)
            fo_Writer = New Newtonsoft.Json.JsonTextWriter(writer)
        End Sub

        Public Sub WriteStartArray()
            fo_Writer.WriteStartArray()
        End Sub

        Public Sub WriteEndArray()
            fo_Writer.WriteEndArray()
        End Sub

        Public Sub WriteStartObject()
            fo_Writer.WriteStartObject()
        End Sub

        Public Sub WriteEndObject()
            fo_Writer.WriteEndObject()
        End Sub

        Public Sub WriteMember(ByVal name As String)
            fo_Writer.WritePropertyName(name)
        End Sub

        Public Sub WriteValue(ByVal value As String)
            fo_Writer.WriteValue(value)
        End Sub

    End Class

End Namespace
