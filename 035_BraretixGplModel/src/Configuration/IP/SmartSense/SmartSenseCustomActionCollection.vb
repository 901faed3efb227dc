#Region " Imports "

Imports System.Runtime.Serialization
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Properties

#End Region

Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Represents a collection of <see cref="SmartSenseCustomAction"/>.
  ''' </summary>
  <Serializable()>
  Public Class SmartSenseCustomActionCollection
    Inherits ObjectPropertyContainerCollection(Of SmartSenseCustomAction)
    Implements IWritableObject

#Region " Construction/Destruction "

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="info">Serialized data.</param>
    ''' <param name="context">Streaming context.</param>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      ' The runtime calls this constructor when deserializing. Without it the collection cannot be
      ' loaded.
      MyBase.New(info, context)
    End Sub

#End Region

  End Class

End Namespace
