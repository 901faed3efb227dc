Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' Handles IP2 Binding's control element synchronisation options
  ''' </summary>
  <Serializable>
  <ObjectJsonWriter(GetType(ControlElementSynchronizationOptionsJsonWriter))>
  <ObjectJsonReader(GetType(ControlElementSynchronizationOptionsJsonReader))>
  Public Class ControlElementSynchronizationOptions
    Inherits Braretix.Shared.Properties.Component

    ''' <summary>
    ''' Hidden from the property browser. The JSON provider also hides Name, so no name appears in
    ''' either place.
    ''' </summary>
    <Browsable(False)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property

    ''' <summary>
    ''' Gets the write priority with which the source value will be written into the destination element
    ''' </summary>
    <DefaultValue(16)>
    Public Overridable ReadOnly Property WritePriority As GenericProperty(Of Integer)
      Get
        ' Written to the device JSON as "write-priority".
        Return CType(Me.Properties("WritePriority"), GenericProperty(Of Integer))
      End Get
    End Property

    ''' <summary>
    ''' When enabled, the current value of the source object will be used to update the destination object.
    ''' </summary>
    <DefaultValue(False)>
    Public Overridable ReadOnly Property SyncValue As GenericProperty(Of Boolean)
      Get
        ' Written to the device JSON as "value", not "sync-value".
        Return CType(Me.Properties("SyncValue"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' When enabled, write priorities will be copied from the source object to the destination object.
    ''' </summary>
    <DefaultValue(False)>
    Public Overridable ReadOnly Property SyncPriorities As GenericProperty(Of Boolean)
      Get
        ' Written to the device JSON as "priorities".
        Return CType(Me.Properties("SyncPriorities"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' When enabled, Out Of Service status will be copied from the source object to the destination object.
    ''' </summary>
    <DefaultValue(False)>
    Public Overridable ReadOnly Property SyncOutOfService As GenericProperty(Of Boolean)
      Get
        ' Written to the device JSON as "out-of-service".
        Return CType(Me.Properties("SyncOutOfService"), GenericProperty(Of Boolean))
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

      ' These keys must match the strings the getters look up. A mismatch breaks the getter for
      ' that property.
      MyBase.AddProperty(New GenericProperty(Of Integer)(Me, "WritePriority"))
      MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "SyncValue"))
      MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "SyncPriorities"))
      MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "SyncOutOfService"))

      ' Save runs only after all four properties are registered.
      Me.Save()
    End Sub

  End Class
End Namespace
