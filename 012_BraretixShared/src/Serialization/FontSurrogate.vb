' Lets a formatter with a surrogate selector write and rebuild System.Drawing.Font instances as
' four plain entries: name, size, style and unit. GetObjectData flattens a font into those entries
' and SetObjectData creates a new Font from them, so both methods must use the same entry names.
Imports System.Runtime.Serialization

Namespace Serialization

  Public Class FontSurrogate
    Implements ISerializationSurrogate

    Public Sub GetObjectData(ByVal obj As Object, ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializationSurrogate.GetObjectData
      Dim font As System.Drawing.Font
      If obj Is Nothing Then
        Exit Sub
      End If

      If Not TypeOf obj Is System.Drawing.Font Then
        Throw New ArgumentException("The FontSurrogate has been used with a wrong type: " + obj.[GetType]().ToString())
      End If

      font = CType(obj, System.Drawing.Font)
      info.AddValue("Name", font.Name)
      info.AddValue("Size", font.Size)
      ' Style and unit are stored as integers, and SetObjectData reads them back as text that
      ' Enum.Parse accepts as a number. For example, Bold or Italic is stored as 3 and parses back
      ' to both flags.
      info.AddValue("Style", CInt(font.Style))
      info.AddValue("Unit", CInt(font.Unit))

    End Sub

    Public Function SetObjectData(ByVal obj As Object, ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext, ByVal selector As System.Runtime.Serialization.ISurrogateSelector) As Object Implements System.Runtime.Serialization.ISerializationSurrogate.SetObjectData
      ' Fetch the information in the serialization stream and deserialize
      ' values.
      Dim name As String = info.GetString("Name")
      Dim size As Single = info.GetSingle("Size")
      Dim style As New System.Drawing.FontStyle
      style = CType([Enum].Parse(GetType(System.Drawing.FontStyle), info.GetString("Style")), Drawing.FontStyle)
      Dim fontUnit As New System.Drawing.GraphicsUnit
      fontUnit = CType([Enum].Parse(GetType(System.Drawing.GraphicsUnit), info.GetString("Unit")), Drawing.GraphicsUnit)
      Return New System.Drawing.Font(name, size, style, fontUnit)
    End Function
  End Class

End Namespace
