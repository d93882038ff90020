' Jayrock is not served: a stand-in for Jayrock.Json.JsonTextWriter with the called members, handing
' each on to Newtonsoft.Json's JsonTextWriter over the same TextWriter.
Imports System.IO

Namespace Jayrock.Json

    Public Class JsonTextWriter
        Private ReadOnly m_writer As Newtonsoft.Json.JsonTextWriter

        Public Sub New(ByVal writer As TextWriter)
            m_writer = New Newtonsoft.Json.JsonTextWriter(writer) With {.CloseOutput = False}
        End Sub

        Public Sub WriteStartArray()
            m_writer.WriteStartArray()
        End Sub

        Public Sub WriteEndArray()
            m_writer.WriteEndArray()
        End Sub

        Public Sub WriteStartObject()
            m_writer.WriteStartObject()
        End Sub

        Public Sub WriteEndObject()
            m_writer.WriteEndObject()
        End Sub

        Public Sub WriteMember(ByVal name As String)
            m_writer.WritePropertyName(name)
        End Sub

        Public Sub WriteValue(ByVal value As String)
            m_writer.WriteValue(value)
        End Sub
    End Class

End Namespace
