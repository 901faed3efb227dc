' Keyed, serializable collection of synchronization triggers, used as the starting value of
' ControlElementSynchronization's Triggers property.
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  <Serializable>
  Public Class BindingSynchronizationTriggerCollection
    Inherits ObjectPropertyContainerKeyedCollection(Of BindingSynchronizationTrigger)

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Deserialization constructor that delegates to the base.
    ''' </summary>
    Public Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub
  End Class

End Namespace
