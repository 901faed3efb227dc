' Abstract base for triggers that start a binding synchronization.
' BindingSynchronizationOnChangeTrigger is the concrete form, and
' BindingSynchronizationTriggerCollection stores instances for ControlElementSynchronization.
Imports System.Runtime.Serialization
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' Base class for IP2 binding synchronization triggers
  ''' </summary>
  <Serializable>
  <ObjectJsonWriter(GetType(BindingSynchronizationTriggerJsonWriter))>
  <ObjectJsonReader(GetType(BindingSynchronizationTriggerJsonReader))>
  Public MustInherit Class BindingSynchronizationTrigger
    Inherits Component

    ''' <summary>
    ''' Overridden only to add Browsable(False), hiding the name from property grids; the JSON
    ''' provider hides it as well.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

  End Class
End Namespace
