' Records that an alarm provider's alarm points at a notification class and, on update, rewrites
' the alarm's notification-class number from the class resource's current index and saves it. The
' class is read from Referenceable and the alarm from From.Owner.
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Platforms.IP
  Public Class IPAlarmReferenceInfo
    Inherits ExplicitReferenceInfo

    Public ReadOnly Property Resource() As BacnetIPNotificationClassResource
      Get
        Return CType(Referenceable, BacnetIPNotificationClassResource)
      End Get
    End Property

    Public ReadOnly Property Alarm() As IBacnetIPAlarmProvider
      Get
        Return CType(From.Owner, IBacnetIPAlarmProvider)
      End Get
    End Property

    Public Sub New(ByVal referenceable As IReferenceable, ByVal owner As BacnetIPNotificationClassResource, ByVal info As IBacnetIPAlarmProvider)
      MyBase.New(referenceable, info, owner)
    End Sub

    Protected Overrides Sub Update()
      ' The index is stored unchanged, with no +1, matching the direct Index comparison the
      ' notification-class handler uses to find this reference.
      Alarm.AlarmProperty.Value.NotificationClass.FastSetValue(Resource.Index)
      Alarm.AlarmProperty.Value.NotificationClass.Save()
    End Sub

  End Class

End Namespace
