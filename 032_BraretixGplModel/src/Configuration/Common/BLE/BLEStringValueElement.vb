Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Tools

Namespace Configuration.Common.BLE

  ''' <summary>
  ''' Element of a BLE Characteristic holding a text value (for example a display name).
  ''' </summary>
  <XmlElementName("String")>
  <ObjectXmlWriter(GetType(BLEStringValueElementXmlWriter))>
  Public Class BLEStringValueElement
    Inherits BLEValueElement(Of String)

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer, ByVal defaultValue As String)
      MyBase.New(name, id, defaultValue)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Get binary data: the text as UTF-8 bytes; byte order does not apply to it.
    ''' </summary>
    Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
      Return System.Text.Encoding.UTF8.GetBytes(If(Value.Value, String.Empty))
    End Function

  End Class

End Namespace
