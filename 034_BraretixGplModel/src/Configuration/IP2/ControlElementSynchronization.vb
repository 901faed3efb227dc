' Synchronization settings for a control element binding, holding a trigger collection and an
' options object as properties. ControlElementBinding rejects any non-null sync value that is not
' of this type. Both properties are created in InitializeProperties and read back by name through
' the Properties store.
Imports System.Runtime.Serialization
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' Handles IP2 Control element binding synchronization
  ''' </summary>
  <Serializable>
  <ObjectJsonWriter(GetType(ControlElementSynchronizationJsonWriter))>
  <ObjectJsonReader(GetType(ControlElementSynchronizationJsonReader))>
  Public Class ControlElementSynchronization
    Inherits BindingSynchronization

    Public Overridable ReadOnly Property Triggers As GenericProperty(Of BindingSynchronizationTriggerCollection)
      Get
        ' The key "Triggers" must stay identical to the name registered in InitializeProperties.
        Return CType(Me.Properties("Triggers"), GenericProperty(Of BindingSynchronizationTriggerCollection))
      End Get
    End Property

    Public Overridable ReadOnly Property Options As GenericProperty(Of ControlElementSynchronizationOptions)
      Get
        Return CType(Me.Properties("Options"), GenericProperty(Of ControlElementSynchronizationOptions))
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' Each call creates a new trigger collection and a new options object as starting values, so
      ' no two instances start with the same object.
      MyBase.AddProperty(New GenericProperty(Of BindingSynchronizationTriggerCollection)(Me, "Triggers", New BindingSynchronizationTriggerCollection()))
      MyBase.AddProperty(New GenericProperty(Of ControlElementSynchronizationOptions)(Me, "Options", New ControlElementSynchronizationOptions()))

      ' Save runs only after both properties are registered.
      Me.Save()
    End Sub

  End Class
End Namespace
