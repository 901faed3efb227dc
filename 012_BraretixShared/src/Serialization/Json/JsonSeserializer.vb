' Wraps JsonConvert with one settings object and one formatting choice that every call shares, so
' changing either property affects all later calls. The stream overloads go through the string
' overloads. Writing serializes to text first, then writes it as UTF-8 without a byte order mark;
' reading takes the whole stream as text before converting it.
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json

Namespace Serialization.Json

  Public Class JsonSeserializer
    Private m_Settings As New JsonSerializerSettings
    Private m_Formatting As Formatting = Formatting.None

    Public Sub New()

    End Sub


    Public Property Settings As JsonSerializerSettings
      Get
        Return Me.m_Settings
      End Get
      Set(value As JsonSerializerSettings)
        Me.m_Settings = value
      End Set
    End Property

    Public Property Formatting As Formatting
      Get
        Return Me.m_Formatting
      End Get
      Set(value As Formatting)
        Me.m_Formatting = value
      End Set
    End Property

    Public Sub Serialize(ByVal obj As Object, ByRef json As String)
      json = JsonConvert.SerializeObject(obj, Me.m_Formatting, Me.m_Settings)
    End Sub

    Public Sub Serialize(ByVal obj As Object, ByVal stream As Stream, Optional ByVal leaveOpen As Boolean = False)
      Dim jsonContent As String

      jsonContent = String.Empty
      Serialize(obj, jsonContent)

      ' If precised in the contructor stream is left opened
      Using streamWriter As New StreamWriter(stream, New UTF8Encoding(False), 1024, leaveOpen)
        ' Leaving the Using block disposes the writer, which flushes it and closes the stream
        ' unless leaveOpen is True.
        streamWriter.Write(jsonContent)
      End Using

    End Sub

    Public Function Deserialize(Of T)(ByVal stream As Stream) As T
      Dim jsonContent As String

      ' The reader detects a byte order mark if one is present, and it always leaves the caller's
      ' stream open.
      Using streamReader As New StreamReader(stream, Encoding.UTF8, True, 1024, True)
        jsonContent = streamReader.ReadToEnd
      End Using
      Return Deserialize(Of T)(jsonContent)
    End Function

    Public Function Deserialize(Of T)(ByVal json As String) As T
      Dim obj As T

      obj = JsonConvert.DeserializeObject(Of T)(json, Me.m_Settings)
      Return obj
    End Function
  End Class

End Namespace
