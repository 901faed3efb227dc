Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization

Namespace Configuration.Common.BLE
  ''' <summary>
  ''' Represents a XmlBinary value.
  ''' </summary>
  <XmlElementName("XmlBinary")>
  <ObjectXmlWriter(GetType(BLEXmlBinaryValueXmlWriter))>
  Public Class BLEXmlBinaryValue
    Inherits BLEValue(Of BLEElementCollection)
    Implements IBLEElementContainer

#Region " Properties "
    ''' <summary>
    ''' Never returns Nothing. When there is no data, a new empty collection comes back, and items
    ''' added to it are not stored in Data.
    ''' </summary>
    Private ReadOnly Property Elements As BLEElementCollection Implements IBLEElementContainer.Elements
      Get
        If Data.Value Is Nothing Then Return New BLEElementCollection

        Return Data.Value
      End Get
    End Property
#End Region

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
    Public Sub New(ByVal defaultValue As BLEElementCollection)
      ' The given collection is passed to BLEValue as the default.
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
      MyBase.New(info, context)
    End Sub
#End Region

#Region " Initialization "
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' Gives each new instance its own empty element collection before Save runs.
      Me.Data.FastSetValue(New BLEElementCollection)

      Me.Save()
    End Sub
#End Region
  End Class
End Namespace
