Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization

Namespace Configuration.Common.BLE
  ''' <summary>
  ''' Represents a Int32 value.
  ''' </summary>
  <XmlElementName("Int32")>
  Public Class BLESignedInt32Value
    Inherits BLEValue(Of Int32)

#Region " Construction "
    ''' <summary>
    ''' Create a new instance.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Create a new instance.
    ''' </summary>
    ''' <param name="defaultValue">The default value.</param>
    Public Sub New(ByVal defaultValue As Int32)
      ' The default is passed to BLEValue(Of Int32). The element name "Int32" is what the
      ' characteristic writer emits as dataType.
      MyBase.New(defaultValue)
    End Sub
#End Region

#Region " Serialization "
    ''' <summary>
    ''' Serialization constructor.
    ''' </summary>
    ''' <param name="info">The serialization information to be used during de-serialization.</param>
    ''' <param name="context">The serialization context to be used during de-serialization.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      ' Keep this protected signature so that serialization can construct the type.
      MyBase.New(info, context)
    End Sub
#End Region
  End Class
End Namespace
