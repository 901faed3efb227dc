Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json

Namespace Configuration.IP2
  ''' <summary>
  ''' Handles IP2 binding synchronization OnChange triggers
  ''' </summary>
  <Serializable>
  <ObjectJsonWriter(GetType(BindingSynchronizationOnChangeTriggerJsonWriter))>
  <ObjectJsonReader(GetType(BindingSynchronizationOnChangeTriggerJsonReader))>
  Public Class BindingSynchronizationOnChangeTrigger
    Inherits BindingSynchronizationTrigger


    ''' <summary>
    ''' When a change has occurred on the source object, the value will not be written to the destination untill
    ''' the given time has elapsed
    ''' </summary>
    <DefaultValue(0.0)>
    Public Overridable ReadOnly Property MinSyncTime As PropertyWithUnits(Of Single)
      Get
        ' The key must match the one registered in InitializeProperties, so a rename has to change
        ' both places.
        Return CType(Properties("MinSyncTime"), PropertyWithUnits(Of Single))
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
      ' MinSyncTime is registered in seconds.
      MyBase.AddProperty(New PropertyWithUnits(Of Single)(Me, "MinSyncTime", EngineeringUnits.Second))
      ' This must follow AddProperty, because the MinSyncTime getter reads from Properties.
      MinSyncTime.FreezeUnits = True

      Me.Save()
    End Sub

  End Class
End Namespace
