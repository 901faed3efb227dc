' Links an alarm provider to a binary value resource: when the reference is updated, the
' resource's index is stored as the provider's alarm-inhibit binary value and the alarm property
' is saved. Both accessors get their objects by casting members of the base class.
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Platforms.IP
Public Class IPAnalogAlarmReferenceInfo : Inherits ExplicitReferenceInfo
#Region " Properties "
  Public ReadOnly Property Resource As BacnetIPBinaryValueResource
    Get
      Return CType(Me.Referenceable, BacnetIPBinaryValueResource)
    End Get
  End Property
  Public ReadOnly Property AlarmProvider As IBacnetIPAlarmProvider
    Get
      Return CType(Me.From.Owner, IBacnetIPAlarmProvider)
    End Get
  End Property
#End Region

  Public Sub New(referenceable As IReferenceable,
                 owner As BacnetIPBinaryValueResource,
                 alarmProvider As IBacnetIPAlarmProvider)
    MyBase.New(referenceable, alarmProvider, owner)
  End Sub

  Protected Overrides Sub Update()
    AlarmProvider.AlarmProperty.Value.AlarmInhibitBinaryValue.Value = Resource.Index
    AlarmProvider.AlarmProperty.Value.Save()
  End Sub

End Class
End Namespace
